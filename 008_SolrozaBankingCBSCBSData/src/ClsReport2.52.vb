' Builds Crystal Reports documents for credit-management listings. Each public function composes a
' SQL string from its filter arguments using the dialect helpers GetIsNullForSQL and
' GetDateStringForSQL, and loads the rows through OpenDataTable. It binds those rows to the first
' table of a template obtained from clsCallReport.GetReport, then writes the title, branch header
' and user/terminal text into named page-header objects. Callers read the ByRef blnData flag:
' False with a Nothing result means nothing to show, and True means a populated ReportDocument.
' Exceptions reaching the outer Catch are wrapped by LANVOVEXError with the function name and
' g_modName and rethrown.
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.FunctionClass.clsFunctionClass
Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Reports"


    '---------------------- Credit Management -------------------------------
    Public Function GetInformationOfAdvanceSummary(ByRef blnData As Boolean, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, userid As String, terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument ' pass mworkingdate
        ' Returns one summary row per account type with limit totals, debit and credit balances,
        ' and overdue, excess-over-limit and over-a-year-past-renewal figures, each paired with an
        ' account count.
        Dim strQry As String
        Dim objReport As New clsCallReport
        Dim dtResult As DataTable
        Dim pMinus1Year As Date
        Dim dtCulture As System.Globalization.CultureInfo
        Dim strCulture As String

        Try
            ' The cutoff keeps month and day and subtracts one year. If the working date is day 29
            ' of month 2 and the prior year is not a leap year, DateSerial carries the surplus day
            ' over, giving day 1 of month 3.
            pMinus1Year = DateSerial(mworkingdate.Year - 1, mworkingdate.Month, mworkingdate.Day)
            strCulture = ""
            ' The UI culture name goes to GetSubQueryForLang, so the AccountStatus join uses the
            ' subquery for that language.
            dtCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCulture = dtCulture.TextInfo.CultureName

            ' The query is built only when GetReport returns True for template 10172 in OneView
            ' form, and objReport then supplies m_Report for binding below.
            If objReport.GetReport(10172, EnumClass.RptFileTypeEnum.OneView, True) Then
                ' A ClearBalance of zero or below counts as debit, with its absolute value added
                ' to TotDebit; a balance above zero counts as credit. The Overdue and Mat columns
                ' both take rows whose RenewalDate is before the working date and whose limit
                ' status is not 9. OverdueAmt sums absolute balances, while MatAmt is the absolute
                ' value of the signed sum. For excess, a balance of -120000 against a limit Amount
                ' of 100000 adds 20000 to ExceessAmt and 1 to ExceessAcNo. An account with no
                ' joined limit has a null Amount, so its excess test falls to the else 0 branch.
                strQry = "select at.code,at.AlphaCode " & _
                " ,sum(La.Amount) as AdvanceAmt " & _
                " ,count(La.AcNo) as AdvanceAcNo " & _
                " ,sum(case when am.ClearBalance <=0 then abs(am.ClearBalance) else 0 end) as TotDebit " & _
                " ,sum(case when am.ClearBalance <=0 then 1 else 0 end) as TotDebitNo " & _
                " ,sum(case when am.ClearBalance > 0 then abs(am.ClearBalance) else 0 end) as TotCredit " & _
                " ,Abs(sum(am.ClearBalance)) as Balance,count(am.Acno) as OutStandAcNo " & _
                " ,sum(case when la.RenewalDate < '" & GetDateStringForSQL(mworkingdate, False) & "' and " & GetIsNullForSQL() & "(la.Status,0) <> 9 then abs(am.ClearBalance) else 0 end ) as OverdueAmt " & _
                " ,sum(case when la.RenewalDate < '" & GetDateStringForSQL(mworkingdate, False) & "' and " & GetIsNullForSQL() & "(la.Status,0) <> 9 then 1 else 0 end ) as OverdueAcno " & _
                " ,abs(sum(case when la.RenewalDate < '" & GetDateStringForSQL(mworkingdate, False) & "' and " & GetIsNullForSQL() & "(la.Status,0) <> 9 then (am.ClearBalance) else 0 end )) as MatAmt " & _
                " ,sum(case when la.RenewalDate < '" & GetDateStringForSQL(mworkingdate, False) & "' and " & GetIsNullForSQL() & "(la.Status,0) <> 9 then 1 else 0 end ) as MatAcNo " & _
                " ,sum(case when (abs(am.ClearBalance) - (la.Amount)) > 0 then abs(abs(am.ClearBalance) - (la.Amount)) " & _
                " else 0 end) as ExceessAmt " & _
                " ,sum(case when abs(am.ClearBalance) - (la.Amount) > 0 " & _
                " then 1 else 0 end) as ExceessAcNo " & _
                " ,sum(case when la.RenewalDate < '" & GetDateStringForSQL(pMinus1Year, False) & "' then am.ClearBalance else 0 end ) as OneYearMatAmt " & _
                " ,sum(case when la.RenewalDate < '" & GetDateStringForSQL(pMinus1Year, False) & "' then 1 else 0 end ) as OneYearMatAcNo " & _
                " from Accounts A Left Outer Join " & GetSubQueryForLang("AccountStatus", strCulture) & " on A.Status = Code " & _
                " Left Outer Join LimitAccount LA On A.Acno = LA.Acno And " & GetIsNullForSQL() & "(LA.Status,0) <> 9 ,Accounttype At, AccountMaster AM " & _
                " where A.Actype = at.code And A.Acno = AM.Acno  And A.Acno between " & pFromAcNo & " And " & pToAcNo & " And A.Actype between " & pFromAcType & " And " & pToAcType & "  and " & GetIsNullForSQL() & "(A.Status,0) <> 9  " & _
                " group by at.code,at.AlphaCode"
            End If
            ' The finished query text is logged under the function name before it runs.
            AddToLog("GetInformationOfAdvanceSummary", strQry)
            dtResult = OpenDataTable(strQry, , True)

            ' With no rows the caller gets Nothing and blnData False, and no header text is
            ' written.
            If dtResult.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Rows bind to the first table of the template, so the SELECT column names must match
            ' the fields that table expects.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)

            ' txtRepTitle, txtBrName and txtUser are looked up by name in section 0 of
            ' PageHeaderArea1. A template lacking any of them raises an exception that the outer
            ' Catch wraps.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "SUMMARY OF OVERDRAFT INFORMATION As ON DATE " & mworkingdate.ToString("dd/MM/yyyy")
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' blnData becomes True only after binding and every header assignment have succeeded.
            blnData = True
            Return objReport.m_Report

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the function name and g_modName.
            Throw LANVOVEXError(ex, "GetInformationOfAdvanceSummary", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists accounts of base type 4 or 5 that were opened on mvarOpenDate in branch mbranchcode,
    ''' have Authorised = 0 and a status other than 9, and fall within the account number and type
    ''' ranges. Accounts with a SuretyAccount row for the same branch are left out.
    ''' </summary>
    Public Function GetListOfAccountOpenWithOutSurety(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, userid As String, terminalid As Integer, ByVal mvarOpenDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQry As String
        Dim objReport As New clsCallReport
        Dim dtResult As DataTable
        Try
            If objReport.GetReport(10181, EnumClass.RptFileTypeEnum.OneView, True) Then
                ' Limit Amount and DrawingPower come from correlated subqueries rather than a
                ' join, so an account with several live limit rows still appears once. An account
                ' with none gets null in both columns. The NOT IN test is limited to mbranchcode,
                ' so a surety row filed under another branch does not exclude the account.
                strQry = " select a.branchcode,a.Basetype, a.Acno,at.Code,at.AlphaCode,at.AccountName, a.name,a.OpeningDate" & _
                        ",abs(am.ClearBalance) as balance  " & _
                        " ,(Select sum(Amount) from limitaccount where " & GetIsNullForSQL() & " (status,0) <> 9 and acno =a.Acno) as LimitAmount " & _
                        " ,(Select sum(DrawingPower) from limitaccount where " & GetIsNullForSQL() & " (status,0) <> 9 and acno =a.Acno) as DrawingPower  " & _
                        " from accounts a,accountmaster am,accounttype at where  a.OpeningDate  = ' " & GetDateStringForSQL(mvarOpenDate, False) & "' and  " & _
                        " a.branchcode = " & mbranchcode & " and a.BaseType in (4,5)  and " & GetIsNullForSQL() & "(a.status,0) <>9 and a.Authorised = 0 " & _
                        " and a.Acno =am.Acno and a.Actype = at.Code and a.acno between " & pFAcno & " and " & pTAcno & " and a.actype between " & pFAcType & " and " & pTAcType & " " & _
                        " and a.Acno not in (select acno from SuretyAccount where branchcode = " & mbranchcode & ") "

            End If
            AddToLog("GetInformationOfAdvanceSummary", strQry)
            dtResult = OpenDataTable(strQry, , True)
            ' The same empty-result contract applies: Nothing with blnData False, and no header
            ' text written.
            If dtResult.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)

            ' The title shows the opening date being listed, not the working date.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ACCOUNT OPENED WITHOUT SURETY ON " & mvarOpenDate.ToString("dd/MM/yyyy")
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError under this function's name.
            Throw LANVOVEXError(ex, "GetListOfAccountOpenWithOutSurety", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Produces one of eight LC reports chosen by pReportType. Each type sets its own template id,
    ''' file type, title, extra filter and header objects. Every type reads LC master rows with
    ''' Authorised = 1 and a null or zero status, joined to accounts of base type 3 or 4, with the
    ''' balance and residential contact columns. blnData is also False when GetReport fails for the
    ''' chosen template.
    ''' </summary>
    Public Function GetLCRegister(ByRef blnData As Boolean, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal userid As String, ByVal terminalid As Integer, ByVal pReportType As Integer, ByVal mworkingdate As Object, Optional ByVal pFromLcNo As Double = 0, Optional ByVal pToLcNo As Double = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQry As String
        Dim dtResult As New DataTable
        Dim dtAmndResult As New DataTable
        Dim dtCovLtr As New DataTable
        Dim objReport As New clsCallReport
        Dim pIsNull As String = GetIsNullForSQL()
        Dim pReportId As Integer
        Dim pReportTitle As String
        Dim pFileType As EnumClass.RptFileTypeEnum
        Dim i As Integer
        Dim pLcNo As String
        Dim drnew As DataRow

        Try

            ' Types 2 and 7 also resolve the customer's ChmName and SecName codes to names through
            ' two more Customer joins, with missing names shown as empty strings. They compute
            ' Commission as Amount times CommissionPer over 100, so 50000 at 2 gives 1000, and
            ' OutStanding equals Amount, with nulls read as 0.
            If pReportType = 2 Or pReportType = 7 Then
                strQry = "select " & pIsNull & "(Chm1.Name,'') as PrecedentName, " & pIsNull & "(Sec1.Name,'')  as VicePrecedentName , l.*,a.CurrencyCode,am.ClearBalance as Balance " & _
                         ",a.Name  as AccountName,a.AcType,a.Ledger,  c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.ResPhone1,c.ResPhone2,c.EmailId " & _
                         ", ((" & pIsNull & "(l.Amount,0) *  " & pIsNull & "(l.CommissionPer,0))/100) as Commission," & pIsNull & "(l.Amount,0) as OutStanding   ," & _
                         pIsNull & "(l.commitmentcharge,0) commitmentcharge," & _
                         pIsNull & "(l.othercharges,0) othercharges " & _
                         " from lcmaster l inner join accounts a " & _
                         " on l.acno = a.acno and a.basetype in (3,4) " & _
                         " left outer join accountmaster am " & _
                         " on am.acno = a.acno " & _
                         " left outer join customer c "

                ' Under Oracle both sides of the ChmName and SecName joins pass through to_char so
                ' they compare as text; other databases compare the columns directly.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQry += " on a.customernumber = c.code Left Outer Join Customer Chm1 on (to_char(c.ChmName) = to_char(chm1.Code)) Left Outer Join Customer Sec1 on (to_char(c.SecName) = to_char(Sec1.Code))  "
                Else
                    strQry += " on a.customernumber = c.code Left Outer Join Customer Chm1 on (c.ChmName = chm1.Code) Left Outer Join Customer Sec1 on (c.SecName = Sec1.Code)  "
                End If
                ' Each filter appended later starts with "and", so it depends on this WHERE
                ' clause.
                strQry += " where l.Authorised = 1 and " & pIsNull & "(l.Status,0) = 0 "
            Else
                strQry = "select l.*,a.CurrencyCode,am.ClearBalance as Balance ,a.Name  as AccountName,a.AcType,a.Ledger, " & _
                         " c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.ResPhone1,c.ResPhone2,c.EmailId " & _
                         " ," & pIsNull & "(l.commitmentcharge,0) commitmentcharge," & _
                         pIsNull & "(l.othercharges,0) othercharges " & _
                         " from lcmaster l inner join accounts a " & _
                         " on l.acno = a.acno and a.basetype in (3,4) " & _
                         " left outer join accountmaster am " & _
                         " on am.acno = a.acno " & _
                         " left outer join customer c " & _
                         " on a.customernumber = c.code " & _
                         " where l.Authorised = 1 and " & pIsNull & "(l.Status,0) = 0 "

            End If

            ' The LC number range applies only when both bounds are positive, and the bounds are
            ' inclusive. Leaving either at its default of 0 keeps all numbers.
            If pFromLcNo > 0 AndAlso pToLcNo > 0 Then
                strQry = strQry & " and l.LcNo >= " & pFromLcNo & "  and l.LcNo <= " & pToLcNo & " "
            End If

            ' The ModuleId test (null read as 0) separates the families: 0 for types 1 to 4 and 8,
            ' 1 for types 5 and 6, and 2 for type 7. Types 1, 2, 5, 6 and 7 keep LCDate
            ' inclusively between pFromDate and pToDate.
            If pReportType = 1 Then
                strQry = strQry & " and l.LCDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.LCDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 0 & " "
                pFileType = EnumClass.RptFileTypeEnum.PaperView
                pReportId = 10207
                pReportTitle = "Lc Printing "
            ElseIf pReportType = 2 Then
                strQry = strQry & " and l.LCDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.LCDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 0 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10208
                pReportTitle = "Lc Register "
            ElseIf pReportType = 3 Then
                ' Type 3 ignores pToDate. It keeps LCs whose LastShipmentDate is on or before
                ' pFromDate and whose RemAmount is still positive.
                strQry = strQry & " and l.LastShipmentDate <= '" & GetDateStringForSQL(pFromDate, False) & "'  and " & pIsNull & "(l.RemAmount,0) > 0 "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 0 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10209
                pReportTitle = "Lc Overdue Register "
            ElseIf pReportType = 4 Then
                ' Type 4 also treats pFromDate as an as-on date, here against LcDate, and keeps
                ' only a positive RemAmount.
                strQry = strQry & " and l.LcDate <= '" & GetDateStringForSQL(pFromDate, False) & "'  and " & pIsNull & "(l.RemAmount,0) > 0 "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 0 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10210
                pReportTitle = "Lc Outstanding Register "
            ElseIf pReportType = 5 Then
                strQry = strQry & " and l.LCDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.LCDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 1 & " "
                pFileType = EnumClass.RptFileTypeEnum.PaperView
                pReportId = 10211
                pReportTitle = "Lc Amendment Covering Letter "
            ElseIf pReportType = 6 Then
                strQry = strQry & " and l.LCDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.LCDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 1 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10212
                pReportTitle = "Lc Amendment Register "
            ElseIf pReportType = 7 Then
                strQry = strQry & " and l.LCDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.LCDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 2 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10213
                pReportTitle = "Lc Cancellation Register "
            ElseIf pReportType = 8 Then
                ' Type 8 filters on RetireDate instead of LCDate and requires RetireAuthorised =
                ' 1.
                strQry = strQry & " and l.RetireAuthorised = 1 " & _
                " and l.RetireDate >= '" & GetDateStringForSQL(pFromDate, False) & "'  and l.RetireDate <= '" & GetDateStringForSQL(pToDate, False) & "' "
                strQry = strQry & " and " & pIsNull & "(l.ModuleId,0) = " & 0 & " "
                pFileType = EnumClass.RptFileTypeEnum.OneView
                pReportId = 10232
                pReportTitle = "Lc Retirement Register "
            End If

            ' A pReportType outside 1 to 8 adds no filter and reaches GetReport with pReportId
            ' still 0 and pFileType at its default. Every type is ordered by LcDate.
            strQry = strQry & " Order by l.LcDate"

            ' The template is loaded before the query runs; if loading fails, the function returns
            ' Nothing with blnData False without querying.
            If objReport.GetReport(pReportId, pFileType, True) = True Then
                dtResult = OpenDataTable(strQry, , True)
                If dtResult.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                objReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
                ' Any error while filling headers or the subreport is caught and dropped here, so
                ' the report is still returned with blnData True even when a named object is
                ' missing.
                Try
                    Select Case pReportType
                        Case 1
                            ' The Object date arguments are joined into the title by their default
                            ' string conversion.
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pReportTitle & " Working Date : " & mworkingdate & " From : " & pFromDate & " To : " & pToDate & ""
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                            ' pLcNo gathers the main result's LC numbers as a comma list for the
                            ' amendment subreport. LcNo values 5, 0 and 7 give "5,7", because
                            ' non-numeric and non-positive values are skipped.
                            pLcNo = ""
                            If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then
                                For i = 0 To dtResult.Rows.Count - 1
                                    If IIf(IsNumeric(dtResult.Rows(i).Item("LcNo")), dtResult.Rows(i).Item("LcNo"), 0) > 0 Then
                                        If pLcNo <> "" Then
                                            pLcNo = pLcNo & ","
                                        End If
                                        pLcNo = pLcNo & dtResult.Rows(i).Item("LcNo") & ""
                                    End If
                                Next


                            End If


                            strQry = "Select * from LCAmendment "
                            If pLcNo.Trim <> "" Then
                                strQry = strQry & " where LcNo in (" & pLcNo & ") "
                            Else
                                ' An empty list becomes "where 1 = 2", which returns LCAmendment's
                                ' columns with no rows instead of an empty IN clause.
                                strQry = strQry & " where 1 = 2"
                            End If

                            dtAmndResult = OpenDataTable(strQry, , True)
                            ' With no amendments, one row with LcNo 999 is added and suppression
                            ' of the subreport's first section is switched off. When amendments
                            ' exist, that section is suppressed. Either way the table is then
                            ' bound to LcAmendment.rpt.
                            If dtAmndResult.Rows.Count = 0 Then
                                drnew = dtAmndResult.NewRow
                                drnew("LcNo") = 999
                                dtAmndResult.Rows.Add(drnew)

                                objReport.m_Report.Subreports("LcAmendment.rpt").ReportDefinition.Sections(0).SectionFormat.EnableSuppress = False

                            Else

                                objReport.m_Report.Subreports("LcAmendment.rpt").ReportDefinition.Sections(0).SectionFormat.EnableSuppress = True
                            End If
                            objReport.m_Report.Subreports("LcAmendment.rpt").Database.Tables(0).SetDataSource(dtAmndResult)


                        ' Types 2, 6, 7 and 8 share the txtReportHeader, txtReportTitle and
                        ' txtReportAuthor layout, with a From/To title.
                        Case 2, 6, 7, 8
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportHeader"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pReportTitle & " Working Date : " & mworkingdate & " From : " & pFromDate & " To : " & pToDate & ""
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportAuthor"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                            If pReportType = 2 Then
                                Try

                                    ' For type 2 the formula field Type is set to the literal '1'.
                                    ' A template without that field is tolerated by the empty
                                    ' inner Catch.
                                    objReport.m_Report.DataDefinition.FormulaFields("Type").Text = "'" & 1 & "'"
                                Catch ex As Exception

                                End Try
                            End If
                        ' Types 3 and 4 show only pFromDate, as an as-on date, matching their
                        ' filters.
                        Case 3, 4
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportHeader"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pReportTitle & " Working Date : " & mworkingdate & " As on Date : " & pFromDate
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtReportAuthor"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                        ' Type 5 writes to txtBankName, txtRepTitle and txtuserid instead.
                        Case 5
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pReportTitle & " Working Date : " & mworkingdate & " From : " & pFromDate & " To : " & pToDate & ""
                            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

                    End Select
                Catch ex As Exception

                End Try
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return (objReport.m_Report)

        Catch ex As Exception
            ' Errors not caught by the inner blocks are rethrown through LANVOVEXError under this
            ' function's name.
            Throw LANVOVEXError(ex, "GetLCRegister", g_modName, True)
        End Try

    End Function

#End Region


End Class
