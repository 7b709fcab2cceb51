' Builds an NPA account classification report from loan accounts in an account-number range, then
' shows it through a Crystal report. One query loads each qualifying account, with placeholder
' columns. A second query loads the provision totals from the latest NPA calculation. For each
' account, the code fills the overdue instalment buckets and the provision figures, then runs
' three more queries to find the interest due dates and the interest split at the six-month mark.
' The table is then bound to report 202. Header and footer texts are set, including a legend of
' the NPA reason codes.
#Region " Imports "

Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports VstlCKBarcode128
Imports System.Drawing.Printing
Imports System.Web

#End Region

Partial Public Class clsReport3
    Inherits clsCommon

#Region " Local Varibles "

#End Region

#Region " NPA SECTION "


    ''' <summary>
    ''' Returns True only when report 202 loads and its texts are filled; otherwise it keeps the
    ''' default False. stAcno and EndAcno bound the account range inclusively, and WorkingDate is
    ''' the reference date for every ageing step. Any failure is wrapped by LANVOVEXError and
    ''' rethrown, so callers see an exception rather than False for database errors.
    ''' </summary>
    Private Function rnpaCalculation(ByRef Myreport As clsCallReport, ByRef stAcno As Long, ByRef EndAcno As Double, ByRef WorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByRef Detail As Boolean = False) As Boolean
        Dim mSql, NpaControlAcno As String
        Dim dsNPA As New DataTable
        Dim dsNpaLast As DataTable
        Dim dsInterest As New DataTable
        Dim rsNpaLast As New DataTable


        Try
            ' Many columns alias clearbalance, openingdate or name only to create columns of a
            ' usable type, which the loop below overwrites. Accounts must have basetype 4 or 5, a
            ' status other than 9 and an npacode above 1. Their account type must carry the latest
            ' npacalculationdate. The l subquery collapses non-status-9 limitaccount rows to one
            ' row per account, taking the earliest dates and the summed drawing power.
            ' GetIsNullForSQL supplies the database's null-replacement function, which is then
            ' applied as "(column,0)".
            mSql = "select am.Acno, NpaCode, Actype, Customernumber, Name, Openingdate, Ledger, Status, " & _
                        " openingdate as intduedate, clearbalance as intod1to6 ,clearbalance as intabove6, " & _
                        " clearbalance as inst1to6,clearbalance as instabove6 ,openingdate as instduedate, " & _
                        " clearbalance as turnInt ,clearbalance as npaint ,clearbalance as turnintProv , " & _
                        " clearbalance as npaintprov, clearbalance as amountbase ,clearbalance as amountprov, " & _
                        " name as reasion,ld.InstalmentAmount, AccumulatedInt, InterestInd7, NPAInterest, OpeningBalance, clearbalance, " & _
                        " 0 as Category, 0 as Consitution, NPADate,0 as " & _
                        " PnlApply,0 as PnlAccum,0 as PnlInd7,t.alphacode, " & _
                        " t.accountname,t.npacalculationdate, l.docrendate,l.limitdate,l.limitrendate, " & _
                        " l.dpower ,ld.DueInstalment, ld.PaidInstalment, ld.InstFrequency, ld.dueinterest,ld.recinterest, " & _
                        " ld.duecharges,ld.reccharges,ld.duepenal,ld.recpenal, " & _
                        " (select classification from npaparameter where code = am.npacode and " & GetIsNullForSQL() & _
                        "(status,0) =1) as npadesc " & _
                        " from accountmaster am,accounttype t,loandetails ld, " & _
                        " accounts s, " & _
                        " (select acno, min(sanctiondate)as limitdate ,sum(drawingpower) as dpower, " & _
                        " min(renewalDate) as  limitrendate, min(docrenewaldate) as docrendate " & _
                        " from limitaccount where " & GetIsNullForSQL() & _
                         "(status,0) <> 9 group by  acno) l  Where s.AcType = t.Code" & _
                        " And UPPER(s.CurrencyCode)=UPPER(t.CurrencyCode) And am.acno = l.acno And am.acno = ld.acno " & _
                        "and am.acno =s.acno and s.basetype in(4,5) and " & GetIsNullForSQL() & _
                        "(s.status,0) <> 9  and am.acno between " & stAcno & " and " & EndAcno & " and am.npacode > 1 and " & _
                        "t.npacalculationdate = (select max(npacalculationdate) from accounttype where basetype in (4,5))"


            '* list classified loan a/c 1 to 6 and > 6 months
            dsNPA = OpenDataTable(mSql, vbNullString, True)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mSql = " select * from npaacmaster a," & _
                                "(  select np.acno as ano,max(dateofcalculation) as npacal, " & _
                                " sum(iprov) as iprov ,sum(aprov) as Aprov,sum(tprov) as tprov,sum(ibase) as ibase, " & _
                                " sum(abase) as abase,sum(tbase) as Tbase from npaacmaster na, " & _
                                " (select acno,dateofcalculation,decode(n.npanature ,1,n.provision,0) IProv, " & _
                                " decode(n.npanature ,2,n.provision,0) AProv, " & _
                                " decode(n.npanature ,3,n.provision,0) TProv, " & _
                                " decode(n.npanature ,1,abs(n.baseamount),0) IBase, " & _
                                " decode(n.npanature ,2,abs(n.baseamount),0) ABase, " & _
                                " decode(n.npanature, 3, Abs(n.baseamount), 0) TBase" & _
                                " from npaprovisionmaster n ,accounttype t " & _
                                " Where substr(acno, 5, 3) = t.Code and t.npacalculationdate = n.dateofcalculation) np " & _
                                " where np.acno=na.acno group by np.acno) s Where s.ano = a.acno And a.dateofcal = s.npacal "
            Else
                ' Same pivot written with CASE for other databases; the account number is cast to
                ' char(13) before its type-code characters are extracted.
                mSql = "select * from npaacmaster a," & _
                                "(  select np.acno as ano,max(dateofcalculation) as npacal,sum(iprov) as iprov ,sum(aprov) as Aprov,sum(tprov) as tprov,sum(ibase) as ibase,sum(abase) as abase,sum(tbase) as Tbase from npaacmaster na, " & _
                                " (select acno,dateofcalculation,case when  npanature=1 then provision else 0 end as IProv," & _
                                " case when  npanature=2 then provision else 0 end as AProv," & _
                                " case when  npanature=3 then  provision else  0 end as TProv," & _
                                " case when  npanature=1 then  abs(baseamount) else 0 end as IBase," & _
                                " case when  npanature=2 then abs(baseamount) else 0 end as ABase, " & _
                                " case when  npanature=3 then  abs(baseamount) else 0 end as TBase " & _
                                " from npaprovisionmaster n ,accounttype t " & _
                                " where cast(substring(cast(acno as char(13)) ,5,3) as int(4))= t.code " & _
                                " and t.npacalculationdate = n.dateofcalculation) np " & _
                                " where np.acno=na.acno group by np.acno) as s where s.ano =a.acno " & _
                                " and a.dateofcal =s.npacal "
            End If

            AddToLog("rnpaCalculation", mSql)
            rsNpaLast = OpenDataTable(mSql, vbNullString, True)


            ' With no qualifying accounts the loop is skipped, but the report is still loaded and
            ' bound to the empty table.
            If dsNPA.Rows.Count > 0 Then
                With dsNPA
                    ' *set Default value
                    For Each dr As DataRow In dsNPA.Rows
                        ' These columns hold copies of clearbalance, name or openingdate from the
                        ' query, so they must be zeroed or cleared before any partial fill below.
                        dr("inst1to6") = 0
                        dr("instabove6") = 0
                        dr("intod1to6") = 0
                        dr("intabove6") = 0
                        dr("turnInt") = 0
                        dr("npaint") = 0
                        dr("turnintProv") = 0
                        dr("npaintprov") = 0
                        dr("amountbase") = 0
                        dr("amountProv") = 0
                        dr("reasion") = ""
                        dr("intduedate") = DBNull.Value

                        ' Overdue instalments are DueInstalment minus PaidInstalment, and
                        ' InstFrequency is the number of days per instalment, with 30 used when it
                        ' is not positive. Example: Due 10, Paid 2 and frequency 0 give 8 overdue.
                        ' instduedate becomes WorkingDate minus 240 days, inst1to6 becomes 6 ×
                        ' InstalmentAmount and instabove6 becomes 2 × InstalmentAmount. With Due 4
                        ' and Paid 1, inst1to6 is 3 × InstalmentAmount and instabove6 stays 0.
                        If dr("DueInstalment") > dr("PaidInstalment") Then
                            dr("instduedate") = _
                            DateAdd(DateInterval.Day, ((dr("DueInstalment") - dr("PaidInstalment")) * (IIf(dr("InstFrequency") > 0, dr("InstFrequency"), 30)) * -1), WorkingDate)

                            If dr("DueInstalment") - dr("PaidInstalment") > 6 Then
                                dr("inst1to6") = dr("InstalmentAmount") * 6
                                dr("instabove6") = dr("InstalmentAmount") * (dr("DueInstalment") - dr("PaidInstalment") - 6)
                            Else
                                dr("inst1to6") = dr("InstalmentAmount") * (dr("DueInstalment") - dr("PaidInstalment"))
                            End If
                        Else
                            dr("instduedate") = DBNull.Value
                        End If



                        ' The filter matches on account number. If several provision rows match,
                        ' each overwrites the previous one, so the last match wins. The reason
                        ' column becomes five space-separated flags, for example "Y N N Y N",
                        ' which the report reads against the legend built later.
                        If rsNpaLast.Rows.Count > 0 Then
                            Dim npaRows() As DataRow = rsNpaLast.Select("acno =" & dr("acno"))

                            For Each rw As DataRow In npaRows
                                dr("turnInt") = rw("IBase")
                                dr("turnintProv") = rw("IProv")

                                dr("amountbase") = rw("ABase")
                                dr("amountProv") = rw("AProv")

                                dr("npaint") = rw("TBase")
                                dr("npaintprov") = rw("TProv")

                                dr("reasion") = IIf(rw("NpaReasion1"), "Y", "N") & " " & _
                                                IIf(rw("NpaReasion2"), "Y", "N") & " " & _
                                                IIf(rw("NpaReasion3"), "Y", "N") & " " & _
                                                IIf(rw("NpaReasion4"), "Y", "N") & " " & _
                                                IIf(rw("NpaReasion5"), "Y", "N")

                            Next
                        End If

                        '* find 1 to 6 months od int
                        mSql = "select min(intapplydate) as intoddate from interestmaster " & _
                                " where " & GetIsNullForSQL() & _
                                "(status,0) < 8 and netamount > 0 and acno =" & _
                                dr("acno") & ""

                        ' Finds the earliest interest application with a positive net amount and
                        ' status below 8; that date becomes the start of overdue interest.
                        AddToLog("rnpaCalculation", mSql)
                        dsInterest = OpenDataTable(mSql, vbNullString, True)

                        ' When no interest row matches, intduedate stays empty, because it is
                        ' reset with the other columns.
                        If dsInterest.Rows.Count > 0 Then
                            If Not IsDBNull(dsInterest.Rows(0).Item("intoddate")) Then
                                dr("intduedate") = CDate(dsInterest.Rows(0).Item("intoddate"))
                            End If
                        End If

                        '* find all 1 to 6 Month due interest
                        mSql = "select sum(" & GetIsNullForSQL() & _
                        "(amount, 0) - (" & GetIsNullForSQL() & _
                        "(amountrec, 0) + " & GetIsNullForSQL() & _
                        "(reverseamount, 0) + " & GetIsNullForSQL() & _
                            "(waiveamount, 0))) as interest from interestmaster where " & _
                        GetIsNullForSQL() & "(status,0) < 8 and acno =" & _
                        dr("acno") & " and intapplydate >'" & _
                        (DateAdd(DateInterval.Month, -6, WorkingDate)).ToString(SQLDATEFORMAT(False)) & "'" & _
                        " Union All " & _
                        " select sum(" & GetIsNullForSQL() & _
                        "(amount,0) -(" & GetIsNullForSQL() & _
                        "(amountrec,0) + " & GetIsNullForSQL() & _
                        "(reverseamount,0) + " & GetIsNullForSQL() & _
                        "(waiveamount,0))) as interest from npaintmaster where status < 8 and acno =" & _
                        dr("acno") & " and applydate >'" & _
                        (DateAdd(DateInterval.Month, -6, WorkingDate)).ToString(SQLDATEFORMAT(False)) & "'"

                        '* find 1 to 6 Month due interest
                        AddToLog("rnpaCalculation", mSql)
                        ' The union returns two rows of unrecovered interest: the amount less the
                        ' recovered, reversed and waived parts, from interestmaster and
                        ' npaintmaster. Both count applications after WorkingDate minus six
                        ' months. Only the first returned row is read here. DateAdd clamps month
                        ' ends, so a WorkingDate of 31 March gives a cutoff of 30 September.
                        dsInterest = OpenDataTable(mSql, vbNullString, True)

                        ' A null sum, which means no rows in that period, leaves intod1to6 at the
                        ' zero set earlier.
                        If dsInterest.Rows.Count > 0 Then
                            If Not IsDBNull(dsInterest.Rows(0).Item("interest")) Then
                                dr("intod1to6") = dsInterest.Rows(0).Item("interest")
                            End If
                            If Not IsDBNull(dsInterest.Rows(0).Item("interest")) Then
                                If dr("intod1to6") > dsInterest.Rows(0).Item("interest") Then
                                    dr("intod1to6") = dsInterest.Rows(0).Item("interest")
                                End If

                            End If
                        End If


                        ' Mirrors the previous query for applications on or before the six-month
                        ' cutoff, so the two buckets split at the same date without overlap. This
                        ' one formats the date with GetDateStringForSQL instead of SQLDATEFORMAT.
                        mSql = "select sum(" & GetIsNullForSQL() & _
                        "(amount,0) -(" & GetIsNullForSQL() & _
                        "(amountrec,0) + " & GetIsNullForSQL() & _
                        "(reverseamount,0) + " & GetIsNullForSQL() & _
                        "(waiveamount,0))) as interest from interestmaster where " & _
                        GetIsNullForSQL() & "(status,0) < 8 and acno =" & _
                        dr("acno") & " and intapplydate <='" & _
                        GetDateStringForSQL(DateAdd(DateInterval.Month, -6, WorkingDate), False) & _
                        "'" & " Union All " & _
                        " select sum(" & GetIsNullForSQL() & _
                        "(amount,0) -(" & GetIsNullForSQL() & _
                        "(amountrec,0) + " & GetIsNullForSQL() & _
                        "(reverseamount,0) + " & GetIsNullForSQL() & _
                        "(waiveamount,0))) as interest from npaintmaster where status < 8 and acno =" & _
                        dr("acno") & " and applydate <='" & _
                        GetDateStringForSQL(DateAdd(DateInterval.Month, -6, WorkingDate), False) & _
                        "'"

                        '* find all above 6 Month due interest

                        AddToLog("rnpaCalculation", mSql)
                        dsInterest = OpenDataTable(mSql, vbNullString, True)

                        ' As above, a null sum keeps intabove6 at zero.
                        If dsInterest.Rows.Count > 0 Then
                            If Not IsDBNull(dsInterest.Rows(0).Item("interest")) Then
                                dr("intabove6") = dsInterest.Rows(0).Item("interest")
                            End If
                            If Not IsDBNull(dsInterest.Rows(0).Item("interest")) Then
                                If dr("intabove6") >= dsInterest.Rows(0).Item("interest") Then
                                    dr("intabove6") = dsInterest.Rows(0).Item("interest")
                                End If

                            End If
                        End If

                    Next

                End With
            End If

            ' GetReport must succeed before m_Report is used; when it fails, the method returns
            ' False without touching the report.
            If Myreport.GetReport(202, EnumClass.RptFileTypeEnum.Crystal, True) Then

                ' The whole computed table, placeholder columns included, feeds the report's first
                ' table, so the report fields depend on these column names.
                Myreport.m_Report.Database.Tables(0).SetDataSource(dsNPA)

                ' These text objects are looked up by area, section and name. Any lookup or cast
                ' failure is swallowed, so a changed layout only leaves those texts unset.
                Try


                    ' Print timestamp with 12-hour time; the header gets user and terminal as
                    ' "user/terminal" and the working date in dd/MMM/yyyy form.
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Account Classification Details as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                Catch ex As Exception


                End Try

                'NPa Reason Description
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The label is built in SQL, using || and to_char on Oracle and + and str
                    ' elsewhere, giving values such as "Reasion 1 " that prefix each description.
                    mSql = "select 'Reasion ' || ltrim(to_char(code)) || ' ' as resion,description from NpaReasion "
                Else
                    mSql = "select 'Reasion ' + ltrim(str(code)) + ' ' as resion,description from NpaReasion "
                End If

                AddToLog("rnpaCalculation", mSql)
                dsInterest = OpenDataTable(mSql, vbNullString, True)

                ' With no reason rows the legend text is empty; otherwise mSql is reused to
                ' collect the entries.
                If dsInterest.Rows.Count = 0 Then
                    mSql = ""
                Else
                    mSql = ""

                    For Each dr As DataRow In dsInterest.Rows
                        ' Joins the entries as "Reasion 1  = text, Reasion 2  = text"; the
                        ' separator is added only once the string is non-empty, so no leading
                        ' comma appears.
                        mSql = mSql & IIf(mSql = "", "", ", ") & _
                        dr("resion") & _
                        " = " & _
                        dr("Description")
                    Next
                End If

                ' Unlike the texts above, this assignment is outside the inner Try, so a missing
                ' Text29 raises to the outer handler and the method throws.
                CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mSql
                rnpaCalculation = True


            End If

        Catch ex As Exception
            ' g_modName and the method name go with the wrapped exception, giving callers the
            ' failure location.
            Throw LANVOVEXError(ex, "rnpaCalculation", g_modName, True)
        End Try
    End Function
#End Region

End Class
