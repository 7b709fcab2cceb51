' Builds head-office banking reports from transaction, account and email-statement tables and
' returns either a raw DataTable or a Crystal ReportDocument. Each method follows the same path:
' it builds SQL text or a stored-procedure parameter array, then fills a DataTable through the
' inherited OpenDataTable helpers. Next it loads a layout through clsCallReport.GetReport, binds
' the table to the layout's first database table and writes header text objects in
' PageHeaderArea1. Any failure is rethrown through LANVOVEXError with the method name and
' g_modName. Branch code 9999, and for email statements HOBRANCHCODE or 0, stands for every branch
' and removes the branch filter.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Configuration
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class ClsReportHO
    Inherits clsCommon


    ''' <summary>
    ''' Returns a DataTable with no report attached. Each row is an authorised type 8 posting with
    ''' crdr 3 or 6, joined to its account name and account-type alphacode and the operator and
    ''' supervisor alphacodes. Every row also carries the crdr 3 and crdr 6 totals of its scroll.
    ''' The scroll date chooses the source table, the currency argument adds an optional filter, and
    ''' the branch code adds a closing branch filter.
    ''' </summary>
    Public Function GetShaheenRep(ByVal pFromCurrency As String, ByVal mWorkingDate As Date, ByVal mScrollDate As Date, ByVal mBranchCode As Long) As DataTable
        Dim bankDt As DataTable
        Dim strsql As String
        Dim CurrencySql As String
        Dim MonthlyTrn As String
        Try

            ' The comparison ignores case, so "all" also means no currency filter. The
            ' self-comparison keeps the appended " and ..." clause valid without filtering
            ' anything, though SQL drops rows whose CurrencyCode is null because null = null is
            ' not true. For "usd" the clause becomes " and UPPER(mt.CurrencyCode) = 'USD'", and
            ' single quotes are doubled before concatenation.
            If UCase(pFromCurrency) <> "ALL" Then
                CurrencySql = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            Else
                CurrencySql = " and mt.CurrencyCode = mt.CurrencyCode "
            End If

            ' If the scroll date is not the working date, rows come from MonthlyTransactions
            ' filtered on trndate = scroll date. Otherwise every qualifying row in
            ' dailytransactions is read, with no date condition at all.
            If mScrollDate <> mWorkingDate Then
                MonthlyTrn = "MonthlyTransactions"
                ' The Oracle and SQL Server texts differ in nvl against IsNull, and the SQL
                ' Server text adds top 1. On the historical branch only the Oracle text compares
                ' currency codes through UPPER. Keep the two in step when changing columns or
                ' filters.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The two correlated subqueries total amounts for the outer row's scroll and
                    ' branch, one for crdr 3 and one for crdr 6. Example: scroll 15 holds a crdr 3
                    ' row of 500 and crdr 6 rows of 200 and 300, so each of those three outer rows
                    ' shows crdr3amt 500 and crdr6amt 500. The authorised test inside the subquery
                    ' refers to the outer mt row, not to b.
                    strsql = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                        " (select Sum(b.Amount) from " & MonthlyTrn & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr3amt, " & _
                         " (select Sum(b.Amount) from " & MonthlyTrn & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=6 and nvl(b.status,0)=0 and b.type<26 and mt.authorised=1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr6amt, " & _
                            " mt.acno as macno,a.alphacode as mactype,(select alphacode from users where code = mt.operator) as operator, (select alphacode from users where code = mt.supervisor) as supervisor, " & _
                            " mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars " & _
                            " from " & MonthlyTrn & " mt, accounttype a, accounts m " & _
                            " where UPPER(a.CurrencyCode) = UPPER(m.CurrencyCode) and mt.Type  = 8 and mt.actype = a.code and m.acno = mt.acno" & _
                            " and mt.scrollid > 0  " & CurrencySql & " and (mt.crdr = 3 or mt.crdr = 6) and nvl(mt.status,0)=0 and mt.type<26 and mt.authorised= 1 " & _
                            " and mt.trndate='" & GetDateStringForSQL(mScrollDate, False) & "'"
                Else
                    ' Top 1 over an ungrouped Sum still yields the single total row, so the result
                    ' matches the Oracle text.
                    strsql = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                        " (select top 1 Sum(b.Amount)  from " & MonthlyTrn & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr3amt, " & _
                         " (select top 1 Sum(b.Amount) from " & MonthlyTrn & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=6 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised=1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr6amt, " & _
                            " mt.acno as macno,a.alphacode as mactype,(select alphacode from users where code = mt.operator) as operator, (select alphacode from users where code = mt.supervisor) as supervisor, " & _
                            " mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars " & _
                            " from " & MonthlyTrn & " mt, accounttype a, accounts m " & _
                            " where a.CurrencyCode = m.CurrencyCode and mt.Type  = 8 and mt.actype = a.code and m.acno = mt.acno" & _
                            " and mt.scrollid > 0  " & CurrencySql & " and (mt.crdr = 3 or mt.crdr = 6) and IsNull(mt.status,0)=0 and mt.type<26 and mt.authorised= 1 " & _
                            " and mt.trndate='" & GetDateStringForSQL(mScrollDate, False) & "'"
                End If
            Else
                ' The daily branch also requires mt.actype = m.actype, a join condition the
                ' MonthlyTransactions queries do not have.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strsql = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                        " (select Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr3amt, " & _
                        " (select Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=6 and nvl(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt, " & _
                        " mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, (select alphacode from users where code = mt.supervisor) as supervisor, " & _
                        " mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars " & _
                        " from dailytransactions mt, accounttype a, accounts m " & _
                        " where mt.Type  = 8 and a.currencycode=m.currencycode and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno" & _
                        " and mt.scrollid > 0 " & CurrencySql & " and " & _
                        " (mt.crdr = 3 or mt.crdr = 6) and nvl(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"
                Else
                    ' Same text as the Oracle daily query, with IsNull in place of nvl and top 1
                    ' on the subqueries.
                    strsql = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                        " (select top 1 Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1 ) as crdr3amt, " & _
                        " (select top 1  Sum(b.Amount) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=6 and IsNull(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt, " & _
                        " mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, (select alphacode from users where code = mt.supervisor) as supervisor, " & _
                        " mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars " & _
                        " from dailytransactions mt, accounttype a, accounts m " & _
                        " where mt.Type  = 8 and a.currencycode=m.currencycode and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno" & _
                        " and mt.scrollid > 0 " & CurrencySql & " and " & _
                        " (mt.crdr = 3 or mt.crdr = 6) and IsNull(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"

                End If
            End If
            ' Only the outer mt rows get the branch filter. The subqueries already stay within one
            ' branch through b.branchcode = mt.branchcode.
            If mBranchCode <> 9999 Then
                strsql = strsql & " and mt.branchcode =" & mBranchCode
            End If
            bankDt = OpenDataTable(strsql, "", True)

            Return bankDt
        Catch ex As Exception
            ' Wraps the failure with the method name and module name and throws it to the caller,
            ' so no partial table is returned.
            Throw LANVOVEXError(ex, "GetShaheenRep", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Runs the VSTL_REPLCTR stored procedure and binds its rows to the detail layout when rptsel
    ''' is 1, or to the summary layout for any other value. Dt is ByRef, so the caller receives the
    ''' rows even when no report is produced. On no rows, blndata is False and the function returns
    ''' Nothing, the default for a reference return type.
    ''' </summary>
    Function GetLCTRRep_SP(ByRef dt As DataTable, ByRef blndata As Boolean, ByVal rptsel As Integer, ByVal FDate As Date, ByVal TDate As Date, ByVal STAmt As Double, ByVal EndAmt As Double, ByVal FAcNo As Double, ByVal TAcNo As Double, ByVal CRDR As Integer, _
                              ByVal TrnType As Integer, ByVal Curr As String, ByVal mWorkingDate As Object, ByVal mBranchCode As Long, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, ByVal dtpprepdate As Date, ByVal dtptransdate As Date, ByVal pCustType As Integer) As ReportDocument
        Dim objLCTRReport As New clsCallReport
        Dim pTitle, pMsg As String
        Dim arParam As SqlParameter()
        Try
            Dim mForexDB As String = GetForexDB
            ' ReDim with 15 gives 16 slots, indexes 0 to 15, one for each parameter below; adding
            ' a parameter needs this bound raised.
            ReDim arParam(15)
            arParam(0) = GetDBParameterWithoutCMD("@rptsel", System.Data.DbType.Int16, rptsel, ParameterDirection.Input)
            arParam(1) = GetDBParameterWithoutCMD("@FDate", System.Data.DbType.DateTime, FDate, ParameterDirection.Input)
            arParam(2) = GetDBParameterWithoutCMD("@TDate", System.Data.DbType.DateTime, TDate, ParameterDirection.Input)
            arParam(3) = GetDBParameterWithoutCMD("@STAmt", System.Data.DbType.Currency, STAmt, ParameterDirection.Input)
            arParam(4) = GetDBParameterWithoutCMD("@EndAmt", System.Data.DbType.Currency, EndAmt, ParameterDirection.Input)
            arParam(5) = GetDBParameterWithoutCMD("@FAcNo", System.Data.DbType.Double, FAcNo, ParameterDirection.Input)
            arParam(6) = GetDBParameterWithoutCMD("@TAcNo", System.Data.DbType.Double, TAcNo, ParameterDirection.Input)
            arParam(7) = GetDBParameterWithoutCMD("@CRDR ", System.Data.DbType.Int16, CRDR, ParameterDirection.Input)
            arParam(8) = GetDBParameterWithoutCMD("@TrnType", System.Data.DbType.Int16, TrnType, ParameterDirection.Input)
            arParam(9) = GetDBParameterWithoutCMD("@Curr", System.Data.DbType.String, Curr, ParameterDirection.Input)
            ' mWorkingDate is typed Object, so whatever the caller passes goes to the procedure as
            ' a DateTime parameter.
            arParam(10) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input)
            arParam(11) = GetDBParameterWithoutCMD("@mBranchCode", System.Data.DbType.Int16, mBranchCode, ParameterDirection.Input)
            arParam(12) = GetDBParameterWithoutCMD("@sForexDB", System.Data.DbType.String, mForexDB, ParameterDirection.Input)
            arParam(13) = GetDBParameterWithoutCMD("@pCustType", System.Data.DbType.Int16, pCustType, ParameterDirection.Input)
            arParam(14) = GetDBParameterWithoutCMD("@Terminal", System.Data.DbType.Int16, terminalid, ParameterDirection.Input)
            ' The last slot is a ReturnValue parameter, not an input, seeded with 0.
            arParam(15) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
            dt = OpenDataTableWithStoredProc("VSTL_REPLCTR", arParam, False, 0, True)
            pTitle = "LCTR(Large Cash Transactions Report)"
            ' The BankShortName and ReportEntityId app settings feed the header. A missing key
            ' comes back as Nothing and simply adds nothing to the concatenated text.
            pMsg = "Report Identifer : " & ConfigurationManager.AppSettings.Item("BankShortName") & "  : "
            ' Leaves before any layout is loaded. The Finally block still runs, and dt keeps the
            ' empty table for the caller.
            If Not dt.Rows.Count > 0 Then
                blndata = False
                Exit Function
            End If
            blndata = True
            ' The same rptsel value goes to the procedure as @rptsel and chooses the layout, so
            ' the columns the procedure returns and the layout bound to them are picked together.
            If rptsel = 1 Then
                If objLCTRReport.GetReport(ePrintAndReportList.LCTR, RptFileTypeEnum.Rpt, True) Then
                    objLCTRReport.m_Report.Database.Tables(0).SetDataSource(dt)
                    With objLCTRReport.m_Report.ReportDefinition
                        ' This Try swallows errors from the header assignments. If one named
                        ' object is missing from the layout, the assignments after it are skipped,
                        ' but the report is still returned bound to its data.
                        Try
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pTitle & "As On " & workingdate
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RIK"), TextObject).Text = pMsg & " From Date : " & FDate & "  TO Date : " & TDate
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("REID"), TextObject).Text = "Report Entity ID : " & ConfigurationManager.AppSettings.Item("ReportEntityId")
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate
                        Catch ex As Exception
                        End Try
                    End With
                End If
            Else
                ' The summary layout gets the same seven header fields. Its title text adds
                ' "Report" before "As On".
                If objLCTRReport.GetReport(ePrintAndReportList.LCTRSummery, RptFileTypeEnum.Rpt, True) Then
                    objLCTRReport.m_Report.Database.Tables(0).SetDataSource(dt)
                    Try
                        With objLCTRReport.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                            CType(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            CType(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pTitle & "Report As On " & workingdate
                            CType(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            CType(.Sections(0).ReportObjects("RIK"), TextObject).Text = pMsg & " From Date : " & FDate & "  TO Date : " & TDate
                            CType(.Sections(0).ReportObjects("REID"), TextObject).Text = "Report Entity ID : " & ConfigurationManager.AppSettings.Item("ReportEntityId")
                            CType(.Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            CType(.Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate
                        End With
                    Catch ex As Exception
                    End Try
                End If
            End If
            blndata = True
            ' The return value is evaluated before the Finally block runs, so setting
            ' objLCTRReport to Nothing there does not affect the ReportDocument the caller
            ' receives.
            Return objLCTRReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLCTRRep_SP", g_modName, True)
        Finally
            objLCTRReport = Nothing
            arParam = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports on StatementByEmailHistory between two working dates and two account numbers, both
    ''' ranges inclusive through BETWEEN. It returns per-account detail when blnSummary is False, or
    ''' one row per frequency otherwise. The same branch, frequency and status filters apply to both
    ''' queries.
    ''' </summary>
    Function GetStatementByEmailReport(ByRef blndata As Boolean, ByVal pFreq As Short, ByVal FDate As Date, ByVal TDate As Date, ByVal FAcNo As Double, ByVal TAcNo As Double, ByVal mWorkingDate As Object, _
                                       ByVal mBranchCode As Integer, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, _
                                       ByVal terminalid As Integer, ByVal blnSummary As Boolean, ByVal pReportType As Short) As ReportDocument
        Dim dt As DataTable = Nothing
        Dim strsql As String = ""
        Dim reportHO As New clsCallReport
        Try
            If Not blnSummary Then
                ' The users table is joined with a left outer join, so a history row whose
                ' operator code matches no user is kept with a null alphacode.
                strsql = "Select s.Auto,s.AcNo,s.StatementDate,s.Frequency,s.EmailSendDate,s.Oprator,s.EntryNode,s.EntryDate,s.Status,s.Remarks,u.alphacode,a.name,s.PDFCreated,s.Workingdate " & _
                                " From accounts a, StatementByEmailHistory s left outer join users u on s.Oprator=u.code " & _
                                " Where s.acno=a.acno and s.Workingdate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "' " & _
                                " and s.acno between " & FAcNo & " and " & TAcNo
                ' A branch code equal to HOBRANCHCODE or 0 means every branch and adds no filter.
                If ((mBranchCode <> HOBRANCHCODE) And (mBranchCode <> 0)) Then
                    strsql = strsql & " and a.branchcode=" & mBranchCode
                End If
                ' A frequency of 0 or below includes all frequencies.
                If pFreq > 0 Then
                    strsql = strsql & " and s.Frequency=" & pFreq
                End If
                ' With report type 1, only rows with status null or 0 are kept, and with type 2,
                ' only rows with any other status. Any other value adds no status filter.
                If pReportType = 1 Then
                    strsql = strsql & " and " & GetIsNullForSQL() & "(s.Status,0)=0 "
                ElseIf pReportType = 2 Then
                    strsql = strsql & " and " & GetIsNullForSQL() & "(s.Status,0)<>0 "
                End If
                strsql = strsql & " Order by s.acno"
            Else
                ' Valid counts every history row in the frequency group. Sent counts only rows
                ' with status null or 0, because the CASE yields null otherwise and COUNT skips
                ' nulls. Example: 10 rows with 7 at status 0 give valid 10 and sent 7. With report
                ' type 1, sent equals valid, and with type 2, sent is 0.
                strsql = "Select s.Frequency,count(s.AcNo) as valid,count(case when " & GetIsNullForSQL() & "(s.status,0)=0 then s.acno end) as sent" & _
                                " From StatementByEmailHistory s, accounts a " & _
                                " Where s.acno=a.acno and s.Workingdate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "' " & _
                                " and s.acno between " & FAcNo & " and " & TAcNo
                If ((mBranchCode <> HOBRANCHCODE) And (mBranchCode <> 0)) Then
                    strsql = strsql & " and a.branchcode=" & mBranchCode
                End If
                If pFreq > 0 Then
                    strsql = strsql & " and s.Frequency=" & pFreq
                End If
                If pReportType = 1 Then
                    strsql = strsql & " and " & GetIsNullForSQL() & "(s.Status,0)=0 "
                ElseIf pReportType = 2 Then
                    strsql = strsql & " and " & GetIsNullForSQL() & "(s.Status,0)<>0 "
                End If
                strsql = strsql & " Group by s.Frequency Order by s.Frequency"
            End If
            dt = OpenDataTable(strsql, "StatementByEmailHistory", True)
            ' On no rows the function returns Nothing with blndata False, and the Finally block
            ' still clears and disposes dt.
            If Not dt.Rows.Count > 0 Then
                blndata = False
                Exit Function
            End If
            blndata = True
            If Not blnSummary Then
                If reportHO.GetReport(ePrintAndReportList.StatEmailDet, RptFileTypeEnum.Rpt, True) Then
                    reportHO.m_Report.Database.Tables(0).SetDataSource(dt)
                    ' Header failures are swallowed as in GetLCTRRep_SP, and the detail title
                    ' repeats the account and date ranges used in the query.
                    With reportHO.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                        Try
                            CType(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            CType(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Statement by email details for accounts " & FAcNo & " to " & TAcNo & " From Date : " & FDate & "  TO Date : " & TDate
                            CType(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                    End With
                End If
            Else
                ' The summary layout is bound to the grouped Frequency, valid and sent columns
                ' instead of the detail columns.
                If reportHO.GetReport(ePrintAndReportList.EmailStatSummery, RptFileTypeEnum.Rpt, True) Then
                    reportHO.m_Report.Database.Tables(0).SetDataSource(dt)
                    With reportHO.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                        Try
                            CType(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            CType(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Statement by email summary for accounts " & FAcNo & " to " & TAcNo & " From Date : " & FDate & "  TO Date : " & TDate
                            CType(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                        Catch ex As Exception
                        End Try
                    End With
                End If
            End If
            blndata = True
            Return reportHO.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementByEmailReport", g_modName, True)
        Finally
            reportHO = Nothing
            ' Finally runs on every exit: after the return value is taken, on the empty-result
            ' exit, and when an exception is rethrown.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Nets each branch's outward clearing against its inward clearing from today's
    ''' dailytransactions. Outward is the sum of crdr 2 rows and inward the sum of crdr 5 rows, both
    ''' with status 0, and the gap falls into either Favouring or Against. Unlike the other report
    ''' methods, this one signals an empty result only by returning Nothing.
    ''' </summary>
    Function GetHOClearingView(ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument

        Dim StrClearing As String = ""
        Dim CashBreakup As String = ""
        Dim dtClearing As New DataTable
        Dim rptClearing As New clsCallReport

        Try

            ' The left outer joins keep branches with no transactions. The crdr and status
            ' conditions sit in the ON clause so they filter transactions, not branches, and
            ' IsNull turns a branch's null sum into 0. Example: outward 1000 and inward 600 give
            ' Favouring 400 and Against 0. Outward 300 and inward 500 give Favouring 0 and Against
            ' 200. Equal sums give 0 in both columns.
            StrClearing = " select a.Code as BranchCode,a.name Branchname,a.Outward,b.inward, " & _
          " case when Outward >= Inward then Outward-inward else 0 end as Favouring , " & _
           " case when Outward < Inward then inward- Outward else 0 end as Against  from " & _
          "(select b.Code,b.name, " & GetIsNullForSQL() & "(Sum(Amount),0)  as Outward " & _
           " from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code  and crdr = 2  and status = 0  group by Code,Name) a, " & _
          "(select b.Code,b.name, " & GetIsNullForSQL() & "(Sum(Amount),0)  as Inward from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code  and crdr = 5  and status = 0  group by Code,Name) b where a.code = b.code and a.code <> 9999 "

            ' Branch 9999 never appears as a row because the base query excludes it, and passing
            ' 9999 here lists every other branch.
            If mBranchCode <> 9999 Then
                StrClearing += " and a.code = " & mBranchCode
            End If

            dtClearing = OpenDataTable(StrClearing, dtClearing, "", True)

            ' Returns Nothing without loading a layout. The Finally block still disposes the
            ' table.
            If dtClearing.Rows.Count <= 0 Then
                Return Nothing
            End If

            If rptClearing.GetReport(ePrintAndReportList.BranchWiseClearingView, RptFileTypeEnum.Default, True) Then
                rptClearing.m_Report.Database.Tables(0).SetDataSource(dtClearing)
                Try

                    CType(rptClearing.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), TextObject).Text = gStrRepHeader
                    ' The MMM part of the date format follows the current culture's month
                    ' abbreviations.
                    CType(rptClearing.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), TextObject).Text = "Clearing View of Branches On " & WorkingDate.ToString("dd/MMM/yyyy")
                    CType(rptClearing.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), TextObject).Text = WorkingDate.ToString("dd/MMM/yyyy")
                    CType(rptClearing.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId.ToString

                Catch ex As Exception
                End Try
            End If

            Return rptClearing.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOClearingView", g_modName, True)
        Finally
            ' The cleanup runs after the return value has been taken, so the ReportDocument handed
            ' back keeps its own reference.
            If dtClearing IsNot Nothing Then
                dtClearing.Clear()
                dtClearing.Dispose()
                dtClearing = Nothing
            End If
            If rptClearing IsNot Nothing Then
                rptClearing = Nothing
            End If
        End Try

    End Function

End Class
