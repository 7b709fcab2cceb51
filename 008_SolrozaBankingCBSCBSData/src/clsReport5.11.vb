' Builds one of three locker scroll reports for a date range: allotment, surrender or rent
' received. It assembles SQL from a select list, a from clause, a where clause and extra filter
' text, runs it, and binds the rows to a Crystal report template loaded through clsCallReport. The
' report number picks the tables, the filter columns, the template and which report objects are
' shown. The branch filter depends on whether the login branch is HOBRANCHCODE. The caller gets
' the report with blndata True, or Nothing with blndata False when no rows come back.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class clsReport5
    Inherits clsCommon

#Region "AM Reports"
#Region "AM_you"



#End Region

#Region "AM_Locker"
    ''' <summary>
    ''' If GetReport fails, this returns Nothing without touching blndata, so the caller's prior
    ''' value remains. varstrdate and varenddate feed both the title text and the date filter.
    ''' </summary>
    Public Function getlockerallotscroll(ByRef blndata As Boolean, ByVal intrepno As Int16, ByVal lngstrbranchcode As Int32, ByVal lngendbranchcode As Int32, ByVal varstrdate As Object, ByVal varenddate As Object, ByVal dblstracno As Double, ByVal dblendacno As Double, ByVal curstramt As Decimal, ByVal curendamt As Decimal, ByVal varworkingdate As Date, ByVal lngloginbranchcode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objreport As New clsCallReport
        Dim RecDist As New DataTable
        Dim strOrderBy As String = ""
        Dim strsqlstring As String = ""
        Dim fromclause, whereclause As String
        Dim strFinalSql As String = ""
        Dim strSql As String = ""
        fromclause = ""
        whereclause = ""
        ' Holds the title text. It starts as the date range, grows with the account and rent
        ' ranges, and then gets the scroll name put in front of it.
        Dim Period_ As String


        Try
            ' CDate throws on a date argument that cannot be converted; the outer Catch rethrows
            ' that.
            Period_ = "between period : " & CDate(varstrdate).ToString("dd/MM/yyyy") & " to " & CDate(varenddate).ToString("dd/MM/yyyy")

            ' A login branch other than head office sees only its own rows, and the branch range
            ' arguments are ignored; for login branch 5 this adds " and a.branchcode = 5". Head
            ' office gets the requested range.
            If lngloginbranchcode <> HOBRANCHCODE Then
                strSql = strSql & " and a.branchcode = " & lngloginbranchcode
            Else
                strSql = strSql & " and a.branchcode between " & lngstrbranchcode & " and " & lngendbranchcode
            End If


            Select Case intrepno
                Case 34

                    ' The filter is added when either bound is positive. For bounds 0 and 500 it
                    ' adds "between 0 and 500"; when both are zero, no account filter is added.
                    If dblstracno > 0 Or dblendacno > 0 Then
                        strSql = strSql & " and f.acno between " & dblstracno & " and " & dblendacno
                        Period_ = Period_ & " a/c no between " & dblstracno & " to " & dblendacno
                    End If

                    If curstramt > 0 Or curendamt > 0 Then
                        strSql = strSql & " and f.lockerrent between " & curstramt & " and " & curendamt
                        Period_ = Period_ & " rent between " & curstramt & " to " & curendamt
                    End If

                    ' Each date is formatted by GetDateStringForSQL and wrapped in quotes as a
                    ' literal.
                    strSql = strSql & " and a.alloteddate between '" & GetDateStringForSQL(CDate(varstrdate)) & "' and '" & GetDateStringForSQL(CDate(varenddate)) & "'"

                    ' The prefix goes on after the filters, so the title reads "locker allotment
                    ' scroll between period : … a/c no between …".
                    Period_ = "locker allotment scroll " & Period_

                    ' Template 226 is also used by case 36. This case and case 36 set the same
                    ' shown and hidden objects to opposite states.
                    If objreport.GetReport(226, RptFileTypeEnum.PDF) = False Then Return Nothing
                    ' periodfrom and periodto are empty literals so the columns line up with case
                    ' 36, which fills them from trnlocker for the same template.
                    strsqlstring = " select a.lockerdate as trndate,a.branchcode, b.code customerno, f.acno, e.name party_name, " & _
                                  " a.lockertype,a.lockernumber, f.lockerrent as rent, f.period, f.duedate as rentduedate, " & _
                                  " c.alphacode opr,  d.alphacode spr, f.rentpaiddate, a.lastoperationdate,e.currencycode,a.alloteddate as allotment,'' as periodfrom,'' as periodto "

                    ' Tables are joined by comma, with the join conditions in whereclause. users
                    ' is joined twice: c for the operator and d for the supervisor.
                    fromclause = " from locker a, customer b, users c, users d, accounts e, lockeraccount f "

                    ' GetIsNullForSQL supplies the null-substitute function name. A null f.status
                    ' counts as 0 and is kept; only status 9 is dropped.
                    whereclause = " where a.branchcode = f.branchcode " & _
                                 " and   a.lockertype = f.lockertype " & _
                                 " and   a.lockernumber = f.lockernumber " & _
                                 " and   f.acno = e.acno " & _
                                 " and   e.branchcode = b.branchcode " & _
                                 " and   e.customernumber = b.code " & _
                                 " and   a.operator = c.code and  " & GetIsNullForSQL() & "(f.status,0)  <> 9 " & _
                                 " and   a.supervisor = d.code "

                    ' A missing report object throws here, and the empty Catch swallows it, so the
                    ' report is still produced with the template's default visibility.
                    Try

                        ' Shows the rent due date column and its label and hides the transaction
                        ' date, because an allotment row has no transaction.
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("txtrentduedate").ObjectFormat.EnableSuppress = False
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblrentduedate").ObjectFormat.EnableSuppress = False
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("trndate1").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text7").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13").ObjectFormat.EnableSuppress = False

                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("allotment1").ObjectFormat.EnableSuppress = False
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text19").ObjectFormat.EnableSuppress = True


                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("periodfrom1").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text20").ObjectFormat.EnableSuppress = True

                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("periodto1").ObjectFormat.EnableSuppress = True

                    Catch ex As Exception

                    End Try
                Case 35

                    If dblstracno > 0 Or dblendacno > 0 Then
                        strSql = strSql & " and f.acno between " & dblstracno & " and " & dblendacno
                        Period_ = Period_ & " a/c no between " & dblstracno & " to " & dblendacno
                    End If

                    If curstramt > 0 Or curendamt > 0 Then
                        ' Unlike case 34, the rent range is tested on a.rent from locker rather
                        ' than on lockeraccount.
                        strSql = strSql & " and a.rent between " & curstramt & " and " & curendamt
                        Period_ = Period_ & " rent between " & curstramt & " to " & curendamt
                    End If

                    strSql = strSql & " and a.alloteddate between '" & GetDateStringForSQL(CDate(varstrdate)) & "' and '" & GetDateStringForSQL(CDate(varenddate)) & "'"

                    Period_ = "locker surrender scroll " & Period_

                    ' The surrender scroll uses template 227 and a shorter column list, so no
                    ' report objects are toggled for it.
                    If objreport.GetReport(227, RptFileTypeEnum.PDF) = False Then Return Nothing

                    strsqlstring = " select a.branchcode, b.code customerno, f.acno, e.name party_name, " & _
                                  " a.lockernumber, c.alphacode opr, d.alphacode spr "

                    fromclause = " from locker a, customer b, users c, users d, accounts e, lockeraccount f "

                    ' Only lockers with status 2 are listed. Locker types are compared after
                    ' trimming and upper-casing, so differing case or padding still joins.
                    whereclause = " where a.status = 2 " & _
                                 " and   a.branchcode = f.branchcode " & _
                                 " and   upper(trim(a.lockertype)) = upper(trim(f.lockertype))" & _
                                 " and   a.lockernumber = f.lockernumber " & _
                                 " and   f.acno = e.acno" & _
                                 " and   e.branchcode = b.branchcode " & _
                                 " and   e.customernumber = b.code" & _
                                 " and   a.operator = c.code " & _
                                 " and   a.supervisor = d.code "

                Case 36

                    ' Case 36 filters on trnlocker columns: account number, amount and transaction
                    ' date, not allotment date.
                    If dblstracno > 0 Or dblendacno > 0 Then
                        strSql = strSql & " and a.acno between " & dblstracno & " and " & dblendacno
                        Period_ = Period_ & " a/c no between " & dblstracno & " to " & dblendacno
                    End If

                    If curstramt > 0 Or curendamt > 0 Then
                        strSql = strSql & " and a.amount between " & curstramt & " and " & curendamt
                        ' The title says "rent" although the filter is on a.amount.
                        Period_ = Period_ & " rent between " & curstramt & " to " & curendamt
                    End If

                    strSql = strSql & " and a.trndate between '" & GetDateStringForSQL(CDate(varstrdate)) & "' and '" & GetDateStringForSQL(CDate(varenddate)) & "'"

                    Period_ = "locker rent received scroll " & Period_

                    If objreport.GetReport(226, RptFileTypeEnum.PDF) = False Then Return Nothing

                    ' opr and spr are empty literals because no users table is joined. This keeps
                    ' the column set identical to case 34 for template 226.
                    strsqlstring = " select a.trndate,a.branchcode,b.customernumber as customerno,a.acno,b.name as party_name," & _
                                   " a.lockertype,a.lockernumber,c.lockerrent as rent,d.period,c.duedate as rentduedate," & _
                                   "'' as opr, '' as spr,c.rentpaiddate, d.lastoperationdate,b.currencycode,d.alloteddate as allotment,a.periodfrom,a.periodto "

                    fromclause = " from trnlocker a, accounts b, lockeraccount c, locker d "

                    ' Rows are matched by account number and by locker type and number, across
                    ' trnlocker, lockeraccount and locker.
                    whereclause = " where a.acno = b.acno and a.acno = c.acno and " & _
                                " upper(trim(a.lockertype)) = upper(trim(c.lockertype))  and " & _
                                "a.lockernumber=c.lockernumber and " & _
                                " upper(trim(a.lockertype)) = upper(trim(d.lockertype))  and " & _
                                "a.lockernumber = d.lockernumber and a.acno = d.acno and  " & _
                                " " & GetIsNullForSQL() & "(c.status,0) <>9 "

                    Try

                        ' The inverse of case 34: the transaction date is shown, and the rent due
                        ' date and allotment columns are hidden.
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("txtrentduedate").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblrentduedate").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("trndate1").ObjectFormat.EnableSuppress = False
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text7").ObjectFormat.EnableSuppress = False
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text17").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text18").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("allotment1").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16").ObjectFormat.EnableSuppress = True
                        objreport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("field8").ObjectFormat.EnableSuppress = True
                    Catch ex As Exception

                    End Try
            End Select

            ' Each fragment of strSql starts with " and", so it must follow whereclause.
            ' strOrderBy stays empty, so rows come back in whatever order the database returns
            ' them.
            strFinalSql = strsqlstring & fromclause & whereclause & strSql & strOrderBy

            ' The SQL is logged after the query runs, under a key such as
            ' "getlockerallotscroll-34". If OpenDataTable throws, nothing is logged.
            RecDist = OpenDataTable(strFinalSql)
            AddToLog("getlockerallotscroll-" & intrepno, strFinalSql)
            ' When there are no rows, the report loaded by GetReport is not returned, and blndata
            ' tells the caller there was no data.
            If RecDist.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' All columns go to the template's first table, which is why each case selects the
            ' same column names as its template expects.
            objreport.m_Report.Database.Tables(0).SetDataSource(RecDist)
            Try
                ' Header and footer texts are set after binding. A missing text object is
                ' swallowed, and the report is returned without that text.
                CType(objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title ends with the working date in dd/MM/yyyy, e.g. "locker rent received
                ' scroll between period : … , as on date : …".
                CType(objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtreptitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Period_ & ", as on date : " & varworkingdate.ToString("dd/MM/yyyy")
                ' User and terminal are joined with a backslash, e.g. "user id : U1\3".
                CType(objreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id : " & Userid & "\" & TerminalId
                ' The footer uses the machine's clock (Today and TimeOfDay), not varworkingdate.
                CType(objreport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtsysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "system date : " & Today.ToString("dd/MM/yyyy") & " time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any failure above, including CDate on a date argument that cannot be converted, is
            ' rethrown through LANVOVEXError with g_modName.
            Throw LANVOVEXError(ex, "", g_modName)
        End Try

        ' blndata is set to True only on this path, after rows were found and bound.
        blndata = True
        Return objreport.m_Report
    End Function
#End Region


#End Region
End Class
