' Builds Crystal Reports documents and plain DataTables for branch registers and inter-branch
' balances. Each report method follows the same path: a new clsCallReport loads a template by
' numeric id, a SQL string is built from the caller's filters, AddToLog may record it,
' OpenDataTable runs it, and the table is bound to the template's first database table before
' named header and footer text objects are filled. The ByRef Boolean flag and a Nothing return
' tell the caller whether rows were found. The inter-branch functions skip the template step and
' return the query result as a DataTable. The g-prefixed properties pass straight through to
' gbl-prefixed fields, and each Get function rethrows failures through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.IO
Imports System.Configuration
Imports System.Web
Imports System.Web.UI

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' PSumIn chooses between two templates and two queries with different column sets, while both
    ''' share the same inclusive transaction-date range.
    ''' </summary>
    Public Function GetStatmentTaxSumm(ByRef blnDataChk As Boolean, ByVal PSumIn As Integer, ByVal mFDate As Object, ByVal mTDate As Object, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Dim gclsReport As New clsCallReport
        Dim sSql As String = ""
        Dim mwhere As String = ""
        Try
            ' PSumIn 0 picks the branch-level layout, with one row per distinct transaction auto
            ' value and its tax amount. Any other value, such as 1, picks the account-level layout
            ' with customer details.
            If PSumIn = 0 Then
                ' When GetReport returns False the method returns Nothing and leaves blnDataChk as
                ' the caller passed it, so callers must test for Nothing as well as the flag.
                If Not gclsReport.GetReport(9074, RptFileTypeEnum.Rpt, True) Then
                    Return Nothing
                End If

                ' DISTINCT keeps one row per transaction auto value even though the joined
                ' BranchMaster columns repeat. BETWEEN makes both date bounds inclusive.
                sSql = " select distinct  bc.auto ,b.Code,b.Address1,b.Address2,b.Address3,b.Pin,b.phone1, bc.taxAmount as  Amount " _
                    & " from BcttTransactions BC,BranchMaster b" _
                    & " where bc.branchcode = b.code  " _
                    & " and bc.trndate between '" & GetDateStringForSQL(CDate(mFDate), False) & "' and '" & GetDateStringForSQL(CDate(mTDate), False) & "'  "
            Else
                If Not gclsReport.GetReport(9075, RptFileTypeEnum.Rpt, True) Then
                    Return Nothing
                End If
                ' Inner joins to Accounts and Customer mean a transaction whose account or
                ' customer row is missing drops out of this layout.
                sSql = " select Bc.trndate,bc.Acno,c.Name,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResPin, bc.Amount,bc.TaxAmount,bc.TaxPercent " _
                    & " from BcttTransactions BC,BranchMaster b ,Accounts a,Customer c " _
                    & " where bc.branchcode = b.code  and a.acno = bc.acno and a.customerNumber = c.code " _
                    & " and bc.trndate between '" & GetDateStringForSQL(CDate(mFDate), False) & "' and '" & GetDateStringForSQL(CDate(mTDate), False) & "'  "
            End If


            ' The query is written only when MQuery equals "Query"; otherwise the call does
            ' nothing.
            AddToLog("GetStatmentTaxSumm", sSql)
            dt = OpenDataTable(sSql, "", True)
            ' An empty result sets blnDataChk False and returns Nothing, so no unbound report
            ' reaches the caller.
            If dt.Rows.Count <= 0 Then
                blnDataChk = False
                Return Nothing
            End If
            ' The DataTable's column names must match the fields of the template's first table,
            ' which is why each template id is paired with its own SELECT list.
            gclsReport.m_Report.Database.Tables(0).SetDataSource(dt)
            ' Each text object is looked up by name in the first section of a page header or
            ' footer area. A name missing from the template makes the lookup throw, and the Catch
            ' below rethrows it.
            DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement Of Number Of Taxable, As On " & mWorkingDate.ToString("dd/MM/yyyy")
            ' Stamps the server's current date (dd/MM/yyyy) and time (HH:mm), not the working date
            ' passed in.
            DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            ' User and terminal are joined with " / "; for example, user ABC on terminal 3 gives
            ' "UserID : ABC / 3".
            DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            blnDataChk = True
            Return gclsReport.m_Report

        Catch ex As Exception
            ' LANVOVEXError builds the exception that is thrown, tagged with the function and module
            ' name.
            Throw LANVOVEXError(ex, "GetStatmentTaxSumm", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs no query. It binds the caller-supplied DataTable to template 9077 and sets blnDataChk
    ''' True only after all four header texts are written.
    ''' </summary>
    Public Function GetPassingSumaryNet(ByRef blnDataChk As Boolean, ByVal dt As DataTable, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim gclsReport As New clsCallReport
        Try
            If gclsReport.GetReport(9077, RptFileTypeEnum.Rpt, True) Then
                gclsReport.m_Report.Database.Tables(0).SetDataSource(dt)
                ' The inner Try discards any failure while the texts are set, so a missing text
                ' object leaves blnDataChk unchanged and the report is still returned.
                Try
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Passing Summary, As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                    blnDataChk = True
                Catch ex As Exception
                End Try
            End If
            ' Returns m_Report whatever GetReport reported.
            Return gclsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHONPAAlert", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each of these properties reads and writes its gbl-prefixed field directly, with no
    ''' validation or conversion.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            Return gblBranchName
        End Get
        Set(ByVal sRName As String)
            gblBranchName = sRName
        End Set
    End Property
    Public Property gBranchCity() As String
        Get
            Return gblBranchCity
        End Get
        Set(ByVal sRName As String)
            gblBranchCity = sRName
        End Set
    End Property
    Public Property gBankName() As String
        Get
            Return gblBankName
        End Get
        Set(ByVal sRName As String)
            gblBankName = sRName
        End Set
    End Property
    Public Property gBranchState() As String
        Get
            Return gblBranchState
        End Get
        Set(ByVal sRName As String)
            gblBranchState = sRName
        End Set
    End Property

    ''' <summary>
    ''' The terminal id is held as a String here, while the report functions take it as an Integer
    ''' parameter.
    ''' </summary>
    Public Property gTerminalID() As String
        Get
            Return gblTerminalID
        End Get
        Set(ByVal sRName As String)
            gblTerminalID = sRName
        End Set
    End Property
    Public Property gUserID() As String
        Get
            Return gblUserId
        End Get
        Set(ByVal sRName As String)
            gblUserId = sRName
        End Set
    End Property
    ''' <summary>
    ''' Appends a labelled query to ClsReport4.log. The folder comes from the QueryType app setting
    ''' mapped through HttpContext.Current, so logging needs an active web request.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        If MQuery = "Query" Then
            Dim MLogFile As Short
            ' FreeFile supplies an unused file number for the VB FileOpen, PrintLine and FileClose
            ' calls that follow.
            MLogFile = FreeFile()
            Dim logFilePath As String
            logFilePath = System.Web.HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
            ' Creates the log folder on first use, so later calls find it in place.
            If Directory.Exists(logFilePath) = True Then
            Else
                Directory.CreateDirectory(logFilePath)
            End If
            ' Append mode creates the file when it is absent and adds each entry to the end. The
            ' literal backslash is joined directly to the mapped path.
            FileOpen(MLogFile, logFilePath & "\ClsReport4.log", OpenMode.Append)
            ' Each entry is a dashed line, the current timestamp, the function name and the query,
            ' each on its own line.
            PrintLine(MLogFile, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
            FileClose(MLogFile)
        End If
    End Sub

#Region "YearWise Outstanding Register Report"
    ''' <summary>
    ''' Lists accounts in the inclusive account-number range for one branch whose account type has
    ''' BaseType 2 and SchemeNature P, together with their balance and loan outstanding.
    ''' </summary>
    Public Function GetYearWiseOutStanding(ByRef blnData As Boolean, ByVal pstAcno As Double, ByVal pEnAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim dtYearWiseOutstanding As New DataTable
        Dim gclsReport As New clsCallReport
        Try
            ' When the template fails to load, no query runs, yet blnData is still set True below
            ' and m_Report is returned.
            If gclsReport.GetReport(9081, RptFileTypeEnum.Rpt, True) Then
                ' Each loan term is wrapped in the null function, so a missing value counts as 0.
                ' For example, loan 10000 plus interest 500 minus received 4000 minus received
                ' interest 300 gives 6200. intAmount and LoanRepPeriod are fixed at 0 to fill
                ' template fields.
                sSql = " select am.Acno,a.name,p.CurrentYearNoOfDeposit , 0 as intAmount, p.LoanAmount,  " _
                     & " am.ClearBalance as Balance,0 as LoanRepPeriod,  (" & GetIsNullForSQL() & "(p.LoanAmount,0) + " & GetIsNullForSQL() & "(p.LoanInterest,0) - " & GetIsNullForSQL() & "(p.LoanReceivedAmount,0) - " & GetIsNullForSQL() & "(p.LoanReceivedInterest,0)) as LoanOutstanding " _
                     & " from AccountMaster am,PPFMASTER p,Accounts a ,AccountType at " _
                     & " where am.acno = p.acno and am.acno = a.acno and a.acno = p.acno " _
                     & " and a.BranchCode = " & mbranchcode & " and a.actype = at.code and at.BaseType = 2 and UPPER(at.SchemeNature) = 'P' " _
                     & " and a.acno between " & pstAcno & "  and " & pEnAcno & "  "

                AddToLog("GetYearWiseOutStanding", sSql)

                dtYearWiseOutstanding = OpenDataTable(sSql, "", True)
                ' No rows sets blnData False and returns Nothing before anything is bound.
                If dtYearWiseOutstanding.Rows.Count() = 0 Then
                    blnData = False
                    Return Nothing
                Else
                    gclsReport.m_Report.Database.Tables(0).SetDataSource(dtYearWiseOutstanding)
                    ' mworkingdate is concatenated with its default ToString, so its format
                    ' follows the current culture rather than the dd/MM/yyyy used in other titles.
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "YearWise OutStanding Register as on date " & mworkingdate
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Unlike the other report functions, this text has no "UserID : " prefix, only
                    ' user and terminal joined by " / ".
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                End If
            End If
            blnData = True
            Return gclsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetYearWiseOutStanding", g_modName, True)
        End Try
    End Function
#End Region

#Region "Monthly Statement for Collection"
    ''' <summary>
    ''' Produces one row per account in the account-number range, with collections, payments and a
    ''' running balance over the inclusive date range.
    ''' </summary>
    Public Function GetMonthlyStatementForCollection(ByRef blnData As Boolean, ByVal pstAcno As Double, ByVal pEnAcno As Double, ByVal pstDate As Object, ByVal pEnDate As Object, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSql As String
        Dim dtYearWiseOutstanding As New DataTable
        Dim dt As New DataTable
        Dim gclsReport As New clsCallReport
        Try
            If gclsReport.GetReport(9082, RptFileTypeEnum.Rpt, True) Then
                ' CrDr below 4 counts as collection and above 4 as payment, so CrDr 4 falls in
                ' neither column. Each scalar subquery must return at most one row per account, or
                ' the database rejects the whole query.
                ' The four sums over MonthlyTransactions share this TrnDate range.
                Dim sTrnDateRange As String = " and ac.TrnDate between '" & GetDateStringForSQL(CDate(pstDate), False) & "' and '" & GetDateStringForSQL(CDate(pEnDate), False) & "' "
                ' The join to MonthlyTransactions m yields one row per matching transaction, and
                ' DISTINCT reduces them to one per account. Balance is opening balance plus
                ' collections minus payments; for example, 1000 + 300 − 200 = 1100. The null
                ' wrappers let an account with no payments count 0 there, while CollTotAmt and
                ' PayDuringPer stay NULL in that case.
                sSql = " select distinct am.acno,a.name, " _
                     & " (select sum(Amount) from MonthlyTransactions ac where CrDr< 4 and Status = 0 and Authorised = 1 and ac.acno= a.acno and ac.acno = p.acno and ac.acno = am.acno and a.acno = b.acno" & sTrnDateRange & ") as CollTotAmt , " _
                     & " (select sum(Amount) from MonthlyTransactions ac where CrDr > 4 and Status = 0 and Authorised = 1 and ac.acno= a.acno and ac.acno = p.acno and ac.acno = am.acno and a.acno = b.acno" & sTrnDateRange & ") as PayDuringPer , " _
                     & " (b.OpeningBalance +" _
                     & " " & GetIsNullForSQL() & "((select sum(Amount) from MonthlyTransactions ac where CrDr< 4 and Status = 0 and Authorised = 1 and ac.acno = a.acno" & sTrnDateRange & "),0) - " _
                     & " " & GetIsNullForSQL() & "((select sum(Amount) from MonthlyTransactions ac where CrDr > 4 and Status = 0 and Authorised = 1 and ac.acno = a.acno" & sTrnDateRange & "),0) ) as Balance " _
                     & " from AccountType at, Accounts a LEFT OUTER JOIN MonthlyTransactions m ON a.acno = m.acno   " _
                     & " LEFT OUTER JOIN PPFMaster p ON a.acno = p.acno " _
                     & " LEFT OUTER JOIN AccountMaster am ON a.acno = am.acno " _
                     & " LEFT OUTER JOIN Balances b ON a.acno = b.acno " _
                     & " where at.code = a.actype " _
                     & " and m.actype = at.code  " _
                     & " and m.Acno = p.acno and m.acno = am.acno and m.acno = am.acno and m.acno = b.acno  " _
                     & " and p.acno = am.acno and b.acno = p.acno and b.acno = am.acno " _
                     & " and a.Acno between  " & pstAcno & " and " & pEnAcno & "  " _
                     & " and m.TrnDate between  '" & GetDateStringForSQL(CDate(pstDate), False) & "' and '" & GetDateStringForSQL(CDate(pEnDate), False) & "' "

                AddToLog("GetMonthlyStatementForCollection", sSql)

                dtYearWiseOutstanding = OpenDataTable(sSql, "", True)
                ' No matching accounts sets blnData False and returns Nothing, and the summary
                ' query is not run.
                If dtYearWiseOutstanding.Rows.Count() = 0 Then
                    blnData = False
                    Return Nothing
                Else
                    gclsReport.m_Report.Database.Tables(0).SetDataSource(dtYearWiseOutstanding)


                    Dim strSummary As String

                    strSummary = "select  b.OpeningBalance ,0 as TotalCollection , 0 as TotPayment ,0 ColsingBalance  from AccountType at,Balances B,MonthlyTrn m,PpfMaster p,AccountMaster am,Accounts a  "

                    AddToLog("GetMonthlyStatementForCollectionSum", strSummary)

                    dt = OpenDataTable(strSummary, "", True)
                    ' The summary table feeds the subreport named rptMonthlyStSumm, which must
                    ' exist in the template or the lookup throws.
                    gclsReport.m_Report.Subreports("rptMonthlyStSumm").Database.Tables(0).SetDataSource(dt)

                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "YearWise OutStanding Register as on date " & mworkingdate
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                End If
            End If
            blnData = True
            Return gclsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthlyStatementForCollection", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Lists pending-charge rows filtered by inclusive account, charge-date and charge-amount
    ''' ranges, with optional status, branch and sort choices.
    ''' </summary>
    Public Function GetPendingChargesReport(ByRef blnData As Boolean, ByVal mRepType As Short, ByVal mRepOrder As Short, ByVal pstAcno As Double, ByVal pEnAcno As Double _
        , ByVal mFromChgAmt As Decimal, ByVal mToChgAmt As Decimal, ByVal pstDate As Object, ByVal pEnDate As Object, ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As New Text.StringBuilder
        Dim dt_PendingCharge As New DataTable
        Dim gclsReport As New clsCallReport
        Dim strHeader As New Text.StringBuilder
        Try
            If gclsReport.GetReport(13508, RptFileTypeEnum.Rpt, True) Then
                ' Left outer joins keep a charge row even when its charge master, operator,
                ' account, contra account or branch row is missing; the joined names then come
                ' back NULL.
                strSql.Append("select p.auto,p.AcNo,a.name,p.chargesno,c.Description,p.branchcode,b.Name as BrName, " _
                                  & " u1.alphacode as Opr,p.placno,plac.name as PLAcName,p.iscollected, p.ChargesDate,p.collectiondate,p.amount,p.collectedamount,p.pendingamount " _
                                  & " from PendingCharges p " _
                                  & " Left outer join chargesmaster c on p.ChargesNo=c.ChargesNo " _
                                  & " Left outer join users u1 on p.Operator=u1.Code " _
                                  & " Left outer join accounts a on p.AcNo=a.acno " _
                                  & " Left outer join accounts plac on p.PlAcNo=plac.acno " _
                                  & " Left outer join BranchMaster b on p.branchcode=b.code " _
                                  & " where p.Acno between " & pstAcno _
                                  & " and " & pEnAcno _
                                  & "  and p.ChargesDate between '" & GetDateStringForSQL(CDate(pstDate), False) _
                                  & "' and '" & GetDateStringForSQL(CDate(pEnDate), False) _
                                  & "'  and p.amount between " & mFromChgAmt _
                                  & " and " & mToChgAmt)

                ' mRepType 1 keeps charges still pending (pending amount above 0), and 2 keeps
                ' settled ones (0 or less). Any other value, such as 0, applies no status filter.
                If mRepType = 1 Then
                    strSql.Append(" and " & GetIsNullForSQL() & "(p.pendingamount,0) > 0 ")
                ElseIf mRepType = 2 Then
                    strSql.Append(" and " & GetIsNullForSQL() & "(p.pendingamount,0) <= 0 ")
                End If
                ' The head-office branch code sees every branch; any other branch sees only its
                ' own charges.
                If mbranchcode <> HOBRANCHCODE Then
                    strSql.Append(" and p.branchcode=" & mbranchcode)
                End If

                ' mRepOrder 0, 1 and 2 sort by auto, account number and charge number. Any other
                ' value adds no ORDER BY, so row order is up to the database.
                If mRepOrder = 0 Then
                    strSql.Append(" order by p.auto ")
                ElseIf mRepOrder = 1 Then
                    strSql.Append(" order by p.AcNo ")
                ElseIf mRepOrder = 2 Then
                    strSql.Append(" order by p.chargesno ")
                End If
                AddToLog("GetPendingChargesReport", strSql.ToString)

                dt_PendingCharge = OpenDataTable(strSql.ToString, "", True)
                ' An empty result returns Nothing with blnData False. The Finally block still runs
                ' and clears both builders.
                If dt_PendingCharge.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' With accounts 100 to 200 and amounts 5 to 50, for example, the header reads
                ' "Pending Charges Register For Date between <from> and <to> A/c No between 100
                ' and 200 Charges Amount between 5.00 and 50.00 As on date <working date>".
                strHeader.Append("Pending Charges Register For Date between " & CDate(pstDate).ToString("dd/MM/yyyy") & " and " & CDate(pEnDate).ToString("dd/MM/yyyy"))
                strHeader.Append(" A/c No between " & pstAcno & " and " & pEnAcno)
                strHeader.Append(" Charges Amount between " & mFromChgAmt.ToString("0.00") & " and " & mToChgAmt.ToString("0.00"))
                strHeader.Append(" As on date " & mworkingdate)
                ' blnData is set True before the table is bound, so a failure in the steps below
                ' rethrows with the flag already True.
                blnData = True
                gclsReport.m_Report.Database.Tables(0).SetDataSource(dt_PendingCharge)
                DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeader.ToString
                DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(gclsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            End If
            Return gclsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingChargesReport", g_modName, True)
        Finally
            ' Runs on every exit, including the early Nothing return and the rethrow, and empties
            ' and releases both builders.
            strSql.Length = 0
            strSql = Nothing
            strHeader.Length = 0
            strHeader = Nothing
        End Try
    End Function

#Region "Interbranch"
    ''' <summary>
    ''' Sums credits and debits per currency, head-office account, balance pair and branch. CrDr
    ''' below 4 counts as credit and above 3 as debit, so every integer CrDr lands in exactly one
    ''' column. NetBalance is credit minus debit; for example, 500 − 200 = 300.
    ''' </summary>
    Public Function GetInterBranchTrasactionView(Optional ByVal pFromBr As Int32 = 0, Optional ByVal pToBr As Int32 = 0, Optional ByVal pCurr As String = "ALL") As DataTable
        Dim sSql As String
        Dim strCrncy As String = ""
        Try
            ' "ALL" in any letter case, with or without surrounding spaces, applies no currency
            ' filter. Other codes are upper-cased, with single quotes doubled inside the literal.
            If pCurr.Trim.ToUpper = "ALL" Then
            Else
                strCrncy = " and d.CurrencyCode = '" & pCurr.Trim.ToUpper.Replace("'", "''") & "' "
            End If

            ' The branch filter applies only when both bounds are nonzero; a range with one end
            ' left at 0 filters nothing. A row matches when either its transaction code or its
            ' branch code falls in the range.
            If Not (pFromBr = 0) And Not (pToBr = 0) Then
                strCrncy = strCrncy & " and  (d.transactioncode between  " & pFromBr & " and " & pToBr _
                    & " OR d.BranchCode between  " & pFromBr & " and " & pToBr & ") "
            End If
            ' Only transactions with status NULL or 0, authorised 1 and type below 26 are counted,
            ' and only on accounts listed as HOAccountNumber in BranchHOAccounts whose branch
            ' balance row has a nonzero opening or closing balance.
            sSql = " select a.CurrencyCode,a.acno, b.openingbalance, " _
                & " b.closingbalance, d.BranchCode, sum(" & GetIsNullForSQL() & "(case  when  d.crdr < 4 then d.Amount end ,0) ) Credit , " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr > 3 then d.Amount  end ,0) ) Debit , " _
                & " (sum(" & GetIsNullForSQL() & "(case  when  d.crdr < 4 then d.Amount end ,0) ) - " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr > 3 then d.Amount  end ,0) )) NetBalance , Bm.Name " _
                & " from branchglpl b, DailyTransactions d,Accounts a,BranchMaster bm " _
                & " where (b.openingbalance<>0 or b.closingbalance <> 0) " _
                & " and b.acno = d.acno and d.BranchCode = b.Branchcode " _
                & " and d.acno in ( select HOAccountNumber From BranchHOAccounts " _
                & " br Where br.HOAccountNumber = d.acno )  " _
                & " and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.authorised = 1 and d.type < 26 " _
                & " and a.acno = d.acno and bm.code = d.BranchCode " _
                & " " & strCrncy & " group by a.CurrencyCode,a.acno, b.openingbalance, " _
                & " b.closingbalance, d.BranchCode,Bm.Name " _
                & " Order by  a.CurrencyCode, d.BranchCode "

            ' The query result goes straight back to the caller, with no row-count check or report
            ' binding.
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBranchTrasactionView", "", True)
        End Try
    End Function

    ''' <summary>
    ''' Breaks one branch's head-office account activity down by counterpart transaction code for a
    ''' single currency. The branch's own code and code 0 are left out, and "ALL" gets no special
    ''' handling here.
    ''' </summary>
    Public Function GetInterBranchTrasactionSubView(ByVal pBranchCode As Integer, ByVal pCurr As String) As DataTable
        Dim sSql As String
        Try
            ' a.acno and the balance pair are in GROUP BY but not selected, so one counterpart
            ' code can appear on several rows, one per head-office account.
            sSql = " select a.CurrencyCode,d.transactionCode ,d.BranchCode, " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr < 4 then d.Amount end ,0) ) Credit , " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr > 3 then d.Amount  end ,0) ) Debit " _
                & " from branchglpl b, DailyTransactions d,Accounts a " _
                & " where (b.openingbalance<>0 or b.closingbalance <> 0) " _
                & " and b.acno = d.acno and d.BranchCode = b.Branchcode " _
                & " and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.authorised = 1 and d.type < 26 " _
                & " and d.acno in ( select HOAccountNumber From BranchHOAccounts " _
                & " br Where br.HOAccountNumber = d.acno )  " _
                & " and a.acno = d.acno and d.BranchCode = " & pBranchCode _
                & " and d.transactionCode <> " & pBranchCode _
                & "  and UPPER(a.CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "' " _
                & " and d.transactionCode <> 0 " _
                & " group by a.CurrencyCode,a.acno, b.openingbalance, " _
                & " b.closingbalance, d.transactionCode,d.BranchCOde " _
                & " Order by  a.CurrencyCode, d.transactionCode "

            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBranchTrasactionSubView", "", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the counterpart breakdown across all branches, filtered by currency and an optional
    ''' transaction-code range, in the same shape as the single-branch breakdown.
    ''' </summary>
    Public Function GetInterBranchTrasactionSubRep(Optional ByVal pFromBr As Int32 = 0, Optional ByVal pToBr As Int32 = 0, Optional ByVal pCurr As String = "ALL") As DataTable
        Dim sSql As String
        Dim strCrncy As String = ""
        Try
            If pCurr.Trim.ToUpper = "ALL" Then
            Else
                strCrncy = " and d.CurrencyCode = '" & pCurr.Trim.ToUpper.Replace("'", "''") & "' "
            End If

            ' Both bounds must be nonzero for the range to apply. Unlike the summary view, only
            ' the transaction code is tested here, not the branch code.
            If Not (pFromBr = 0) And Not (pToBr = 0) Then
                strCrncy = strCrncy & " and  d.transactioncode between  " _
                    & pFromBr & " and " & pToBr
            End If

            ' Rows are grouped per currency, account, balance pair, transaction code and branch,
            ' so the caller gets one credit and debit pair per branch and counterpart combination.
            sSql = " select a.CurrencyCode,d.transactionCode ,d.BranchCode, " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr < 4 then d.Amount end ,0) ) Credit , " _
                & " sum(" & GetIsNullForSQL() & "(case  when  d.crdr > 3 then d.Amount  end ,0) ) Debit " _
                & " from branchglpl b, DailyTransactions d,Accounts a" _
                & " where (b.openingbalance<>0 or b.closingbalance <> 0) " _
                & " and b.acno = d.acno and d.BranchCode = b.Branchcode " _
                & " and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.authorised = 1 and d.type < 26 " _
                & " and d.acno in ( select HOAccountNumber From BranchHOAccounts " _
                & " br Where br.HOAccountNumber = d.acno )  " _
                & " and a.acno = d.acno " _
                & " " & strCrncy & " group by a.CurrencyCode,a.acno, b.openingbalance, " _
                & " b.closingbalance, d.transactionCode,d.BranchCOde " _
                & " Order by  a.CurrencyCode, d.transactionCode "

            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBranchTrasactionSubView", "", True)
        End Try
    End Function
#End Region
End Class
