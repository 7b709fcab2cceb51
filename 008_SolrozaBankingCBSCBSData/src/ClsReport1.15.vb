' Builds the Crystal Reports limit register for a range of limit accounts. getLimitRegister turns
' its many optional range arguments into SQL conditions, and builds a readable summary of the same
' filters for the report header. It runs one query for the limit rows. Only when that query
' returns rows does it run a second query for insurance details of the same accounts. It then
' loads the chosen layout through clsCallReport, binding the first table to the main report and
' the second to its subreport. The caller learns whether data was found through the ByRef flag and
' gets Nothing when there is none.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
	Inherits clsCommon

    ''' <summary>
    ''' Returns the bound report, or Nothing when the account range is reversed, when no limit rows
    ''' match, or when GetReport reports failure. A Date argument left at its midnight default,
    ''' which equals New Date, means that filter is off. An amount pair left at zero also means off.
    ''' For a date range, only the start value decides whether the filter applies; the end value is
    ''' then used as passed. blndata is set True only when a report is returned, and it is left
    ''' untouched on the reversed-range exit.
    ''' </summary>
    Public Function getLimitRegister(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mClosingAc As Boolean, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mStartLmtDt As Date = #12:00:00 AM#, Optional ByVal mEndLmtDt As Date = #12:00:00 AM#, Optional ByVal mStartLmtRenDt As Date = #12:00:00 AM#, Optional ByVal mEndLmtRenDt As Date = #12:00:00 AM#, Optional ByVal mStartLmtAmt As Decimal = 0, Optional ByVal mEndLmtAmt As Decimal = 0, Optional ByVal mStartStkDt As Date = #12:00:00 AM#, Optional ByVal mEndStkDt As Date = #12:00:00 AM#, Optional ByVal mStartStkRenDt As Date = #12:00:00 AM#, Optional ByVal mEndStkRenDt As Date = #12:00:00 AM#, Optional ByVal mStartStkAmt As Decimal = 0, Optional ByVal mEndStkAmt As Decimal = 0, Optional ByVal mStartDocDt As Date = #12:00:00 AM#, Optional ByVal mEndDocDt As Date = #12:00:00 AM#, Optional ByVal mStartDocRenDt As Date = #12:00:00 AM#, Optional ByVal mEndDocRenDt As Date = #12:00:00 AM#, Optional ByVal mStartDPAmt As Decimal = 0, Optional ByVal mEndDPAmt As Decimal = 0, Optional ByVal mStartInsurDt As Date = #12:00:00 AM#, Optional ByVal mEndInsurDt As Date = #12:00:00 AM#, Optional ByVal mStartInsurRenDt As Date = #12:00:00 AM#, Optional ByVal mEndInsurRenDt As Date = #12:00:00 AM#, Optional ByVal mStartInsurAmt As Decimal = 0, Optional ByVal mEndInsurAmt As Decimal = 0, Optional ByVal mStartMortAmt As Decimal = 0, Optional ByVal mEndMortAmt As Decimal = 0, Optional ByVal mStartInspDt As Date = #12:00:00 AM#, Optional ByVal mEndInspDt As Date = #12:00:00 AM#, Optional ByVal mStartInspRenDt As Date = #12:00:00 AM#, Optional ByVal mEndInspRenDt As Date = #12:00:00 AM#, Optional ByVal mFromOpenDate As Date = #12:00:00 AM#, Optional ByVal mToOpenDate As Date = #12:00:00 AM#, Optional ByVal mCurrencyCode As String = "", Optional ByVal pFromSecNature As Integer = 0, Optional ByVal pToSecNature As Integer = 0, Optional ByVal pSanEffDate As Integer = 0, Optional ByVal mLimitType As Integer = 3, Optional ByVal FromReviewDate As Date = #12:00:00 AM#, Optional ByVal ToReviewDate As Date = #12:00:00 AM#, Optional ByVal FromNextReviewDate As Date = #12:00:00 AM#, Optional ByVal ToNextReviewDate As Date = #12:00:00 AM#, Optional ByVal limitStatus As Short = 1) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim ObjReportCall As New clsCallReport
        ' tblLimitDetail feeds the main report and tblLimitDetail2 feeds the insurance subreport;
        ' both are replaced by OpenDataTable results further down.
        Dim tblLimitDetail As New DataTable
        Dim tblLimitDetail2 As New DataTable
        Dim objclsSqlServer As New clsSqlServer

        Dim strQuery As String
        Dim strRenewQuery As String
        Dim strRenewLimitStr As String
        Dim DisplayType As Long
        Dim CultInfo As CultureInfo
        Dim mlngBankNature As String
        Dim strLimitDate As String
        Dim strLimitDetails As String
        Dim strLimitRenewStr As String
        Dim strDocRenewStr As String

        Try
            ' DisplayType is written into every result row as a constant column, 1 for a CBS bank
            ' and 0 otherwise, so the layout can switch on it.
            If getBankNature() = EnumClass.BankEnum.CBS Then
                DisplayType = 1
            Else
                DisplayType = 0
            End If

            ' A reversed account range returns before any query runs. For example, 500 to 100
            ' gives Nothing and leaves blndata as the caller passed it.
            If mStartAcNo > mEndAcNo Then
                Return Nothing
            End If
            strRenewQuery = ""
            strDocRenewStr = ""
            strLimitRenewStr = ""
            Dim dtLimit As New dBankParameters
            mlngBankNature = ""
            ' The UI culture name is passed to GetSubQueryForLang, so the security-nature and
            ' limit-nature descriptions are joined in the language of the current thread.
            CultInfo = Thread.CurrentThread.CurrentUICulture()
            mlngBankNature = CultInfo.TextInfo.CultureName
            strRenewQuery = " and (l.docrenewaldate is null or l.docrenewaldate >= '" & GetDateStringForSQL(mWorkingDate, False) & "') " & "and (l.renewaldate is null or l.renewaldate>='" & GetDateStringForSQL(mWorkingDate, False) & "') "

            ' The document and limit renewal conditions are built here but added to the filter
            ' only further down, together with their header text. Rows that have no renewal date
            ' set still pass these conditions.
            If mStartDocRenDt <> #12:00:00 AM# Then
                strDocRenewStr = " and (l.docrenewaldate is null or l.docrenewaldate between '" & GetDateStringForSQL(mStartDocRenDt, False) & "' and '" & GetDateStringForSQL(mEndDocRenDt, False) & "') "
            End If

            If mStartLmtRenDt <> #12:00:00 AM# Then
                strLimitRenewStr = " and (l.renewaldate is null or l.renewaldate between '" & GetDateStringForSQL(mStartLmtRenDt, False) & "' and '" & GetDateStringForSQL(mEndLmtRenDt, False) & "') "
            End If

            If mStartLmtDt <> #12:00:00 AM# Then
                ' pSanEffDate picks which date the limit-date range tests: 0 means the sanction
                ' date, and any other value means the DP effective date. The header text says
                ' "Limit date" either way.
                If pSanEffDate = 0 Then
                    strLimitDate = " and l.sanctiondate between '" & GetDateStringForSQL(mStartLmtDt, False) & "' and '" & GetDateStringForSQL(mEndLmtDt, False) & "' "
                Else
                    strLimitDate = " and l.DPEffectiveDate between '" & GetDateStringForSQL(mStartLmtDt, False) & "' and '" & GetDateStringForSQL(mEndLmtDt, False) & "' "
                End If
                ' strLimitDetails grows in step with strLimitDate and becomes the filter line in
                ' the report header. Its dates use SQLDATEFORMAT(False) rather than the SQL date
                ' string used in the query.
                strLimitDetails = " Limit date from " & mStartLmtDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndLmtDt.ToString(SQLDATEFORMAT(False)) & " "
            Else
                strLimitDate = ""
                strLimitDetails = ""
            End If

            If mFromOpenDate <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and m.openingDate between '" & GetDateStringForSQL(mFromOpenDate, False) & "' and '" & GetDateStringForSQL(mToOpenDate, False) & "' "
                strLimitDetails = strLimitDetails & " A/c Opening Date from " & mFromOpenDate.ToString(SQLDATEFORMAT(False)) & " To " & mToOpenDate.ToString(SQLDATEFORMAT(False)) & " "
            End If

            If mStartLmtRenDt <> #12:00:00 AM# And strLimitRenewStr <> "" Then
                strLimitDate = strLimitDate & strLimitRenewStr
                strLimitDetails = strLimitDetails & " Limit renewal date from " & mStartLmtRenDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndLmtRenDt.ToString(SQLDATEFORMAT(False)) & " "
            End If

            ' An amount range is on when either bound is nonzero, so 0 to 50000 keeps amounts
            ' between 0 and 50000 inclusive. The SQL text uses the invariant culture so the
            ' decimal separator stays a dot whatever the thread culture. The header uses a fixed
            ' two-decimal pattern, so 1500 becomes 1500.00.
            If mStartLmtAmt <> 0 Or mEndLmtAmt <> 0 Then
                strLimitDate = strLimitDate & " and l.amount between " & mStartLmtAmt.ToString(CultureInfo.InvariantCulture) & " and " & mEndLmtAmt.ToString(CultureInfo.InvariantCulture) & " "
                strLimitDetails = strLimitDetails & " Limit " & mStartLmtAmt.ToString("#########0.00") & " To " & mEndLmtAmt.ToString("#########0.00") & " "
            End If

            If mStartStkDt <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and l.stockeffectivedate between '" & GetDateStringForSQL(mStartStkDt, False) & "' and '" & GetDateStringForSQL(mEndStkDt, False) & "' "
                strLimitDetails = strLimitDetails & " Stock date from " & mStartStkDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndStkDt.ToString(SQLDATEFORMAT(False)) & " "
            End If

            ' The stock renewal range narrows the rows but keeps those with no stock renewal date.
            ' It adds nothing to the header text.
            If Not IsNothing(mStartStkRenDt) And mStartStkRenDt <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and (l.stockrenewaldate is null or l.stockrenewaldate between '" & GetDateStringForSQL(mStartStkRenDt, False) & "' and '" & GetDateStringForSQL(mEndStkRenDt, False) & "') "
            End If

            If mStartStkAmt <> 0 Or mEndStkAmt <> 0 Then
                strLimitDate = strLimitDate & " and l.stockvalue between " & mStartStkAmt.ToString(CultureInfo.InvariantCulture) & " and " & mEndStkAmt.ToString(CultureInfo.InvariantCulture) & " "
                strLimitDetails = strLimitDetails & " Stock from " & mStartStkAmt.ToString("#########0.00") & "  To " & mEndStkAmt.ToString("#########0.00") & " "
            End If
            If mStartDocDt <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and l.documentdate between '" & GetDateStringForSQL(mStartDocDt, False) & "' and '" & GetDateStringForSQL(mEndDocDt, False) & "' "
                strLimitDetails = strLimitDetails & " Document date from " & mStartDocDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndDocDt.ToString(SQLDATEFORMAT(False)) & " "
            End If
            If Not IsNothing(mStartDocRenDt) And mStartDocRenDt <> #12:00:00 AM# And strDocRenewStr <> "" Then
                strLimitDate = strLimitDate & strDocRenewStr
                strLimitDetails = strLimitDetails & " document renewal date from " & mStartDocRenDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndDocRenDt.ToString(SQLDATEFORMAT(False)) & " "
            End If
            If mStartDPAmt <> 0 Or mEndDPAmt <> 0 Then
                strLimitDate = strLimitDate & " and l.DrawingPower between " & mStartDPAmt.ToString(CultureInfo.InvariantCulture) & " and " & mEndDPAmt.ToString(CultureInfo.InvariantCulture) & " "
                strLimitDetails = strLimitDetails & " DP from " & mStartDPAmt.ToString("#########0.00") & "  to " & mEndDPAmt.ToString("#########0.00") & " "
            End If
            ' Unlike the stock and document renewal filters, the inspection date and inspection
            ' renewal ranges drop rows whose date is null, because BETWEEN is not true for null.
            If mStartInspDt <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and L.Inspdate between '" & GetDateStringForSQL(mStartInspDt, False) & "' and '" & GetDateStringForSQL(mEndInspDt, False) & "' "
                strLimitDetails = strLimitDetails & " Inspection date from " & mStartInspDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndInspDt.ToString(SQLDATEFORMAT(False)) & " "
            End If
            If mStartInspRenDt <> #12:00:00 AM# Then
                strLimitDate = strLimitDate & " and l.insprenewaldate between '" & GetDateStringForSQL(mStartInspRenDt, False) & "' and '" & GetDateStringForSQL(mEndInspRenDt, False) & "' "
                strLimitDetails = strLimitDetails & " Inspection renewal date from " & mStartInspRenDt.ToString(SQLDATEFORMAT(False)) & " To " & mEndInspRenDt.ToString(SQLDATEFORMAT(False)) & " "
            End If
            ' Unless closed accounts are asked for, accounts with status 9 are left out. A null
            ' status counts as 0 through the database's null function, so such accounts stay in.
            If mClosingAc = False Then
                strLimitDate = strLimitDate & " and " & GetIsNullForSQL() & "(m.status,0)<>9 "
            End If
            If mCurrencyCode <> "" Then
                ' The currency code is upper-cased on both sides so the match ignores case, and
                ' any single quote is doubled before it goes into the literal.
                strLimitDate = strLimitDate & " and UPPER(a.currencycode) ='" & mCurrencyCode.ToUpper().Replace("'", "''") & "' "
            End If
            ' The security code range applies only when both bounds are above zero; a single bound
            ' on its own is ignored.
            If pFromSecNature > 0 AndAlso pToSecNature > 0 Then
                strLimitDate = strLimitDate & " and l.securitycode between " & pFromSecNature & " and " & pToSecNature & " "
            End If
            ' Each review and next-review bound is applied on its own, so one bound alone gives an
            ' open-ended range. These four filters are not echoed in the header text.
            If FromReviewDate <> New Date Then
                strLimitDate = strLimitDate & " and l.Reviewdate >=  '" & GetDateStringForSQL(FromReviewDate, False) & "' "
            End If
            If ToReviewDate <> New Date Then
                strLimitDate = strLimitDate & " and l.Reviewdate <=  '" & GetDateStringForSQL(ToReviewDate, False) & "' "
            End If
            If FromNextReviewDate <> New Date Then
                strLimitDate = strLimitDate & " and l.NextReviewdate >=  '" & GetDateStringForSQL(FromNextReviewDate, False) & "' "
            End If
            If ToNextReviewDate <> New Date Then
                strLimitDate = strLimitDate & " and l.NextReviewdate <=  '" & GetDateStringForSQL(ToNextReviewDate, False) & "' "
            End If
            ' Both branches ask for the same columns and differ only in null and row-limit syntax:
            ' NVL with a MIN subquery for Oracle, and isnull with TOP 1 otherwise. openingbalance
            ' falls back in three steps. First comes the account's closing balance in this branch
            ' on mEndLmtDt. Failing that, it takes the opening balance on the earliest later
            ' transaction date, and failing that, the account's own opening balance, or 0. Only
            ' limits whose authorised column is 0 are listed, and the account number range is
            ' inclusive.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strQuery = " select distinct l.acno,l.Reviewdate,l.NextReviewdate, " & DisplayType & " as DisplayType, a.alphacode as actype, m.name, l.limitnumber, l.amount, l.sanctiondate, " _
                        & " l.effectivedate, l.renewaldate, l.stockvalue, l.stockeffectivedate, " _
                        & " l.stockfreq, l.stockrenewaldate, l.margin, l.documentdate, l.doceffectivedate, " _
                        & " l.docrenewaldate, l.drawingpower as dp, l.dpeffectivedate, limitnature.descr as limitnature, " _
                        & " l.inspby, l.inspdate,  l.insprenewaldate, SecurityNature.descr as secnature," _
                        & " u.alphacode as operator, " _
                        & " u1.alphacode as supervisor, l.status,a.CurrencyCode" _
                        & ", NVL((select  closingbalance" _
                        & " from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mEndLmtDt, False) & "' and b.branchcode=" & mbranchcode & ")," _
                        & "  NVL((select openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mEndLmtDt, False) & "') and b.branchcode=" & mbranchcode & " and b.acno = m.acno),  NVL(m.openingbalance,0))) as openingbalance" _
                        & ",Case  NVL(l.status,0) when 0 then 'Operative'" _
                        & " when 9 then 'Closed'" _
                        & " end limitStatus " _
                        & " from limitaccount l " _
                        & " LEFT OUTER JOIN users u ON l.operator=u.code " _
                        & " LEFT OUTER JOIN users u1 ON l.supervisor=u1.code " _
                        & " LEFT OUTER JOIN  " & GetSubQueryForLang("SecurityNature", mlngBankNature) & " on L.securitycode = SecurityNature.code  " _
                        & " LEFT OUTER JOIN   " & GetSubQueryForLang("limitnature", mlngBankNature) & " on L.limitnature = limitnature.code  " _
                        & " ,accounts m,accounttype a " _
                        & " Where  l.acno = m.acno and m.actype = a.code And m.CurrencyCode = a.CurrencyCode " _
                        & " and l.authorised =0 " _
                        & " and l.acno between " & mStartAcNo & " and " & mEndAcNo & " " _
                        & strLimitDate & " "
                ' Only the Operative and AccountClosed values add a status condition; any other
                ' limitStatus value leaves limits of every status in the result. The CASE column
                ' shows status 0 as Operative and 9 as Closed, and any other status as null.
                Select Case limitStatus
                    Case AccountStatusEnum.Operative
                        strQuery = strQuery & "and NVL(l.status,0) = " & limitStatus
                    Case AccountStatusEnum.AccountClosed
                        strQuery = strQuery & "and NVL(l.status,0) = " & limitStatus
                End Select
                ' A limit type of 3 means no TodAtInt filter; any other value must match the
                ' column exactly. Rows are ordered by account and then limit number, which the
                ' layout's grouping relies on.
                If mLimitType <> 3 Then strQuery = strQuery & " and l.TodAtInt = " & mLimitType & ""
                strQuery = strQuery & " order by l.acno,l.limitnumber "
            Else
                ' TOP 1 with ORDER BY trndate picks the earliest balance row after mEndLmtDt,
                ' giving the same fallback value as the MIN subquery in the Oracle branch.
                strQuery = " select distinct l.acno ,l.Reviewdate,l.NextReviewdate , " & DisplayType & " as DisplayType , a.alphacode as actype, m.name, l.limitnumber, l.amount, l.sanctiondate, " _
                            & " l.effectivedate, l.renewaldate, l.stockvalue, l.stockeffectivedate, " _
                            & " l.stockfreq, l.stockrenewaldate, l.margin, l.documentdate, l.doceffectivedate, " _
                            & " l.docrenewaldate, l.drawingpower as dp, l.dpeffectivedate, limitnature.descr as limitnature, " _
                            & " l.inspby, l.inspdate,  l.insprenewaldate, SecurityNature.descr as secnature," _
                            & " u.alphacode as operator, " _
                            & " u1.alphacode as supervisor, l.status,a.CurrencyCode," _
                            & " isnull((select top 1 closingbalance from balances b where b.acno=m.acno " _
                            & " and b.trndate='" & GetDateStringForSQL(mEndLmtDt, False) & "' and b.branchcode=" & mbranchcode & ")," _
                            & " isnull((select top 1 openingbalance " _
                            & " from balances b where b.trndate>'" & GetDateStringForSQL(mEndLmtDt, False) & "' and b.branchcode=" & mbranchcode & " and b.acno = m.acno order by b.trndate), " _
                            & " isnull(m.openingbalance,0))) as openingbalance" _
                            & ",case isnull(l.status,0) when 0 then 'Operative'" _
                            & " when 9 then 'Closed'" _
                            & " end limitStatus " _
                            & " from limitaccount l " _
                            & " LEFT OUTER JOIN users u ON l.operator=u.code " _
                            & " LEFT OUTER JOIN users u1 ON l.supervisor=u1.code " _
                            & " LEFT OUTER JOIN  " & GetSubQueryForLang("SecurityNature", mlngBankNature) & " on L.securitycode = SecurityNature.code  " _
                            & " LEFT OUTER JOIN   " & GetSubQueryForLang("limitnature", mlngBankNature) & " on L.limitnature = limitnature.code  " _
                            & " ,accounts m,accounttype a " _
                            & " Where l.acno = m.acno and m.actype = a.code And m.CurrencyCode = a.CurrencyCode  " _
                            & " and l.authorised =0 " _
                            & " and l.acno between " & mStartAcNo & " and " & mEndAcNo & " " _
                            & strLimitDate & ""
                Select Case limitStatus
                    Case AccountStatusEnum.Operative
                        strQuery = strQuery & "and IsNull(l.status,0) = " & limitStatus
                    Case AccountStatusEnum.AccountClosed
                        strQuery = strQuery & "and IsNull(l.status,0) = " & limitStatus
                End Select
                If mLimitType <> 3 Then strQuery = strQuery & " and l.TodAtInt = " & mLimitType & ""
                strQuery = strQuery & " order by l.acno,l.limitnumber "
            End If

            ' The query text is logged after it runs. With no rows, the method sets blndata False
            ' and returns Nothing, and the insurance query never runs.
            tblLimitDetail = OpenDataTable(strQuery, "", True)
            AddToLog("getLimitRegister", strQuery)
            If tblLimitDetail.Rows.Count > 0 Then
                ' The insurance query repeats the main joins and reuses strLimitDate, so every
                ' alias that filter names (l, m, a) must stay in this FROM clause. It joins
                ' InsuranceDetails by account number and keeps only policies that have both an
                ' insurance date and an amount. DISTINCT keeps one row per policy even when an
                ' account has several limits.
                strRenewLimitStr = "select DISTINCT i.acno, i.InsCompCode,i.PolicyNo,i.AgentCode,i.InsuranceDate,i.RenewalDate as INSRenewalDate,i.InsuranceAmount " _
                              & " from limitaccount l " _
                              & " LEFT OUTER JOIN users u ON l.operator=u.code " _
                              & " LEFT OUTER JOIN users u1 ON l.supervisor=u1.code " _
                              & " LEFT OUTER JOIN " & GetSubQueryForLang("SecurityNature", mlngBankNature) & " on L.securitycode = SecurityNature.code  " _
                              & " LEFT OUTER JOIN  " & GetSubQueryForLang("limitnature", mlngBankNature) & " on L.limitnature = limitnature.code  " _
                              & " ,accounts m,accounttype a ,InsuranceDetails i " _
                              & "  Where ( i.InsuranceDate is not null and InsuranceAmount is not null) " _
                              & " and l.acno = m.acno and m.actype = a.code And m.CurrencyCode = a.CurrencyCode " _
                             & " and i.acno = l.acno and i.acno = m.acno  " _
                              & " and l.authorised =0 " _
                              & " and l.acno between " & mStartAcNo & " and " & mEndAcNo & " " _
                              & strLimitDate & " "
                Select Case limitStatus
                    Case AccountStatusEnum.Operative
                        strRenewLimitStr = strRenewLimitStr & "and " & GetIsNullForSQL() & "(l.status,0) = " & limitStatus
                    Case AccountStatusEnum.AccountClosed
                        strRenewLimitStr = strRenewLimitStr & "and " & GetIsNullForSQL() & "(l.status,0) = " & limitStatus
                End Select
                ' Here TodAtInt is wrapped in the null function, so a null value counts as 0,
                ' whereas the main query compares the column directly. The status rule is the same
                ' as in the main query.
                If mLimitType <> 3 Then strRenewLimitStr = strRenewLimitStr & " and " & GetIsNullForSQL() & "(l.TodAtInt,0) = " & mLimitType & ""
                tblLimitDetail2 = OpenDataTable(strRenewLimitStr, "", True)

                ' A limit type of 2 loads the business guarantor limit layout, and every other
                ' type loads the limit register layout. If loading fails, blndata is set False and
                ' Nothing is returned.
                If ObjReportCall.GetReport(CInt(IIf(mLimitType = 2, EnumClass.ReportId.rptBusinessGuarantorLmtRpt, EnumClass.ReportId.LimitRegister)), EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                    ' Any failure while binding the data tables or setting header text is
                    ' passed on to the outer handler, and no report is returned.
                    With ObjReportCall.m_Report
                        .Database.Tables(0).SetDataSource(tblLimitDetail)
                        ' The layout must contain a subreport named rptSubReport and the named
                        ' text objects set below. A missing name raises inside this block, and
                        ' that exception is passed on.
                        .Subreports("rptSubReport").Database.Tables(0).SetDataSource(tblLimitDetail2)

                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title shows the working date, not any of the filter date ranges.
                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("ReportTtl"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Register As On Date " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).ReportObjects.Item("ReportOption"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strLimitDetails
                        ' The filter line's section is hidden when no filter text was built, so an
                        ' unfiltered report shows no blank header line.
                        If CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).ReportObjects.Item("ReportOption"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "" Then
                            .ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = True
                        Else
                            .ReportDefinition.Areas.Item("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = False
                        End If
                        ' The footer shows the machine's date and time when the report is built,
                        ' which can differ from the working date in the title.
                        CType(.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' The user id and terminal number are joined with a slash, so user X on
                        ' terminal 7 shows as "User ID : X / 7".
                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("UserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid

                    End With
                    blndata = True
                Else
                    blndata = False
                    Return Nothing
                End If
                ' The caller receives the report object held by clsCallReport, with both tables
                ' and all header texts already set.
                Return ObjReportCall.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch exp As Exception
            ' Errors, including those from binding the report, are passed to LANVOVEXError with the method and
            ' module names, and its result is thrown.
            Throw LANVOVEXError(exp, "getLimitRegister", g_modName, True)
        End Try
    End Function

End Class
