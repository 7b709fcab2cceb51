' Fills Crystal reports about NPA loan accounts within an inclusive account-number range. Each
' method runs SQL through OpenDataTable, loads a numbered report through GetReport, binds the
' resulting DataTables and then writes named text objects. rNpaQuery shows NPA accounts with
' limit, loan and NPA-interest subreports. rNpaIntAmountBalance lists provisions from the latest
' provision calculation, and rNpaNewAc compares the two latest npaacmaster calculation dates.
' Where string concatenation or null handling is written directly, the SQL branches on DBType;
' errors escaping the outer Try blocks are rethrown wrapped by LANVOVEXError.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport3
    Inherits clsCommon

#Region "Npa Related Reports"

    ''' <summary>
    ''' Loads report 205 with one main row per account in stAcno..EndAcno whose npacode exceeds 1,
    ''' basetype is 4 or 5 and status is not 9. Three further queries over the same range feed the
    ''' rptLimitDetail, rptLoanDetails and NpaInterestDetail subreports.
    ''' </summary>
    Private Function rNpaQuery(ByRef Myreport As clsCallReport, ByRef stAcno As Long, _
                                     ByRef EndAcno As Long, ByRef WorkingDate As Date, _
                                     ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As Boolean

        Dim Npatable As New DataTable
        Dim LoanTable As New DataTable
        Dim OtherTable As New DataTable
        Dim LimitTable As New DataTable
        Dim dttemp As New DataTable
        Dim Sql As String = ""
        ' cultureName picks the langid of limitnature descriptions in the limit query, so Lmtdescr
        ' follows the current thread's UI culture.
        Dim lCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        Dim cultureName As String = lCulture.TextInfo.CultureName

        Try
            rNpaQuery = False
            ' Inner joins to customer, loandetails, accountcodes and accounts leave out any
            ' account missing one of those rows. GetIsNullForSQL supplies the dialect's null
            ' function, so a null status counts as 0 and passes the <> 9 test. The Castedesc
            ' subquery always reads Religion code 0, giving the same value on every row.
            Sql = "select am.acno, c.name,c.resaddress1,c.resaddress2, c.resaddress3, " & _
                  " c.rescity, c.respin, c.resphone1, c.resphone2, c.office, " & _
                  " c.officeaddress1,c.officeaddress2,c.officeaddress3, c.offcity, " & _
                  " c.offpin, c.offphone1, c.offphone2, c.groupno,c.Classification, " & _
                  " occupation,openingdate, ledger,am.AccumulatedInt, am.InterestInd7, am.npainterest, am.clearbalance ,LastOperationDate,am.npacode,am.npadate, " & _
                  " (select descr from classification where code = c.classification) as classdesc, " & _
                  " s.status, (select descr from accountstatus where code = s.status) as statdesc , " & _
                  " segment,(select descr from segment where code = segment) as segdesc, " & _
                  " category,(select descr from category where code = category) as catdesc, " & _
                  " Constitution,(select descr from constitution where code = Constitution) as consdesc, " & _
                  " occupation,(select descr from occupation where code = occupation) as occdesc, " & _
                  " ssi, (select descr from ssi where code = ssi) as ssidesc, activitycode, " & _
                  " (select descr from sector where code = activitycode) as sectordesc, " & _
                  " freezingind,( select descr from freezingind where code =freezingind) as freedesc, " & _
                  " ac.purpose, (select descr from purpose where code =ac.purpose) as purpdesc, " & _
                  " (select descr from Religion where code = 0 ) as Castedesc,c.cellphone " & _
                  " from accountmaster am,customer c,loandetails ld ,accountcodes ac,accounts s " & _
                  " Where s.CustomerNumber = c.Code And am.acno = ac.acno And am.acno = s.acno " & _
                  " and am.acno = ld.acno and " & GetIsNullForSQL() & "(s.status,0) <> 9 and s.basetype in(4,5) " & _
                  " and am.npacode > 1 and am.acno between " & stAcno & " and " & EndAcno

            AddToLog("rNpaQuery", Sql)
            LoanTable = OpenDataTable(Sql, "", True)
            ' With no qualifying account the function leaves before the subreport queries run and
            ' before any report is loaded.
            If LoanTable.Rows.Count = 0 Then Exit Function

            '--- loan account detail ---'
            Sql = "select ld.acno ,ld.InstalmentAmount, ld.principle ,ld.dueprinciple, ld.dueinterest, " & _
                  " ld.duecharges, ld.recprinciple, ld.recinterest, ld.reccharges, ld.firstinstdate, " & _
                  " ld.nextinstdate, ld.lastdisbdate, ld.numberofinst, ld.DueInstalment ,ld.PaidInstalment, " & _
                  " ld.InstFrequency, ld.installmenttype, ld.duesilentinterest, ld.duesilentpenal, " & _
                  " ld.loanmaturitydate , ld.duepenal, ld.recpenal, ld.duesilentcharges " & _
                  " from loandetails ld,accounts am where ld.acno = am.acno and " & GetIsNullForSQL() & "(am.status,0) <> 9 " & _
                  " and am.acno between " & stAcno & " and " & EndAcno

            ' This query filters only by range and status, not by npacode, so it can return loan
            ' rows for accounts that are not in LoanTable.
            AddToLog("rNpaQuery", Sql)
            OtherTable = OpenDataTable(Sql, "", True)

            ' Only entries with status below 8 are kept; the constant 'N' column ind and
            ' NormalDate renamed trdate go to the NpaInterestDetail subreport as they are.
            Sql = " select Auto,'N' as ind, AcNo, ApplyDate, IntNature, Amount, EffDate, AmountRec, " & _
                  " LastDtRec, ReverseAmount, ReverseDate, waiveAmount, waiveDate, NetAmount, " & _
                  " Particular, Status, NormalDate as trdate from npaintmaster where status < 8 " & _
                  " and acno in(select acno from accountmaster where " & GetIsNullForSQL() & _
                  "(status,0) <> 9 and acno between " & stAcno & " and " & EndAcno & ") "

            AddToLog("rNpaQuery", Sql)
            Npatable = OpenDataTable(Sql, "", True)

            ' The inner joins on acno and limit number mean a limit appears only when it has
            ' matching insurancemaster and securitydetails rows, and once for each such pair.
            ' insurancedate is selected twice, the second copy named inseffectivedate.
            Sql = "select l.acno, limitnumber, amount as limit, sanctiondate, effectivedate, " & _
                    " l.renewaldate, s.stockvalue, stockdate, s.stockeffectivedate, " & _
                    " s.stockfreq, s.stockrenewaldate, margin, documentdate, doceffectivedate, " & _
                    " docrenewaldate, drawingpower, dpeffectivedate, insuranceamount, " & _
                    " insurancedate,insurancedate as  inseffectivedate,i.renewaldate as insrenewaldate, " & _
                    " mortgage, limitnature, s.inspby, s.inspdate, s.insprenewaldate, " & _
                    " l.securitycode, l.operator, l.supervisor,s.authorised, l.status, " & _
                    " s.inspfreq, (select descr from securitynature where code = l.securitycode) secdescr, " & _
                    " (select descr from limitnature where code = limitnature and langid = '" & cultureName & "') Lmtdescr " & _
                    " from limitaccount l,insurancemaster i,securitydetails s " & _
                    " Where l.acno = i.acno And l.limitnumber = i.limitno " & _
                    " and l.acno =s.acno and l.limitnumber = s.limitno " & _
                    " and " & GetIsNullForSQL() & "(l.status,0) <> 9" & _
                    " and l.acno between " & stAcno & " and " & EndAcno & _
                    " order by l.acno,l.limitnumber "

            AddToLog("rNpaQuery", Sql)
            LimitTable = OpenDataTable(Sql, "", True)

            ' All binding depends on GetReport returning True for report 205; when it returns
            ' False the queried tables are never attached.
            If Myreport.GetReport(205, RptFileTypeEnum.Crystal, True) = True Then

                With Myreport.m_Report
                    ' The main table binds to the report's first table; the header objects are
                    ' then found by name in the first section of PageHeaderArea1.
                    .Database.Tables(0).SetDataSource(LoanTable)
                    ' An exception in this block, such as a text object or subreport name the
                    ' report lacks, is swallowed. The assignments after the failing one are
                    ' skipped, and the rest of the function still runs.
                    Try
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Account Details as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                        ' The user line reads userid/terminalid, for example "u1/3" for user u1 at
                        ' terminal 3.
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid

                        .Subreports("rptLimitDetail").Database.Tables(0).SetDataSource(LimitTable)
                        .Subreports("rptLoanDetails").Database.Tables(0).SetDataSource(OtherTable)
                        .Subreports("NpaInterestDetail").Database.Tables(0).SetDataSource(Npatable)
                    Catch ex As Exception

                    End Try
                End With

                ' Each label is built per dialect: Oracle joins text with || and to_char, while
                ' the other branch uses + and str.
                If Me.DBType = DataBaseTypeEnum.Oracle Then
                    Sql = "select 'Reasion ' || ltrim(to_char(code)) || ' ' as resion,description from NpaReasion "
                Else
                    ' str right-aligns the number in a padded field, so ltrim removes the leading
                    ' spaces before the label is formed.
                    Sql = "select 'Reasion ' + ltrim(str(code)) + ' ' as resion,description from NpaReasion "
                End If

                dttemp = OpenDataTable(Sql, "", True)
                If dttemp.Rows.Count = 0 Then
                    Sql = ""
                Else
                    Sql = ""
                    For Each mrow As DataRow In dttemp.Rows
                        ' Rows are joined with ", ". Codes 1 and 2 with descriptions A and B give
                        ' "Reasion 1  = A, Reasion 2  = B"; the doubled space comes from the
                        ' trailing space in resion.
                        Sql = Sql & IIf(Sql = "", "", ", ") & mrow("resion") & " = " & mrow("Description")
                    Next
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a query error, reaches the caller wrapped by LANVOVEXError. No
            ' partial result is returned.
            Throw LANVOVEXError(ex, "NpaQuery", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Loads report 201 from the provision rows of the single latest dateofcalculation, limited to
    ''' the account range and to positive provision. intval changes only the title text.
    ''' </summary>
    Private Function rNpaIntAmountBalance(ByRef Myreport As clsCallReport, ByRef stAcno As Long, _
                                   ByRef EndAcno As Long, ByRef intval As Short, ByVal mbranchcode As Integer, _
                                   ByVal userid As String, ByVal terminalid As Integer) As Boolean

        Dim WorkingDate As Date
        Dim Sql As String
        Dim Tempdt As New DataTable
        rNpaIntAmountBalance = False

        Try

            Sql = "select max(dateofcalculation) as caldate from npaprovisionmaster"
            Tempdt = OpenDataTable(Sql, "", True)
            ' max() yields one row even on an empty table, so Rows(0) exists. A null value means
            ' no provision has been calculated, and the function leaves before any report is
            ' loaded.
            If IsDBNull(Tempdt.Rows(0).Item("CalDate")) = True Then Exit Function
            WorkingDate = Tempdt.Rows(0).Item("CalDate")

            ' accounts and accounttype match on type code and on currency code compared in upper
            ' case. npadesc comes only from an npaparameter row whose status is 1; a null status
            ' counts as 0 and is not matched. The date is compared as the string
            ' GetDateStringForSQL produces.
            Sql = "select auto,p.acno,dateofcalculation, p.npacode,npanature ,baseamount, " & _
                  "Provisionrate,provision,netamount, am.name ,t.alphacode,t.accountname, " & _
                  "(select classification from npaparameter where code = p.npacode and " & GetIsNullForSQL() & _
                  "(status,0) =1) npadesc from npaprovisionmaster p ,accounts am ,accounttype t " & _
                  "Where am.Acno = p.Acno And am.AcType = t.Code And UPPER(am.CurrencyCode)=UPPER(t.CurrencyCode) and dateofcalculation ='" & GetDateStringForSQL(WorkingDate, False) & "' and provision >0 " & _
                  "AND p.ACNO BETWEEN " & stAcno & " AND " & EndAcno

            AddToLog("rNpaIntAmountBalance", Sql)
            Tempdt = OpenDataTable(Sql, "", True)

            If Myreport.GetReport(201, RptFileTypeEnum.Crystal, True) = True Then
                With Myreport.m_Report
                    .Database.Tables(0).SetDataSource(Tempdt)
                    Try
                        ' Here the text objects are looked up across the whole report definition
                        ' rather than inside a named area.
                        CType(Myreport.m_Report.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The intval values map to titles as follows: 0 gives the provision report
                        ' and 1 the provision balance, 2 and 4 give interest-provision balances,
                        ' and 3 the outstanding-amount provision balance. Any other value leaves
                        ' text2 as the report designer set it.
                        Select Case intval
                            Case 0
                                CType(Myreport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Provision Report as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                            Case 1
                                CType(Myreport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Provision Balance as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                            Case 2
                                CType(Myreport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Interest Provision when A/c Become Npa Balance as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                            Case 4
                                CType(Myreport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Interest Provision (when A/c Made NPA) balance as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                            Case 3
                                CType(Myreport.m_Report.ReportDefinition.ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Amount(OutStanding Balance) Provision balance as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                        End Select

                        CType(Myreport.m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                        CType(Myreport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NpaQuery", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loads report 204 with accounts whose NPA state changed between the latest and the previous
    ''' npaacmaster calculation dates. NorInd selects the direction of the change. Repdate is
    ''' overwritten with the latest calculation date for the caller, and the result becomes True
    ''' only after the report is loaded and filled.
    ''' </summary>
    Private Function rNpaNewAc(ByRef Myreport As clsCallReport, ByRef stAcno As Long, _
                   ByRef EndAcno As Long, ByRef NorInd As Short, ByVal userid As String, _
                   ByVal terminalid As Integer, ByVal mbranchcode As Integer, _
                   Optional ByRef Repdate As Date = Nothing) As Boolean

        'NorInd = 1:Npa, 2:Normal i.e. Making Npa Account Normal

        Dim Strsql As String
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        ' Keeps its initial empty string when no calculation date earlier than Repdate exists.
        Dim prevdate As Object = ""
        rNpaNewAc = False

        Try
            Strsql = "select max(dateofcal) as caldate from npaacmaster"

            dt = OpenDataTable(Strsql, "", True)
            ' A null maximum means npaacmaster holds no calculation, so nothing can be compared
            ' and the result stays False.
            If IsDBNull(dt.Rows(0).Item("CalDate")) = False Then
                Repdate = dt.Rows(0).Item("CalDate")
            Else
                Exit Function
            End If

            ' The previous date is the latest dateofcal strictly before Repdate.
            Strsql = "select max(dateofcal) as caldate from npaacmaster where dateofcal < '" & GetDateStringForSQL(Repdate, False) & "'"
            dt = OpenDataTable(Strsql, "", True)
            If IsDBNull(dt.Rows(0).Item("CalDate")) = False Then
                prevdate = dt.Rows(0).Item("CalDate")
            ElseIf NorInd = 2 Then
                Exit Function
            End If

            ' npaacmaster joins npaprovisionmaster on account and on the same calculation date, so
            ' an NPA row without a provision row for that date is not listed. alphacode is matched
            ' by type and currency.
            Strsql = "select a.Acno,DateofCal,EffDate,a.NpaCode, NpaReasion1,NpaReasion2,NpaReasion3,NpaReasion4,NpaReasion5,NpaReasion6, " & _
                     "NpaReasion7,NpaReasion8,NpaReasion9,NpaReasion10, NormalDate,a.Status as status, a.Operator,a.Supervisor, " & _
                     "DateofCalculation, b.NpaCode as bnpacode,NpaNature,BaseAmount,ProvisionRate, Provision,GlPlAcRef,ReversAmount," & _
                     "LastDateofRevers,NetAmount,am.name, " & _
                     "(select alphacode from accounttype where code = am.actype and CurrencyCode=am.CurrencyCode ) as alphacode, " & _
                     "(select accountname from accounttype where code = am.actype) as acname " & _
                     "from npaacmaster a,npaprovisionmaster b,accounts am " & _
                     "where a.acno = b.acno and a.dateofcal = b.dateofcalculation and am.acno = a.acno " & _
                     "and a.acno between " & stAcno & " and " & EndAcno
            If IsDateNull(prevdate) = False Then
                ' With latest date D2 and previous date D1, NorInd 1 keeps D2 rows whose acno has
                ' no D1 row, which are newly NPA accounts. NorInd 2 keeps D1 rows with no D2 row,
                ' which are accounts that returned to normal. An account present on both dates
                ' appears in neither list. IIf evaluates both branches, and both are dates here.
                Strsql = Strsql & " and  a.dateofcal = '" & GetDateStringForSQL(CDate(IIf(NorInd = 1, Repdate, prevdate)), False) & _
                                   "' and a.acno not in(select acno from npaacmaster where dateofcal = '" & _
                                   GetDateStringForSQL(CDate(IIf(NorInd = 2, Repdate, prevdate)), False) & "')"
            End If

            AddToLog("rNpaNewAc", Strsql)
            dt = OpenDataTable(Strsql, "", True)
            ' No changed account means the report is never loaded and the result stays False.
            If dt.Rows.Count = 0 Then Exit Function

            If Myreport.GetReport(204, RptFileTypeEnum.Crystal, True) = True Then

                Myreport.m_Report.Database.Tables(0).SetDataSource(dt)
                With Myreport.m_Report
                    ' Unlike the other reports, there is no inner Try here, so a missing text
                    ' object fails the whole call through LANVOVEXError.
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                    ' The print date sits in the page footer, while the user and title objects are
                    ' in the page header.
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    If NorInd = 1 Then
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa New Account Details as on date " & Repdate.ToString("dd/MMM/yyyy")
                    Else
                        CType(Myreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa Account become Normal as on date " & Repdate.ToString("dd/MMM/yyyy")
                    End If

                    If Me.DBType = DataBaseTypeEnum.Oracle Then
                        ' These labels carry only the code and a space; the " Reasion " word is
                        ' written once at the start of the text22 note.
                        Strsql = "select ltrim(code) || ' ' as resion,description from NpaReasion "
                    Else
                        Strsql = "select ltrim(str(code)) + ' ' as resion,description from NpaReasion "
                    End If

                    AddToLog("rNpaNewAc", Strsql)
                    dt1 = OpenDataTable(Strsql, "", True)
                    If dt1.Rows.Count = 0 Then
                        Strsql = ""
                    Else
                        Strsql = ""
                        For Each mrow As DataRow In dt1.Rows
                            Strsql = Strsql & IIf(Strsql = "", "", ", ") & mrow("resion") & " = " & mrow("Description")
                        Next
                    End If

                    ' text22 receives the reason list on a tabbed line after the Note heading,
                    ' followed by a fixed legend for the three nature values.
                    CType(Myreport.m_Report.ReportDefinition.ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Note :  Reasion " & vbNewLine & vbTab & Strsql & "'" & vbNewLine & " Nature 1= Turn Npa Interest, Nature 2 = Amount ,Nature 3 = interest Provision "

                    If Me.DBType = DataBaseTypeEnum.Oracle Then
                        ' Only parameters with status 1 are listed, ordered by code, each
                        ' formatted as "code = classification".
                        Strsql = "select ltrim(code) || ' = ' || classification as npapara from npaparameter where NVL(status,0)=1 order by code"
                    Else
                        Strsql = "select ltrim(str(code)) + ' = '+ classification as npapara from npaparameter where IsNull(status,0) =1 order by code"
                    End If

                    AddToLog("rNpaNewAc", Strsql)
                    dt1 = OpenDataTable(Strsql, "", True)

                    ' With no active parameter, text22 keeps only the reason note. Otherwise its
                    ' current text is read back and extended, for example with " Npa Code " and
                    ' then "2 = X, 3 = Y".
                    If dt1.Rows.Count > 0 Then
                        Strsql = ""
                        For Each mrow As DataRow In dt1.Rows
                            Strsql = Strsql & IIf(Strsql = "", "", ", ") & mrow("npapara")
                        Next
                        Strsql = CType(Myreport.m_Report.ReportDefinition.ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text & vbNewLine & " Npa Code " & vbNewLine & Strsql
                        CType(Myreport.m_Report.ReportDefinition.ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Strsql
                    End If
                End With
                ' Reached only after the detail rows exist and every text object was set, so True
                ' means a filled report.
                rNpaNewAc = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "rNpaNewAc", g_modName, True)
        End Try

    End Function

#End Region


End Class
