' Builds Crystal Reports documents for a set of banking listings. Each function composes a SQL
' query by concatenating its arguments into the text, loads rows through OpenDataTable, loads a
' layout through clsCallReport.GetReport with a fixed numeric id, fills header text objects, and
' binds the table to the layout's first database table. Some functions run the query before
' loading the layout and others load the layout first. The ByRef flag is set False with a Nothing
' result when no rows come back. When the layout fails to load, most functions return Nothing and
' leave the flag as the caller passed it. Any other exception is wrapped by LANVOVEXError and
' rethrown.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Threading
Imports System.Globalization
Imports System.Resources
Imports System.Data.OracleClient
Imports iCBSStatic.ModuleStatic
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
	Inherits clsCommon


    ''' <summary>
    ''' Returns the KPI report for one KPI code, listing the factors defined for the current UI
    ''' language, and sets blnData True only when rows were found and the layout loaded.
    ''' </summary>
    Function GetKPIReport(ByRef blnData As Boolean, ByVal KPICode As Integer, ByVal pBranchcode As Integer, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer) As ReportDocument
        Dim dtReport As DataTable
        Dim objCultureInfo As CultureInfo
        Dim CurrentCulture As String
        Dim m_rptObject As New clsCallReport
        Dim mCurrentCulture As String = ""
        Dim Sqlstr As String

        Try
            ' The culture name, such as "en-US", is later matched against kpifactormst.langid, so
            ' factors are picked in the user's interface language rather than the formatting
            ' culture.
            objCultureInfo = Thread.CurrentThread.CurrentUICulture
            mCurrentCulture = objCultureInfo.TextInfo.CultureName
            ' KPICode is inlined as a constant column so the outer inner join can attach kpimst's
            ' frequency, dates and description. Because the e.KPIMstCode filter sits in the ON
            ' clause of the right outer join, factors with no entry still appear, with null entry
            ' columns; a factor without an entry yields Desirable '' and Unit '' through the ELSE
            ' branches. Frequency values outside 1 to 4 give a null KPIFrequency. If kpimst has no
            ' row for KPICode, the inner join drops every row and the function reports no data.
            Sqlstr = " select t.*,case km.frequency when 1 then 'Weekly'" _
            & " when 2 then 'Monthly' when 3 then 'Quaterly' when 4 then 'Yearly'" _
            & " end KPIFrequency,km.lastuptodate,km.industrydate,km.description " _
            & " from  " _
            & " (select " & KPICode & " KPIMstCode,case e.Desirable when 1 then 'Minimize'" _
            & " when 2 then 'Maximize' else '' end Desirable  ,case e.Unit" _
            & " when 1 then 'Percentage' when 2 then 'Time' " _
            & " when 3 then 'Money' when 4 then 'Number' " _
            & " when 5 then 'Ratio' else '' end Unit,E.industryvalue,e.ourvalue,m.code FactorCode, m.descr FactorDescr " _
           & " from KPIEntry e  " _
           & " right outer join kpifactormst m on m.code = e.kpifactor and e.KPIMstCode = " & KPICode & "  where m.langid='" & mCurrentCulture & "') t" _
           & " inner join kpimst km on t.kpimstcode = km.code "

            Sqlstr = Sqlstr & " order by FactorCode "

            dtReport = OpenDataTable(Sqlstr, dtReport, "", True)
            ' An empty result stops here, before any layout is loaded, so the caller sees blnData
            ' False and Nothing.
            If dtReport.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' Layout 13542 must load before any text object can be set; on failure the function
            ' returns Nothing without touching blnData.
            If m_rptObject.GetReport(13542, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then
                ' Text objects are looked up by name across the whole report definition, and any
                ' failure is swallowed, so the report is still returned with whatever text the
                ' layout already holds.
                Try
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title carries the caller's working date, while txtSysDate below uses the
                    ' machine clock through Today, so the two dates can differ.
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "KPI Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")


                Catch ex As Exception
                End Try
            Else
                Return Nothing
            End If

            ' The DataTable is bound to the layout's first table, so the select aliases
            ' (KPIFrequency, FactorCode, FactorDescr and so on) are what the layout's fields read.
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dtReport)

            blnData = True
            ' The report is kept by the return value, so clearing the locals below only drops this
            ' method's references.
            GetKPIReport = m_rptObject.m_Report
            dtReport = Nothing
            m_rptObject = Nothing
            Exit Function
        Catch exp As Exception
            ' Exceptions are wrapped with the function and module names and rethrown, so a failure
            ' reaches the caller as an exception rather than as a Nothing result.
            Throw LANVOVEXError(exp, "GetKPIReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists depreciation or appreciation history for an inclusive account range and transaction
    ''' date range, restricted to one OptionType; the flag and return follow the same rules as the
    ''' KPI report.
    ''' </summary>
    Function GEtDepreciationAppReport(ByRef blnData As Boolean, _
    ByVal dblstacno As Double, ByVal dblenacno As Double, ByVal FACtype As Integer, ByVal TACtype As Integer, _
    ByVal Basetype As Integer, ByVal FrmDate As Date, ByVal ToDate As Date, _
    ByVal OptionType As Short, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim m_rptObject As New clsCallReport
        Dim sql As String

        Try

            ' History rows are joined to accounts and users with plain WHERE conditions, so a row
            ' whose operator code has no users entry is dropped. Account numbers are concatenated
            ' as Doubles, so 1001 becomes the literal 1001. Dates go through GetDateStringForSQL
            ' and are quoted, and both BETWEEN bounds are inclusive.
            sql = "select a.acno,A.Name,d.optiontype,d.trndate,d.oldsecurityamt,d.newsecamount,d.Depamount,d.olddepdate,d.newdepduedate,u.alphacode from DeprApprHistory d,Accounts a,users u where d.acno =a.acno and d.opr=u.code and a.acno between " & dblstacno & "  and " & dblenacno & " and trndate between '" & GetDateStringForSQL(FrmDate, False) & "'  and '" & GetDateStringForSQL(ToDate, False) & "' and d.optiontype = " & OptionType & " order by a.Acno "
            dt = OpenDataTable(sql, dt, "", True)
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            If m_rptObject.GetReport(13544, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then
                Try
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' OptionType 1 titles the report as depreciation and 2 as appreciation; any
                    ' other value still filters the query but leaves the layout's own title text.
                    If OptionType = 1 Then
                        CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Depreciation Report As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    ElseIf OptionType = 2 Then
                        CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Appreciation Report As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    End If
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                Return Nothing
            End If
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            GEtDepreciationAppReport = m_rptObject.m_Report
            dt = Nothing
            m_rptObject = Nothing
            Exit Function
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetInspectionReport", g_modName, True)

        End Try
    End Function
    ''' <summary>
    ''' Lists accounts of customers who both opened and closed accounts around the period. The
    ''' layout is loaded before the query here, so a failed layout returns Nothing before any
    ''' database work.
    ''' </summary>
    Function GetSameCustomerAcOpenCloseRep(ByRef blnDataChk As Boolean, ByVal startDate As Date, ByVal endDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim m_rptObject As New clsCallReport
        Dim mysql As String
        Dim cond As String = ""

        Try
            If m_rptObject.GetReport(13553, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then
                ' The first half takes every account opened on or before startDate whose customer
                ' closed any account within the period. The second takes every account closed on
                ' or before startDate whose customer opened any account within the period. UNION
                ' removes rows found by both halves. For example, a customer who closes account A
                ' during the period and opened account B before startDate has B listed, and A too
                ' when A was opened before startDate. A null closingdate never satisfies the
                ' second half's comparison, so still-open accounts appear only through the first
                ' half.
                mysql = " select customernumber,acno,name,openingdate,closingdate from accounts" _
                & " where customernumber in  " _
                & " (select customernumber from accounts where closingdate between '" & GetDateStringForSQL(startDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "') " _
                & " and openingdate <='" & GetDateStringForSQL(startDate, False) & "' " _
                & " union  " _
                & " select customernumber,acno,name,openingdate,closingdate from accounts " _
                & " where customernumber in  " _
                & " (select customernumber from accounts where " _
                & " openingdate between '" & GetDateStringForSQL(startDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "') " _
                & " and closingdate <='" & GetDateStringForSQL(startDate, False) & "'" _
                & " order by customernumber,openingdate "

                ' The query text is logged before it runs, so the exact statement is on record
                ' even when OpenDataTable throws.
                Call AddToLog("GetSameCustomerAcOpenCloseRep", mysql)
                dt = OpenDataTable(mysql, "", True)
                If dt.Rows.Count <= 0 Then
                    blnDataChk = False
                    Return Nothing
                End If


                ' Here the data source is bound before the text objects are set, and the objects
                ' are reached through named areas and section 0. A missing area or object is
                ' swallowed by the inner Try.
                m_rptObject.m_Report.Database.Tables(0).SetDataSource(dt)

                Try
                    CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " A/c Closed/Opened by Same Customer As on  " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The footer's "Date" is the working date, not the system date, paired with
                    ' the current clock time in 24-hour HH:mm form.
                    CType(m_rptObject.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & VB.TimeOfDay.ToString("HH:mm")
                    CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch exp As Exception

                End Try
                blnDataChk = True
                GetSameCustomerAcOpenCloseRep = m_rptObject.m_Report

            Else
                Return Nothing
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetSameCustomerAcOpenCloseRep", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts with basetype 5 in the caller's branch that were closed within the date range
    ''' and whose clear balance is zero. Nothing is returned when the layout fails or no rows match.
    ''' </summary>
    Function GetClosedLoanReport(ByRef blnData As Boolean, ByVal Currencycode As String, _
ByVal FromACNo As Double, ByVal ToACNo As Double, _
ByVal FromDate As Date, ByVal ToDate As Date, _
ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim sqlstr2 As String
        Dim Acstatus As String
        Dim ACCond As String
        Dim m_rptObject As New clsCallReport
        Dim dtReport As New DataTable
        Dim dtTemp1 As New DataTable
        Dim objCultureInfo As CultureInfo
        Dim CurrentCulture As String
        Dim mCurrentCulture As String = ""
        objCultureInfo = Thread.CurrentThread.CurrentUICulture
        mCurrentCulture = objCultureInfo.TextInfo.CultureName
        Dim dtCur As New DataTable
        Dim sqlstr1 As String = ""
        Try
            If m_rptObject.GetReport(13554, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then


                ' ACCond begins with " And " so it can be appended straight after the join
                ' condition. On an inner join this filters the same as a WHERE clause. The branch
                ' filter is always applied here, with no head-office exception.
                ACCond = " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And a.closingdate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' And a.BranchCode = " & mbranchcode & ""
                ' The null-handling function name comes from GetIsNullForSQL and is applied to
                ' am.clearbalance with 0, so an account with a null clear balance counts as zero
                ' and is listed.
                sqlstr2 = " select a.status,am.clearbalance,a.acno,a.name,a.openingdate,a.closingdate  " _
                         & " from accounts a inner join accountmaster am on a.acno = am.acno  and a.basetype=5 and " & GetIsNullForSQL() & "(am.clearbalance,0) = 0 " & ACCond _
                        & " order by a.closingdate "
            Else
                Return Nothing
            End If
            ' Logged before execution, as in the other reports.
            Call AddToLog("GetClosedLoanReport", sqlstr2)
            dtReport = OpenDataTable(sqlstr2, "", True)

            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The header text objects below are set outside any inner Try. A missing object
            ' therefore raises through LANVOVEXError, and no report is returned, unlike the
            ' functions that swallow such errors.
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dtReport)
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Closed Loan Account Report For Date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = "user id     : " & userid & " / " & terminalid
            blnData = True
            GetClosedLoanReport = m_rptObject.m_Report
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetClosedLoanReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists deposit gift records whose gift calculation date lies in the range, with each
    ''' deposit's remaining balance and a text form of its gift status.
    ''' </summary>
    Function GetGiftGivenList(ByRef blnData As Boolean, ByVal FrmDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim m_rptObject As New clsCallReport
        Dim sql As String


        Try


            ' Balance is deposit amount minus part withdrawals, with null treated as 0: a 10000
            ' deposit with 2500 withdrawn shows 7500, and with no withdrawal shows 10000. Status 1
            ' reads 'Not-Given', 2 reads 'Given', and any other value ''. Rows with status 9 in
            ' any of the three tables are excluded. Gift and deposit rows must agree on both
            ' account and deposit number.
            sql = "select a.Acno,a.Name,b.DepositNo," & _
                  "d.Depositamount-" & GetIsNullForSQL() & "(d.partwithdrawal,0) as Balance," & _
                  "GiftCalcDate as GiftDate,GiftGivenDate," & _
                  "case b.Status when 1 then 'Not-Given'  " & _
                  "when 2 then 'Given' else '' end GivenStatus,b.status from accounts a,JPSGiftDetails b,depositmaster d " & _
                  " where  a.acno = b.acno And a.acno = d.acno And b.depositno = d.depositnumber And b.acno = d.acno And b.status <> 9 And a.status <> 9 And d.status <> 9 and GiftCalcDate between '" & GetDateStringForSQL(FrmDate, False) & "'  and '" & GetDateStringForSQL(ToDate, False) & "'"


            ' A caller at HOBRANCHCODE gets every branch; any other branch sees only its own
            ' accounts.
            If mbranchcode <> HOBRANCHCODE Then
                sql = sql & " and a.branchcode = " & mbranchcode
            End If
            sql = sql & " order by a.acno "

            dt = OpenDataTable(sql, dt, "", True)
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If


            ' The layout is loaded only after rows are found, so an empty result never opens the
            ' report file.
            If m_rptObject.GetReport(13557, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then
                Try
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "JPS Gift Eligible A/c With Status As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")


                Catch ex As Exception
                End Try
            Else
                Return Nothing
            End If

            ' Binding happens after the header text so the returned document is complete; the
            ' select aliases Balance, GiftDate and GivenStatus are what the layout reads.
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            GetGiftGivenList = m_rptObject.m_Report

            dt = Nothing
            m_rptObject = Nothing
            Exit Function
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGiftGivenList", g_modName, True)

        End Try
    End Function
    ''' <summary>
    ''' Lists recorded field changes for tablecode 615 rows of LOANPAYMENTFROMSALARY, naming each
    ''' changed field and showing old and new values and descriptions. It is restricted to basetype
    ''' 5 loan accounts in the account range and branch whose correction date lies in the range.
    ''' </summary>
    Function GetChangestoSDABSOFormsReport(ByRef blnData As Boolean, ByVal Currencycode As String, _
ByVal FromACNo As Double, ByVal ToACNo As Double, _
ByVal FromDate As Date, ByVal ToDate As Date, _
ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim sqlstr2 As String
        Dim Acstatus As String
        Dim ACCond As String
        Dim m_rptObject As New clsCallReport
        Dim dtReport As New DataTable
        Dim dtTemp1 As New DataTable
        Dim objCultureInfo As CultureInfo
        Dim CurrentCulture As String
        Dim mCurrentCulture As String = ""
        objCultureInfo = Thread.CurrentThread.CurrentUICulture
        mCurrentCulture = objCultureInfo.TextInfo.CultureName
        Dim dtCur As New DataTable
        Dim sqlstr1 As String = ""
        Try
            If m_rptObject.GetReport(13559, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then

                ' The corrdate condition refers to changehistory although it is appended to the
                ' accounts join. This works because all joins are inner, so every ON condition
                ' filters the combined rows.
                ACCond = " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And c.corrdate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' And a.BranchCode = " & mbranchcode & ""

                ' tableandfieldnames supplies the readable field name by matching both table and
                ' field numbers. A change whose field has no entry there drops out of the report.
                sqlstr2 = " select c.firstcode,t.fieldname,c.oldvalue,c.olddesc,c.newvalue,c.newdesc,l.loanacno,corrdate " _
                           & " from changehistory c " _
                           & " inner join LOANPAYMENTFROMSALARY l on c.firstcode = l.autono " _
                           & " inner join tableandfieldnames t on c.tablecode = t.tablenumber and c.fieldcode = t.fieldnumber and c.tablecode=615 " _
                           & " inner join accounts a on l.loanacno = a.acno and a.basetype=5 " & ACCond _
                           & " order by l.loanacno "

            Else
                Return Nothing
            End If
            Call AddToLog("GetChangestoSDABSOFormsReport", sqlstr2)
            dtReport = OpenDataTable(sqlstr2, "", True)

            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' As in the closed-loan report, the header objects are set without an inner Try, so a
            ' missing object fails the whole call.
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dtReport)
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Changes to SDA/BSO Forms Report For Date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = "user id     : " & userid & " / " & terminalid
            blnData = True
            GetChangestoSDABSOFormsReport = m_rptObject.m_Report
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetChangestoSDABSOFormsReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows from loanpaymentfromsalaryinvalid for basetype 5 accounts in the account range
    ''' and branch, with account name and status beside each invalid entry.
    ''' </summary>
    Function GetSDABSOInvalidEntryReport(ByRef blnData As Boolean, ByVal Currencycode As String, _
ByVal FromACNo As Double, ByVal ToACNo As Double, _
ByVal FromDate As Date, ByVal ToDate As Date, _
ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim sqlstr2 As String
        Dim Acstatus As String
        Dim ACCond As String
        Dim m_rptObject As New clsCallReport
        Dim dtReport As New DataTable
        Dim dtTemp1 As New DataTable
        Dim dtCur As New DataTable
        Dim sqlstr1 As String = ""
        Try
            If m_rptObject.GetReport(13560, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then

                ' Only the account range and branch restrict the rows, and the title below states
                ' the range, such as "For AcNo : 100 to 200".
                ACCond = " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And a.BranchCode = " & mbranchcode & ""

                sqlstr2 = " select a.acno,a.name,a.status,l.* from loanpaymentfromsalaryinvalid l " _
                & " inner join accounts a on l.loanacno = a.acno and a.basetype=5 " & ACCond _
                & " order by l.loanacno "
            Else
                ' Unlike the other functions, a failed layout load here also sets blnData False,
                ' so the caller cannot mistake it for a leftover True.
                blnData = False
                Return Nothing
            End If
            Call AddToLog("GetSDABSOInvalidEntryReport", sqlstr2)
            dtReport = OpenDataTable(sqlstr2, "", True)

            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dtReport)
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " SDA/BSO Invalid Entry Report For AcNo : " & FromACNo & " to " & ToACNo
            CType(m_rptObject.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = "user id     : " & userid & " / " & terminalid
            blnData = True
            GetSDABSOInvalidEntryReport = m_rptObject.m_Report
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetSDABSOInvalidEntryReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised JPS-to-PEL transfer records in the transaction date range, with account
    ''' name, balance, reason text and the operator's alphacode.
    ''' </summary>
    Function GETJPSToPELAcList(ByRef blnData As Boolean, ByVal FrmDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim m_rptObject As New clsCallReport
        Dim sql As String

        Try

            ' A null authorised flag is treated as 0 and so excluded; only value 1 passes. Reason
            ' 1 reads 'Minor To Major', and any other value, including null, reads 'Excess
            ' Withdrawal'. Accounts with status 9 are left out, and records whose operator has no
            ' users row drop out of the comma join.
            sql = "select m.*,a.Name,JPSBalance as Balance,case reason when 1 then 'Minor To Major' else 'Excess Withdrawal' end as Reasondescr,u.alphacode from MHCJPSTOPEL m,accounts a,users u" & _
                  " where m.jpsacno =a.acno and m.opr=u.code and " & GetIsNullForSQL() & "(m.authorised,0) = 1  and a.status <> 9 and Trndate between '" & GetDateStringForSQL(FrmDate, False) & "'  and '" & GetDateStringForSQL(ToDate, False) & "'"


            ' Same head-office rule as the gift list: HOBRANCHCODE sees all branches, any other
            ' branch only its own.
            If mbranchcode <> HOBRANCHCODE Then
                sql = sql & " and a.branchcode = " & mbranchcode
            End If
            sql = sql & " order by a.acno "

            dt = OpenDataTable(sql, dt, "", True)
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If


            ' Layout 13562 is loaded only after rows are found; if it fails, Nothing is returned
            ' with blnData left unchanged.
            If m_rptObject.GetReport(13562, Enums.EnumClass.RptFileTypeEnum.RTPFileType, True) = True Then
                Try
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "JPS To PEL A/c Transfer As On Date : " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    CType(m_rptObject.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")


                Catch ex As Exception
                End Try
            Else
                Return Nothing
            End If

            ' JPSBalance is exposed as Balance and reason as Reasondescr, and these aliases are
            ' what the bound layout reads.
            m_rptObject.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True

            GETJPSToPELAcList = m_rptObject.m_Report

            dt = Nothing
            m_rptObject = Nothing
            Exit Function
        Catch exp As Exception
            ' Wrapped and rethrown under this function's name, so callers get an exception rather
            ' than a Nothing result for database or binding errors.
            Throw LANVOVEXError(exp, "GETJPSToPELAcList", g_modName, True)

        End Try
    End Function


End Class
