' Builds Crystal Reports registers for currency rates, CPCS bill payments and receipts, and
' capital note issues and bids, as part of clsReport4. Each function follows the same path. It
' loads a report template through clsCallReport.GetReport, composes a SQL string from the caller's
' filters and date range, and logs it with AddToLog. It then fills a DataTable with OpenDataTable,
' binds it to the first table of m_Report, and writes a title, the shared gStrRepHeader and a
' "user / terminal" line into three page-header text objects. The ByRef blnData flag tells the
' caller whether a document came back: False with Nothing when no rows match, True with the
' populated ReportDocument otherwise.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Globalization
Imports System.Threading

Partial Public Class clsReport4
    Inherits clsCommon

    '1. Currency Rate
    Public Function GetCurrencyRate(ByRef blnData As Boolean, ByVal Selection As Integer, ByVal Currencycode As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' strQueryAll holds the query on the live Currency table and strQuery the query actually
        ' run; keeping them apart lets the live query become the second half of a UNION ALL after
        ' the history query.
        Dim strQuery As New System.Text.StringBuilder
        Dim strQueryAll As New System.Text.StringBuilder
        Dim dtTemp As New DataTable
        Dim dtTempHis As New DataTable
        Dim objReport As New clsCallReport
        Dim strHeader As String
        Try
            ' The query and header are only composed when GetReport returns True for the currency
            ' rate template; m_Report is then bound and labelled below.
            If objReport.GetReport(SBRegister.CurrencyRate, RptFileTypeEnum.CrystalReport, True) Then
                strHeader = "Currency Rate Report "
                ' The column list is the same one used for CurrencyHistory further down, so both
                ' halves of the UNION ALL line up column for column.
                strQueryAll.Append("SELECT Code, NumCode, Name, ShortName, NotRate, FracName, CableRate, BuyingRate, SellingRate, InterestDays, Operator, Supervisor, EntryDate, ")
                strQueryAll.Append(" AuthoDate, Status, NostroGLAcno, IsBaseCurrency, ROUNDOFF, IndexKey, GovtTrnGlAcno, IncomeGLAcno, IsLive, CommissionPCT, ")
                strQueryAll.Append(" ApplCableRateDate, ExchangeAcno, TransferBuyingRate, TransferSellingRate ")
                strQueryAll.Append(" FROM Currency ")
                ' Selection = 1 narrows the report to one currency, compared case-insensitively by
                ' upper-casing both sides, with single quotes doubled so they stay inside the SQL
                ' literal; any other Selection lists every currency.
                If Selection = 1 Then
                    strQueryAll.Append(" Where UPPER(Code)='" & Currencycode.ToUpper.Replace("'", "''") & "'")
                    strHeader = strHeader & " For CurrencyCode " & Currencycode
                End If

                ' The start of the range picks the source: starting on the working date reads only
                ' live rates, starting earlier reads the history table, and starting later returns
                ' no report.
                If FromDate = mworkingdate Then
                    ' This shares the same StringBuilder instead of copying it, so strQuery and
                    ' strQueryAll are one object from here on; nothing more is appended on this
                    ' path, and ToDate plays no part in the query.
                    strQuery = strQueryAll
                ElseIf FromDate < mworkingdate Then
                    strQuery.Append(" SELECT Code, NumCode, Name, ShortName, NotRate, FracName, CableRate, BuyingRate, SellingRate, InterestDays, Operator, Supervisor, EntryDate, ")
                    strQuery.Append(" AuthoDate, Status, NostroGLAcno, IsBaseCurrency, ROUNDOFF, IndexKey, GovtTrnGlAcno, IncomeGLAcno, IsLive, CommissionPCT, ")
                    strQuery.Append(" ApplCableRateDate, ExchangeAcno, TransferBuyingRate, TransferSellingRate ")
                    ' History rows are chosen by ApplCableRateDate within FromDate and ToDate,
                    ' both ends inclusive as BETWEEN is.
                    strQuery.Append(" FROM CurrencyHistory where ApplCableRateDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' ")
                    If Selection = 1 Then
                        strQuery.Append(" and UPPER(Code)='" & Currencycode.ToUpper.Replace("'", "''") & "'")
                    End If
                    ' Live rates are added only when the range ends on the working date. For
                    ' example, with working date 10/03, a range 01/03 to 10/03 gives history rows
                    ' for those days plus the live rows, while 01/03 to 09/03 gives history only.
                    ' Any currency filter is already inside strQueryAll, so both halves are
                    ' filtered alike.
                    If ToDate = mworkingdate Then
                        strQuery.Append(" Union All " & strQueryAll.ToString)
                    End If

                Else
                    ' A FromDate after the working date clears blnData and returns no document
                    ' before any query is built or run.
                    blnData = False
                    Return Nothing
                End If
                strHeader = strHeader & " From Date " & FromDate.ToString("dd/MM/yyyy") & "  To " & ToDate.ToString("dd/MM/yyyy")
            End If
            ' The exact SQL is logged under the function name before it runs.
            AddToLog("GetCurrencyRate", strQuery.ToString)
            dtTemp = OpenDataTable(strQuery.ToString, "", True)

            ' An empty result is signalled by blnData = False and a Nothing return rather than an
            ' exception, so callers must check the flag before using the document.
            If dtTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The DataTable is bound to the report's first table, so the query's column names are
            ' what the template's fields are matched against.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            ' Text14 takes the title with the working date appended, text13 the shared
            ' gStrRepHeader and text16 the user and terminal; each name is looked up in the first
            ' section of PageHeaderArea1, and a failed lookup is rethrown through the Catch below.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeader & " As On Date " & mworkingdate
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            ' LANVOVEXError receives the exception, function name and g_modName, and whatever it
            ' returns is thrown, so failures reach the caller as exceptions rather than as blnData
            ' = False.
            Throw LANVOVEXError(ex, "GetCurrencyRate", g_modName, True)
        Finally
            ' Both builder references are cleared whether the function returned a report, returned
            ' Nothing or threw.
            strQuery = Nothing
            strQueryAll = Nothing
        End Try

    End Function
    
    ''' <summary>
    ''' Lists CPCS bills paid between FromDate and ToDate together with the owning customer's
    ''' contact details and the supplier description, using the same load, query, bind and label
    ''' sequence as GetCurrencyRate.
    ''' </summary>
    Public Function GetCPCSReg(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String
        Dim dtTemp As New DataTable
        Dim objReport As New clsCallReport
        Try
            If objReport.GetReport(SBRegister.CPCSRReg, RptFileTypeEnum.CrystalReport, True) Then
                ' The current thread's UI culture name is handed to GetSubQueryForLang, so the
                ' supplier table joined below depends on the user's culture.
                Dim strLang As String = ""
                Dim inf As CultureInfo = Thread.CurrentThread.CurrentUICulture
                strLang = inf.TextInfo.CultureName
                ' Inner joins tie each bill's CPCSAcNo to an account and that account to a
                ' customer, so bills lacking either drop out; the supplier join is outer, leaving
                ' Supplier null when no code matches. GetIsNullForSQL maps a null Status to 0, so
                ' only authorised bills with status 1 and a PaymentDate in range are kept.
                strQuery = " SELECT CPCSB.AutoNo, CPCSB.BranchCode, CPCSB.CPCSAcNo, CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, " & _
                            " CPCSB.NoOfDays, CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, " & _
                            " CPCSB.PaymentScrollID, AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
                            " Cust.ResPhone1, Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3," & _
                            " Cust.OffCity, Cust.OffPin, Cust.OffPhone1, CPCSB.IntDays, " & _
                            " CPCSB.IntRate, CPCSB.IntAmount, CPCSB.PurchaseAmount AS PA, CPCSB.ReceiveDate, CPCSB.ReceiveDailyAuto, CPCSB.ReceiveScrollID, " & _
                            " CPCSB.ReceiveScrollID AS Expr1, CPCSB.SupplierCode, Supplier.Descr as Supplier " & _
                            " FROM         Accounts AC INNER JOIN " & _
                            " Customer  Cust ON AC.CustomerNumber = Cust.Code INNER JOIN " & _
                            " CPCSBills CPCSB ON AC.Acno = CPCSB.CPCSAcNo LEFT OUTER  " & _
                            " JOIN " & GetSubQueryForLang("Supplier", strLang) & " on CPCSB.SupplierCode = Supplier.Code " & _
                            " WHERE " & GetIsNullForSQL() & "(CPCSB.Status,0) = 1 AND CPCSB.Authorised = 1 and CPCSB.PaymentDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

            End If
            AddToLog("GetCPCSReg", strQuery)
            dtTemp = OpenDataTable(strQuery, "", True)

            If dtTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Purchase Cum Credit Sale Register" & _
                                " From date " & FromDate.ToString("dd/MM/yyyy") & "  To " & ToDate.ToString("dd/MM/yyyy", usCulture) & " As on " & mworkingdate
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSReg", g_modName, True)

        End Try

    End Function
    ''' <summary>
    ''' Lists CPCS bills by ReceiveDate instead of PaymentDate, otherwise building and returning the
    ''' report in the same way as GetCPCSReg.
    ''' </summary>
    Public Function GetCPCSDtwiseRecpt(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String
        Dim dtTemp As New DataTable
        Dim objReport As New clsCallReport
        Try
            If objReport.GetReport(SBRegister.CPCSRegDateWise, RptFileTypeEnum.CrystalReport, True) Then

                ' Only authorised bills with Status = 2 and a ReceiveDate in range are kept. The
                ' outer join to CPCSAccountsMapping adds CurrentAcNo, which is null where a bill's
                ' account has no mapping, and SupplierCode is returned under the name Supplier
                ' without a description lookup.
                strQuery = " SELECT CPCSB.AutoNo, CPCSB.BranchCode, CPCSB.CPCSAcNo, CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, " & _
                                " CPCSB.NoOfDays, CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, " & _
                                " CPCSB.PaymentScrollID, AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
                                " Cust.ResPhone1, Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3," & _
                                " Cust.OffCity, Cust.OffPin, Cust.OffPhone1, CPCSB.IntDays, " & _
                                " CPCSB.IntRate, CPCSB.IntAmount, CPCSB.PurchaseAmount AS PA, CPCSB.ReceiveDate, CPCSB.ReceiveDailyAuto, CPCSB.ReceiveScrollID, " & _
                                " CPCSB.ReceiveScrollID AS Expr1, CPCSB.SupplierCode as Supplier, CPCSAM.CurrentAcNo " & _
                                " FROM         Accounts AC INNER JOIN " & _
                                " Customer Cust ON AC.CustomerNumber = Cust.Code INNER JOIN " & _
                                " CPCSBills CPCSB ON AC.Acno = CPCSB.CPCSAcNo LEFT OUTER JOIN " & _
                                " CPCSAccountsMapping CPCSAM ON CPCSB.CPCSAcNo = CPCSAM.CPCSAcNo " & _
                                " WHERE CPCSB.Status = 2 AND CPCSB.Authorised = 1 and CPCSB.ReceiveDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "

            End If
            AddToLog("GetCPCSDtwiseRecpt", strQuery)
            dtTemp = OpenDataTable(strQuery, "", True)

            If dtTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            ' All three dates in this title are formatted as dd/MM/yyyy with usCulture.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date wise Receipt Report" & _
                                " From Date " & FromDate.ToString("dd/MM/yyyy", usCulture) & "  To " & ToDate.ToString("dd/MM/yyyy", usCulture) & " As on " & mworkingdate.ToString("dd/MM/yyyy", usCulture)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSDtwiseRecpt", g_modName, True)

        End Try

    End Function
    ''' <summary>
    ''' Lists capital note issues for one currency within a date range, optionally narrowed by issue
    ''' status, and labels the title with the chosen status.
    ''' </summary>
    Public Function GetCapitalIssue(ByRef blnData As Boolean, ByVal ChkDate As Short, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Currencycode As String, ByVal status As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strHead As String
        Dim strTempquery As String
        Dim dtTemp As New DataTable
        Dim objReport As New clsCallReport
        Try
            If objReport.GetReport(SBRegister.CapitalIssue, RptFileTypeEnum.CrystalReport, True) Then
                ' Issues are always limited to one currency code, matched case-insensitively with
                ' single quotes doubled.
                strTempquery = " SELECT Auto, CurrencyCode, AcType, IssueDate, EndDate, IssueAmount, Remarks, Status, EntryDate, Opr, Spr, IsExpired " & _
                        " FROM CapitalNoteIssue where  " & _
                        " UPPER(CurrencyCode)='" & Currencycode.ToUpper.Replace("'", "''") & "'"
                ' ChkDate 0 filters by IssueDate and any other value by EntryDate, both inclusive
                ' of FromDate and ToDate.
                If ChkDate = 0 Then
                    strTempquery = strTempquery & " and Issuedate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                Else
                    strTempquery = strTempquery & " and EntryDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                End If


                ' The status option maps to stored values: 0 keeps status 1, 1 keeps status 2, and
                ' 2 keeps status 2 with IsExpired = 1. Any other value adds no status filter, so
                ' every issue in range is listed. strHead carries the matching phrase into the
                ' title.
                If status = 0 Then
                    strTempquery = strTempquery & " and status=1"
                    strHead = strHead & " For Issued But Not Bidded Currency Notes"
                ElseIf status = 1 Then
                    strTempquery = strTempquery & " and status=2"
                    strHead = strHead & " For Issued And Bidded Currency Notes"
                ElseIf status = 2 Then
                    strTempquery = strTempquery & " and status=2 and Isexpired=1 "
                    strHead = strHead & " For Issued , Bidded And Expired Currency Notes"
                Else
                    strHead = strHead & " For Issued And Not Bidded and Bidded And Also Expired Currency Notes"
                End If
            End If
            AddToLog("GetCapitalIssue", strTempquery)
            dtTemp = OpenDataTable(strTempquery, "", True)

            If dtTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            ' The title joins the date range, the currency code and the strHead phrase; for
            ' example, option 1 appends " For Issued And Bidded Currency Notes" after the code.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Capital Issue Report" & _
                                " From Date " & FromDate.ToString("dd/MM/yyyy", usCulture) & "  To " & ToDate.ToString("dd/MM/yyyy", usCulture) & " For Currency Code " & Currencycode & strHead & " As on " & mworkingdate.ToString("dd/MM/yyyy", usCulture)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalIssue", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists bids on capital note issues whose issue EntryDate falls in range, split by whether the
    ''' issue has expired and, for expired issues, by whether each bid has a RecDate.
    ''' </summary>
    Public Function GetCapitalBidder(ByRef blnData As Boolean, ByVal Declared As Short, ByVal Status As Short, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strQuery As String
        Dim strType As String = String.Empty
        Dim dtTemp As New DataTable
        Dim objReport As New clsCallReport

        Try
            If objReport.GetReport(SBRegister.CalpitalBidderReport, RptFileTypeEnum.CrystalReport, True) Then
                ' Declared is written into the SELECT as a literal column, so every row carries
                ' the caller's choice. Bid records drive the query, with outer joins to the
                ' bidder's account name and to the note issue, and the issue's EntryDate sets the
                ' date range.
                strQuery = " SELECT " & Declared & " as Declared, CAPREC.Auto, CAPREC.CapNoteAuto, CAPREC.BidderAcno, CAPREC.Amount1, CAPREC.Rate1, CAPREC.Amount2, CAPREC.Rate2, CAPREC.RecDate, " & _
                " CAPREC.FinalAmount1, CAPREC.FinalRate1, CAPREC.FinalAmount2, CAPREC.FinalRate2, CAPREC.FormNo, CAPREC.Remarks, CAPREC.Status, " & _
                " CAPREC.Operator, CAPREC.Supervisor, CAPREC.DepositAcno1, CAPREC.DepositNo1, CAPREC.DepositAcno2, CAPREC.DepositNo2, AC.Name,CAPREC.BidEntryDate, " & _
                " CNI.IssueAmount,CNI.Currencycode,cni.issuedate,cni.enddate,cni.Entrydate,cni.status,cni.isexpired " & _
                " FROM         CapitalNoteBidRec CAPREC LEFT OUTER JOIN " & _
                " Accounts AC ON CAPREC.BidderAcno = AC.Acno " & _
                " left outer join CapitalNoteIssue CNI on cni.Auto=CAPREC.CapNoteAuto " & _
                " where cni.Entrydate between  '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                ' Declared = 1 keeps only issues with status 2 that have expired. Status then
                ' splits bidders by RecDate: 1 keeps rows with a RecDate, labelled won, and 2
                ' keeps rows without one, labelled lost.
                If Declared = 1 Then
                    strQuery = strQuery & " and CNI.Isexpired=1 and cni.status=2  "
                    If Status = 1 Then
                        strQuery = strQuery & " and CAPREC.RecDate is not null "
                        strType = strType & " (Bidders Won) "
                    End If

                    If Status = 2 Then
                        strQuery = strQuery & " and CAPREC.RecDate is  null "
                        strType = strType & " (Bidders Lost) "
                    End If

                    ' Only the label is set here; no filter is added, so won and lost rows both
                    ' remain.
                    If Status <> 1 And Status <> 2 Then
                        strType = strType & " (Bidders Won And Lost) "
                    End If
                Else
                    ' Any other Declared value keeps status 2 issues whose IsExpired is 0 or null;
                    ' Status is not consulted and strType stays empty, so the title carries no
                    ' bidder qualifier.
                    strQuery = strQuery & " and " & GetIsNullForSQL() & "(CNI.Isexpired,0)=0 and cni.status=2 "
                End If
            End If
            AddToLog("GetCapitalBidder", strQuery)
            dtTemp = OpenDataTable(strQuery, "", True)

            If dtTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If


            objReport.m_Report.Database.Tables(0).SetDataSource(dtTemp)
            ' The strType qualifier follows "Capital Bidder Report", and the dates are formatted
            ' as dd/MM/yyyy with usCulture.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Capital Bidder Report " & strType & _
                                " From Date " & FromDate.ToString("dd/MM/yyyy", usCulture) & "  To " & ToDate.ToString("dd/MM/yyyy", usCulture) & " As on " & mworkingdate.ToString("dd/MM/yyyy", usCulture)
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalBidder", g_modName, True)
        End Try

    End Function

End Class
