' Builds three loan-side registers (inspections, customer securities, customer limits) as Crystal
' Reports documents for the caller to display or export. Each method follows the same order: it
' builds one SQL string from the caller's filters, logs it with AddToLog, fills a DataTable
' through OpenDataTable, loads a numbered report definition through clsCallReport.GetReport, binds
' the table to the report's first table and writes header and footer text objects. An empty result
' returns Nothing with blndata False before any report is loaded. blndata is set True only on the
' paths that return clsReport.m_Report. The two customer registers read the current UI culture
' name and pass it to GetSubQueryForLang to build the description tables they join.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Partial Public Class ClsReport1
    Inherits clsCommon
    ''' <summary>
    ''' Returns the inspection register for a date range. pReportType 1 filters and sorts on
    ''' InspDate and keeps only authorised rows. 2 filters and sorts on InspRenewalDate with no
    ''' authorisation filter. Any other value adds no date filter and no ORDER BY, so every
    ''' inspection in the branch scope is returned unsorted.
    ''' </summary>
    Public Function getInspectionRegister(ByRef blndata As Boolean, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mStartBranchCode As Integer, ByVal mEndBranchCode As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal pReportType As Short) As ReportDocument

        Dim clsReport As New clsCallReport
        Dim lStrPartySecurityWhereCond As String
        Dim clsDbo As New clsSqlServer
        Dim rsLimit As New DataTable
        Dim lngIndex As Integer
        Dim dtrow As DataRow
        Dim lstrsql As String
        Dim lBlnRecFound As Boolean
        Dim rsSecurity As DataTable
        Dim rsPurposeDescription As DataTable
        Dim rsInspection As DataTable
        Dim rsSchemeDescription As DataTable
        Dim rsIndustryDescrition As DataTable
        Dim lstrHeaderText As String
        Try
            ' A branch other than HOBRANCHCODE sees only its own rows and the start/end branch
            ' arguments are ignored. The HOBRANCHCODE branch uses the range, and BETWEEN includes
            ' both ends, so a range of 3 to 5 covers branches 3, 4 and 5.
            If mBranchCode <> HOBRANCHCODE Then
                lStrPartySecurityWhereCond = " and i.branchcode = " & mBranchCode
            Else
                lStrPartySecurityWhereCond = " and i.branchcode between " & mStartBranchCode & " and " & mEndBranchCode
            End If

            If pReportType = 1 Then
                ' Dates pass through GetDateStringForSQL and are quoted inline. BETWEEN includes
                ' both the start and end dates.
                lStrPartySecurityWhereCond = lStrPartySecurityWhereCond & " and l.InspDate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"
            ElseIf pReportType = 2 Then
                lStrPartySecurityWhereCond = lStrPartySecurityWhereCond & " and l.InspRenewalDate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"
            End If

            ' The LEFT OUTER JOINs bind to inspectiontransaction i, the last table in the comma
            ' list, so an inspection with no matching operator, supervisor or status still appears
            ' with null names. The WHERE clause ties each inspection to its limit by account
            ' number plus limit number, and to its account and account type. Those links are
            ' inner, so an inspection with no matching limit is dropped.
            lstrsql = "Select " & dbHelper.GetFieldNames("inspectiontransaction", "i") & " ,a.name as partyname,ast.descr as status,ua.alphacode as opr,ub.alphacode as spr,at.AlphaCode,at.CurrencyCode from accounts a,AccountType at,limitaccount l,inspectiontransaction i " _
                      & " LEFT OUTER JOIN users ua ON i.operator=ua.code " _
                      & " LEFT OUTER JOIN users ub ON i.supervisor=ub.code " _
                      & " LEFT OUTER JOIN accountstatus ast ON i.statusind = ast.code " _
                      & " where at.code =a.Actype and at.currencyCode=a.CurrencyCode " _
                      & " and l.acno=i.acno and l.limitnumber = i.limitno and i.acno = a.acno" & lStrPartySecurityWhereCond

            If pReportType = 1 Then
                lstrsql = lstrsql & " and i.authorised =1 order by at.AlphaCode,l.InspDate"
            ElseIf pReportType = 2 Then
                lstrsql = lstrsql & " order by at.AlphaCode,l.InspRenewalDate"
            End If
            AddToLog("getInspectionRegister", lstrsql)
            rsLimit = OpenDataTable(lstrsql, "", True)
            ' An empty result stops here before a report definition is loaded, so callers must
            ' check blndata or test for Nothing.
            If rsLimit.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' GetReport loads definition 137 into clsReport.m_Report. If loading fails, the method
            ' reports no data rather than raising an error.
            If clsReport.GetReport(137, Enums.EnumClass.RptFileTypeEnum.PDF, True) = True Then
                Dim rptDoc As ReportDocument
                rptDoc = clsReport.m_Report
                ' The report's first table takes the whole DataTable, so the column aliases in the
                ' SELECT (partyname, status, opr, spr) are the names the report sees.
                rptDoc.Database.Tables(0).SetDataSource(rsLimit)
                ' The text-object writes sit in their own Try with an empty Catch. If a named
                ' object is absent, the writes after it are skipped, but the report is still
                ' returned with its data.
                Try
                    CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), TextObject).Text = gStrRepHeader
                    CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "INSPECTION REGISTER (Full Details), Inspection Date Between " & mStartDate.ToString("dd/MM/yyyy") & " and " & mEndDate.ToString("dd/MM/yyyy") & " , As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The footer stamps the machine clock at generation time, not mWorkingDate.
                    CType(rptDoc.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try
                ' Only the local reference is cleared. The loaded report lives on in
                ' clsReport.m_Report, which is what the method returns.
                rptDoc = Nothing
                blndata = True
            Else
                blndata = False
                Return Nothing
            End If
            Return clsReport.m_Report

        Catch ex As Exception
            ' Every failure, including database errors, reaches the caller wrapped by
            ' LANVOVEXError with g_modName.
            Throw LANVOVEXError(ex, "", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the customer security register for an inclusive customer-number range.
    ''' mblnCustomerWise picks the sort order, the report definition (139 or 141), the title wording
    ''' and the label in text17. Both choices run the same query apart from ORDER BY.
    ''' </summary>
    Public Function GetCustSecurityRegister(ByRef blndata As Boolean, ByVal mblnCustomerWise As Boolean, ByVal mlngStartCustomerNo As Double, ByVal mlngEndCustomerNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument

        Dim clsReport As New clsCallReport
        Dim rsPartySecurity As New DataTable
        Dim lstrHeaderText As String
        Dim lstrsql As String
        Dim Index As Long
        Dim dtrow As DataRow
        Dim lStrPartySecurityWhereCond As String
        Dim lngXslApp As Object
        Dim lstrDbsql As String
        Dim lstrHeaderTextMain As String
        Dim lstrMainHeaderText As String
        Dim lStrLangCode As String
        Dim objCurrCulture As System.Globalization.CultureInfo

        Try

            ' CultureName gives the full culture name of the UI thread, such as "en-US". It is
            ' handed to GetSubQueryForLang to build the source aliased as securitynature.
            lStrLangCode = ""
            objCurrCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            lStrLangCode = objCurrCulture.TextInfo.CultureName
            objCurrCulture = Nothing


            ' GetIsNullForSQL supplies the function name that the following "(column, 0)"
            ' completes. As a result, a null security value or margin reads as 0, and a null
            ' status counts as 0, so it passes the "<> 9" tests. A limit matches a security when
            ' the limit's CustCrLineNo equals the security's SecurityCrLineNo in the same branch.
            ' Rows with status 9 on either the limit or the security master are left out. The
            ' security nature join is outer, so an unknown security code still lists with a null
            ' description. No branch filter is applied.
            lstrsql = "select b.securitycode as code,securitynature.descr," _
                & "c.customernumber as custno, d.name as custname,b.SecurityCrLineNo as custseclineno, c.acno,c.name, " & GetIsNullForSQL() _
                & "(b.SecurityValue, 0)  as secvalue,a.StockEffectiveDate as secdate,a.stockrenewaldate as secdue, " & GetIsNullForSQL() _
                & "(a.margin, 0) as marginpercentage,a.amount,a.drawingpower,a.sanctiondate, " & " a.renewaldate,at.AlphaCode,at.CurrencyCode " _
                & " from limitaccount a, customersecuritymaster b Left Outer Join " & GetSubQueryForLang("securitynature", lStrLangCode) & "  on b.securitycode = securitynature.code , accounts c, customer d, AccountType at " _
                & " Where at.Code =c.actype and at.CurrencyCode =c.CurrencyCode and a.CustCrLineNo=b.securitycrlineno " _
                & " And a.BranchCode = b.BranchCode And a.acno = c.acno and b.custno=c.customernumber and c.customernumber = d.code and " & GetIsNullForSQL() & "(a.status,0) <>9 and " & GetIsNullForSQL() & "(b.status,0) <>9 " _
                & " and c.customernumber between " & mlngStartCustomerNo & " and " & mlngEndCustomerNo

            ' The report groups by the leading sort keys. Customer-wise runs customer, account
            ' type, account; security-wise runs security code first.
            If mblnCustomerWise = True Then
                lstrsql = lstrsql & " order by c.customernumber,at.AlphaCode,c.acno"
            Else
                lstrsql = lstrsql & " order by b.securitycode,at.AlphaCode,c.customernumber,c.acno"
            End If


            AddToLog("GetCustSecurityRegister", lstrsql)
            rsPartySecurity = OpenDataTable(lstrsql, "", True)
            If rsPartySecurity.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Both branches bind the same table. They differ only in report number, title text and
            ' the "Customer No" or "Security Type" column label.
            If mblnCustomerWise = True Then
                If clsReport.GetReport(139, Enums.EnumClass.RptFileTypeEnum.PDF, True) = True Then
                    Dim rptDoc As ReportDocument
                    rptDoc = clsReport.m_Report
                    rptDoc.Database.Tables(0).SetDataSource(rsPartySecurity)
                    Try
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), TextObject).Text = gStrRepHeader
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "CUSTOMER SECURITY REGISTER (Customer Wise) for Customer " & mlngStartCustomerNo & " To " & mlngEndCustomerNo & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text17"), TextObject).Text = "Customer No"
                        CType(rptDoc.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try
                    rptDoc = Nothing
                Else
                    ' A failed load clears blndata and returns Nothing without raising.
                    blndata = False
                    Return Nothing
                End If
            Else
                If clsReport.GetReport(141, Enums.EnumClass.RptFileTypeEnum.PDF, True) = True Then
                    Dim rptDoc As ReportDocument
                    rptDoc = clsReport.m_Report
                    rptDoc.Database.Tables(0).SetDataSource(rsPartySecurity)
                    Try
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), TextObject).Text = gStrRepHeader
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "CUSTOMER SECURITY REGISTER (Security Wise) for Customer " & mlngStartCustomerNo & " To " & mlngEndCustomerNo & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text17"), TextObject).Text = "Security Type"
                        CType(rptDoc.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try
                    rptDoc = Nothing
                Else
                    blndata = False
                    Return Nothing
                End If
            End If

            ' Reached only after one of the two definitions loaded and was bound.
            blndata = True
            Return clsReport.m_Report
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError, tagged with this method's name and
            ' g_modName.
            Throw LANVOVEXError(ex, "GetCustSecurityRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the customer limit register for an inclusive customer-number range. mCustomerWise
    ''' picks the title and the definition (138 or 142). The query and its sort order by bank credit
    ''' line are the same either way.
    ''' </summary>
    Public Function GetCustLimitRegister(ByRef blndata As Boolean, ByVal mFromCustomerNo As Double, ByVal mToCustomerNo As Double, ByVal mCustomerWise As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument

        Dim lStrCustCondition As String = ""
        Dim clsReport As New clsCallReport
        Dim clsDbo As New clsSqlServer
        Dim rsLimitPartyWise As New DataTable
        Dim lngIndex As Integer

        Dim dtrow As DataRow
        Dim lstrsql As String
        Dim lngXslApp As Object
        Dim lblnRecFound As Boolean
        Dim lngRowCount As Integer
        Dim lstrHeaderText As String
        Dim lngRowIndex As Integer
        Dim rsAccountName As DataTable
        Dim lstrHeaderTextMain As String
        Dim lngCustomerNumber As Double
        Dim lstrCustCrLine As String
        Dim rsCustCrLineName As DataTable
        Dim lstrMainHeaderText As String
        Dim lngTotalPartyWiseBalance As Double
        Dim lngTotalAgainstSeclineNo As Double
        Dim lngTotalSeclineNo As Double
        Dim lStrLangCode As String
        Dim objCurrCulture As System.Globalization.CultureInfo

        Dim lstrHeader As String
        Dim lstrUserId As String

        Try

            lStrLangCode = ""
            objCurrCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' Get the specific language (like DE, en, etc...)
            lStrLangCode = objCurrCulture.TextInfo.CultureName
            objCurrCulture = Nothing

            '*************** For All Customers ****************************** 
            If mCustomerWise = True Then
                lstrMainHeaderText = "CUSTOMER LIMIT REGISTER (Customer Wise)"
            Else
                lstrMainHeaderText = "CUSTOMER LIMIT REGISTER (Bank Cr Line Wise)"
            End If

            ' Unlike the inspection register, the HOBRANCHCODE branch gets no branch filter at
            ' all, so it sees every branch. Any other branch sees only its own limits.
            If mBranchCode <> HOBRANCHCODE Then
                lStrCustCondition = " and L.branchcode = " & mBranchCode
            End If

            ' The customer range is always appended. For example, 1001 and 1050 give "between 1001
            ' and 1050", both ends included.
            lStrCustCondition = lStrCustCondition & " and A.CustomerNumber between " & mFromCustomerNo & " and " & mToCustomerNo

            ' Only limits with authorised = 0 are kept, and those with status 9 or 2 are excluded
            ' (a null status counts as 0 and stays in). Each limit must match a customer credit
            ' line on customer number, line number and branch, and that line must match a bank
            ' credit line through its Auto column. A limit with no such pair is dropped. The
            ' purpose, scheme, industry and limit-nature joins are outer and attach to L, so
            ' missing codes give null descriptions rather than lost rows. againstsecurityline is a
            ' constant 0 column supplied to the report.
            lstrsql = " SELECT L.BranchCode,L.AcNo as acno,L.LimitNumber,L.limitNature AS Limit_Nature, limitnature.descr as limitnatureDescr, " _
                    & " L.SecurityCode,L.Amount,L.SanctionDate,L.StockValue,L.DrawingPower,L.DPEffectiveDate, " _
                    & " L.StockEffectiveDate AS Stock_Date,L.EffectiveDate AS Limit_Date, " _
                    & " L.RenewalDate AS Due_Date, L.DocumentType,L.DocumentDate,L.InspDate," _
                    & "L.custcrlineno as CustCreditLineNo, " _
                    & " L.PurposeId,purpose.descr as purposeDesc, " _
                    & " L.SchemeId, scheme.descr as SchemeDesc, L.IndustryId, " _
                    & " industry.descr as IndustryDescr,A.Name AS Party_Name,A.CustomerNumber," _
                    & "CstCrLine.BankCrLineNo,  BnkCrLine.Title , 0 as againstsecurityline,at.AlphaCode,at.CurrencyCode " _
                     & " FROM limitaccount L " _
                    & " LEFT OUTER JOIN " & GetSubQueryForLang("purpose", lStrLangCode) & " ON l.purposeid = purpose.code " _
                     & " LEFT OUTER JOIN " & GetSubQueryForLang("scheme", lStrLangCode) & "  ON l.schemeid = scheme.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("industry", lStrLangCode) & "  ON l.industryid = industry.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("limitnature", lStrLangCode) & "  ON l.limitnature = limitnature.code " _
                      & " ,Accounts A,CustomerCreditLine CstCrLine,BankCreditLine BnkCrLine,AccountType at" _
                      & " Where at.Code = a.Actype and at.CurrencyCOde = a.CurrencyCode and l.acno = a.acno" _
                    & " And a.CustomerNumber = CstCrLine.CustNo  AND L.CustCrLineNo = CstCrLine.CrLineNo AND L.BranchCode = CstCrLine.BranchCode " _
                     & " AND CstCrLine.BankCrLineNo = BnkCrLine.Auto  and " & GetIsNullForSQL() & "(l.status,0) <>9 and " & GetIsNullForSQL() & "(l.status,0) <>2 and l.authorised =0 " & lStrCustCondition _
                     & " ORDER BY CstCrLine.BankCrLineNo,at.AlphaCode,acno,CustCreditLineNo "
            ' The bank header and user line are built once and shared by both report branches.
            lstrHeader = gStrRepHeader
            lstrUserId = "User Id : " & UserID & " / " & TerminalId


            AddToLog("GetCustLimitRegister", lstrsql)
            rsLimitPartyWise = OpenDataTable(lstrsql, "", True)
            If rsLimitPartyWise.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Field25 carries the title chosen earlier from mCustomerWise. The remaining text
            ' objects are the same in both branches.
            If mCustomerWise = True Then
                If clsReport.GetReport(138, Enums.EnumClass.RptFileTypeEnum.PDF, True) = True Then
                    Dim rptDoc As ReportDocument
                    rptDoc = clsReport.m_Report
                    lstrCustCrLine = "Cust No."
                    rptDoc.Database.Tables(0).SetDataSource(rsLimitPartyWise)
                    Try
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Field25"), TextObject).Text = lstrMainHeaderText
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), TextObject).Text = lstrHeader
                        CType(rptDoc.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = lstrUserId
                    Catch ex As Exception

                    End Try
                    rptDoc = Nothing
                Else
                    ' On this path blndata is not assigned, so the caller sees the value it passed
                    ' in along with Nothing.
                    Return Nothing
                End If
            Else
                ' Bank-credit-line-wise output uses definition 142 with the same bound table.
                If clsReport.GetReport(142, Enums.EnumClass.RptFileTypeEnum.PDF, True) = True Then
                    Dim rptDoc As ReportDocument
                    rptDoc = clsReport.m_Report
                    lstrCustCrLine = "Bank Cr. Line No."
                    rptDoc.Database.Tables(0).SetDataSource(rsLimitPartyWise)
                    Try
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Field25"), TextObject).Text = lstrMainHeaderText
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), TextObject).Text = lstrHeader
                        CType(rptDoc.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptDoc.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = lstrUserId
                    Catch ex As Exception

                    End Try
                    rptDoc = Nothing
                Else
                    Return Nothing
                End If
            End If

            ' Set only after a definition loaded and the data was bound.
            blndata = True
            Return clsReport.m_Report
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetCustLimitRegister", g_modName, True)
        End Try
    End Function

End Class
