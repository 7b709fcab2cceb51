' Builds Crystal Reports documents for several bank MIS and loan reports, and returns the raw data
' tables some of those reports use. Each report method asks clsCallReport.GetReport for a report
' definition by numeric id. It then fills a DataTable through OpenDataTable and binds that table
' to the report's first database table. Finally it writes the bank header, title and user/terminal
' text into named text objects in PageHeaderArea1. The ByRef blnData flag tells the caller whether
' a report with data came back; a missing report definition or an empty result gives False and
' Nothing. Exceptions are passed to LANVOVEXError with the method name and g_modName, and its
' result is rethrown.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
	Inherits clsCommon

    ''' <summary>
    ''' Returns a one-page summary of non-fund business for the single date iForDate: counts and
    ''' amounts for guarantees, letters of credit, solvency certificates, demand drafts,
    ''' mail/telegraphic transfers and outgoing RTGS. Branch offices see their own branch and the
    ''' head office sees every branch.
    ''' </summary>
    Public Function GetNonFundBusiness(ByRef blnData As Boolean, ByVal iWorkingDate As Date, ByVal iForDate As Date, ByVal iReportTitle As String, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String
        Dim dtTmp As New DataTable
        Dim reportObj As New clsCallReport
        Dim strTable As String
        Try
            ' Report 13377 must load first; when GetReport returns False the function returns
            ' Nothing with blnData False, and no SQL is run.
            If reportObj.GetReport(13377, RptFileTypeEnum.CrystalReport, True) = True Then
                ' Remittance rows for the working date are joined to DailyTransactions; for any
                ' other date they are joined to the table GetTrnMonthTableName gives for that
                ' date.
                If iForDate = iWorkingDate Then
                    strTable = "DailyTransactions "
                Else
                    strTable = GetTrnMonthTableName(iForDate, True)
                End If
                ' Every branch of the union carries its own branchcode filter here, because the
                ' tables are queried independently.
                If mbranchcode <> HOBRANCHCODE Then
                    ' Each UNION ALL part is an aggregate with no GROUP BY, so it yields exactly
                    ' one row even when nothing matches, and isnull turns the empty sums into 0.
                    ' The result is therefore six rows in a fixed order. LC commission is derived
                    ' per row as amount times commissionper over 100; for example, 200000 at 1.5
                    ' gives 3000. DD and MT/TT join trnremitdetails to the transaction table on
                    ' auto and trndate and are told apart by SUBTRCODE. Solvency certificates and
                    ' RTGS report zero commission.
                    strSQL = "select 'Bank Gaurantee' as Particulars,count(*) as NoOfcases,isnull(sum(Amount),0) as Amount,isnull(sum(Commission),0) as Commission,isnull(sum(othercharges),0) as OtherCharges from guaranteeissue where issuedate = '" & GetDateStringForSQL(iForDate, False) & "' and branchcode = " & mbranchcode & " union all " & _
                            " select 'Letter of Credit' as Particulars,count(*) as NoofCases,isnull(sum(amount),0) as Amount,isnull(sum((amount*commissionper)/100),0) as Commission,isnull(sum(OtherCharges),0) as OtherCharges  from lcmaster where lcdate = '" & GetDateStringForSQL(iForDate, False) & "' and branchcode = " & mbranchcode & "  union all " & _
                            " select 'Solvency Certificate' as Particulars,count(*) as Noofcases,0 as Amount,0 as Commission,0 as Othercharges from solvencycertificate where certificatedate = '" & GetDateStringForSQL(iForDate, False) & "' and branchcode = " & mbranchcode & "  union all " & _
                            " select 'D.D' as Particulars,count(*) as NoofCases,isnull(sum(d.amount),0) as Amount,isnull(sum(commission),0) as Commission,isnull(sum(Exchange),0) as OtherCharges from trnremitdetails t," & strTable & "  d where SUBTRCODE = 'DD' and d.auto=t.auto and d.trndate=t.trndate and d.trndate = '" & GetDateStringForSQL(iForDate, False) & "' and d.branchcode = " & mbranchcode & "  union all " & _
                            " select 'M.T/T.T' as Particulars,count(*) as NoofCases,isnull(sum(d.amount),0) as Amount,isnull(sum(commission),0) as Commission,isnull(sum(Exchange),0) as OtherCharges from trnremitdetails t," & strTable & "  d where SUBTRCODE in ('MT','TT') and d.auto=t.auto and d.trndate=t.trndate and d.trndate = '" & GetDateStringForSQL(iForDate, False) & "' and d.branchcode = " & mbranchcode & "  union all " & _
                            " select 'R.T.G.S.' as particulars,count(*) as Noofcases,isnull(sum(TransAmount),0) as Amount,0 as Commission,0 as Othercharges from RTGSOutTransactions where trndate = '" & GetDateStringForSQL(iForDate, False) & "' and branchcode = " & mbranchcode
                Else
                    ' For the head office branch every line covers all branches.
                    strSQL = "select 'Bank Gaurantee' as Particulars,count(*) as NoOfcases,isnull(sum(Amount),0) as Amount,isnull(sum(Commission),0) as Commission,isnull(sum(othercharges),0) as OtherCharges from guaranteeissue where issuedate = '" & GetDateStringForSQL(iForDate, False) & "' union all " & _
                           " select 'Letter of Credit' as Particulars,count(*) as NoofCases,isnull(sum(amount),0) as Amount,isnull(sum((amount*commissionper)/100),0) as Commission,isnull(sum(OtherCharges),0) as OtherCharges  from lcmaster where lcdate = '" & GetDateStringForSQL(iForDate, False) & "' union all " & _
                           " select 'Solvency Certificate' as Particulars,count(*) as Noofcases,0 as Amount,0 as Commission,0 as Othercharges from solvencycertificate where certificatedate = '" & GetDateStringForSQL(iForDate, False) & "' union all " & _
                           " select 'D.D' as Particulars,count(*) as NoofCases,isnull(sum(d.amount),0) as Amount,isnull(sum(commission),0) as Commission,isnull(sum(Exchange),0) as OtherCharges from trnremitdetails t," & strTable & "  d where SUBTRCODE = 'DD' and d.auto=t.auto and d.trndate=t.trndate and d.trndate = '" & GetDateStringForSQL(iForDate, False) & "' union all " & _
                           " select 'M.T/T.T' as Particulars,count(*) as NoofCases,isnull(sum(d.amount),0) as Amount,isnull(sum(commission),0) as Commission,isnull(sum(Exchange),0) as OtherCharges from trnremitdetails t," & strTable & "  d where SUBTRCODE in ('MT','TT') and d.auto=t.auto and d.trndate=t.trndate and d.trndate = '" & GetDateStringForSQL(iForDate, False) & "' union all " & _
                           " select 'R.T.G.S.' as particulars,count(*) as Noofcases,isnull(sum(TransAmount),0) as Amount,0 as Commission,0 as Othercharges from RTGSOutTransactions where trndate = '" & GetDateStringForSQL(iForDate, False) & "'"
                End If
                Call AddToLog("GetAccountClgExpire", strSQL)
                ' The trailing True argument is passed on to OpenDataTable unchanged, as in every
                ' query in this class.
                dtTmp = OpenDataTable(strSQL, "", True)
                If dtTmp.Rows.Count = 0 Then blnData = False : Exit Function
                ' The report definition is expected to have its data table at index 0; the column
                ' aliases in the SQL must match its fields.
                reportObj.m_Report.Database.Tables(0).SetDataSource(dtTmp)
                ' Header text is set in its own Try, so a report layout without these text objects
                ' still returns the bound report instead of failing.
                Try
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = iReportTitle
                Catch ex As Exception

                End Try
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return reportObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNonFundBusiness", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces the TDS projection report (definition 10123, Excel file type) for an account number
    ''' range and deposit number range as of mDate. The rows come from dTDSProjection.GetReport
    ''' rather than from SQL built here. The printed title shows iWorkingDate, not mDate.
    ''' </summary>
    Public Function GetTDSProjectionReport(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDepNo As Short, ByVal mToDepNo As Short, ByVal mDate As Date, ByVal iWorkingDate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dtTmp As New DataTable
        Dim reportObj As New clsCallReport
        Dim objTDSProjection As New dTDSProjection
        Try
            If reportObj.GetReport(10123, RptFileTypeEnum.Excel, True) = True Then
                dtTmp = objTDSProjection.GetReport(mFromAcno, mToAcno, mFromDepNo, mToDepNo, mDate)
                ' An empty projection returns Nothing with blnData False before any header text is
                ' touched.
                If dtTmp.Rows.Count = 0 Then blnData = False : Return Nothing
                reportObj.m_Report.Database.Tables(0).SetDataSource(dtTmp)
                ' Unlike the other reports here, these header assignments are not wrapped in an
                ' inner Try. A missing text object therefore reaches the outer Catch and is
                ' rethrown.
                CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "TDS Projection Report From A/c " & mFromAcno & " To " & mToAcno & " As On Date : " & iWorkingDate
                ' The user line is the user id and terminal joined by a slash; user "U1" on
                ' terminal 4 prints "U1/4".
                CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return reportObj.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDSProjectionReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns Code and Name of every customer whose Code is above 500000, for use as the bank pick
    ''' list.
    ''' </summary>
    Public Function GetBankList() As DataTable
        Dim strSql As String
        Try


            strSql = " Select Code, Name From Customer Where Code > 500000 "
            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns balance and limit totals for borrower accounts. When iCode is 0 it returns one row
    ''' per account name across all customers whose ShortName is 'D'. Otherwise it returns one row
    ''' per account type name for the single customer iCode.
    ''' </summary>
    Public Function GetBankMISDataList(ByVal iCode As Long, ByVal iDate As Date) As DataTable
        Dim strSql As String
        Try
            If iCode = 0 Then
                ' Only account types with a nonzero BorroweracType and accounts whose status is
                ' not 9 are counted. The LEFT OUTER JOIN keeps accounts with no limit; only limits
                ' renewing on or after iDate are matched, and unmatched rows add NULL, which SUM
                ' ignores.
                strSql = " Select A.Name As Name, Sum(AM.ClearBalance) As ClearBalance, Sum(L.Amount) As LimitAmount " & _
                         " From Accounts A, AccountType AT, AccountMaster AM " & _
                         " Left Outer Join LimitAccount L On AM.AcNo = L.AcNo And RenewalDate >= '" & GetDateStringForSQL(iDate, False) & "'" & _
                         " Where A.AcNo = AM.AcNo And A.Status <> 9 " & _
                         " And A.CustomerNumber In (Select Code From Customer Where ShortName = 'D' ) " & _
                         " And AT.Code = A.AcType And AT.CurrencyCode = A.CurrencyCode " & _
                         " And AT.BorroweracType <> 0 " & _
                         " Group By Name "
            Else
                ' Grouping by AccountName folds all of the customer's accounts of the same type
                ' into one line.
                strSql = " Select AT.AccountName As Name, Sum(AM.ClearBalance) As ClearBalance, Sum(L.Amount) As LimitAmount " & _
                         " From Accounts A, AccountType AT, AccountMaster AM " & _
                         " Left Outer Join LimitAccount L On AM.AcNo = L.AcNo And RenewalDate >= '" & GetDateStringForSQL(iDate, False) & "'" & _
                         " Where A.AcNo = AM.AcNo And A.Status <> 9 " & _
                         " And A.CustomerNumber = " & iCode & _
                         " And AT.Code = A.AcType And AT.CurrencyCode = A.CurrencyCode " & _
                         " And AT.BorroweracType <> 0 " & _
                         " Group By AccountName "
            End If
            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankMISDataList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the same two queries as GetBankMISDataList in report 13380 and returns the report
    ''' rather than the table.
    ''' </summary>
    Public Function GetBankMISDataRegister(ByRef blndata As Boolean, ByVal iCode As Long, ByVal iDate As Date, ByVal iBankName As String, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mCurrencyCode As String = "", Optional ByVal repTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtTmp As New DataTable
        Dim reportObj As New clsCallReport
        Dim strSql As String = ""
        Try
            If reportObj.GetReport(13380, RptFileTypeEnum.CrystalReport, True) = True Then
                If iCode = 0 Then
                    strSql = " Select A.Name As Name, Sum(AM.ClearBalance) As ClearBalance, Sum(L.Amount) As LimitAmount " & _
                             " From Accounts A, AccountType AT, AccountMaster AM " & _
                             " Left Outer Join LimitAccount L On AM.AcNo = L.AcNo And RenewalDate >= '" & GetDateStringForSQL(iDate, False) & "'" & _
                             " Where A.AcNo = AM.AcNo And A.Status <> 9 " & _
                             " And A.CustomerNumber In (Select Code From Customer Where ShortName = 'D' ) " & _
                             " And AT.Code = A.AcType And AT.CurrencyCode = A.CurrencyCode " & _
                             " And AT.BorroweracType <> 0 " & _
                             " Group By Name "
                Else
                    strSql = " Select AT.AccountName As Name, Sum(AM.ClearBalance) As ClearBalance, Sum(L.Amount) As LimitAmount " & _
                             " From Accounts A, AccountType AT, AccountMaster AM " & _
                             " Left Outer Join LimitAccount L On AM.AcNo = L.AcNo And RenewalDate >= '" & GetDateStringForSQL(iDate, False) & "'" & _
                             " Where A.AcNo = AM.AcNo And A.Status <> 9 " & _
                             " And A.CustomerNumber = " & iCode & _
                             " And AT.Code = A.AcType And AT.CurrencyCode = A.CurrencyCode " & _
                             " And AT.BorroweracType <> 0 " & _
                             " Group By AccountName "
                End If
                AddToLog("GetSweepRegister", CStr(strSql))
                dtTmp = OpenDataTable(CStr(strSql), "", True)
                ' Nothing is returned, with blndata False, when the query yields no rows; the
                ' report stays unbound.
                If dtTmp.Rows.Count <= 0 Then blndata = False : Return Nothing
                reportObj.m_Report.Database.Tables(0).SetDataSource(dtTmp)
                Try
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' With iCode 0 the title reads " MIS Register For  All Bank". Any other code
                    ' prints " MIS Register For  For " followed by iBankName.
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " MIS Register For " & IIf(iCode = 0, " All Bank", " For " & iBankName)
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception

                End Try
                blndata = True
                Return reportObj.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSweepRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists repayment schedule instalments together with the CFA drawal each one belongs to, for
    ''' an account number range and optionally one demand note. Unlike the other reports, the query
    ''' runs before the report definition is loaded, so an empty result returns without loading
    ''' report 13381.
    ''' </summary>
    Public Function GetDrawalWiseRePaymentSchedule(ByRef blnData As Boolean, ByVal iAdvanceBorror As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal iDemandNoteNo As String, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL, strCondi As String
        Dim reportObj As New clsCallReport
        strCondi = String.Empty
        Try
            ' iAdvanceBorror 1 keeps account types with a nonzero BorrowerAcType. A value of 2
            ' keeps types with IsBorrowerType = 1. Any other value adds no type filter.
            If iAdvanceBorror = 1 Then
                strCondi = " And " & GetIsNullForSQL() & "(AT.BorrowerAcType,0) <> 0 "
            ElseIf iAdvanceBorror = 2 Then
                strCondi = " And " & GetIsNullForSQL() & "(AT.IsBorrowerType,0) = 1 "
            End If
            ' With iAdvanceBorror = 2 the schedule account and the range are matched on
            ' C.BorrowerAcNo, otherwise on C.AcNo. Each instalment is tied to its drawal through
            ' C.TrnAuto = L.IntAppAmt. Extended prints 'Yes' only when L.Extended is 1, with null
            ' counted as 0. Both overdue columns are fixed at 0.
            strSQL = " Select AP.OldAcNo, AT.AccountName As AccountType, A.Name As AccountName, A.AcNo, A.EefcaPer, L.InstalmentDate, L.Amount, " & _
                " L.PaymentDate, C.DrawalNo, C.DemandNoteNo, C.TrnDate, C.TrnAuto, C.TrnAmount, L.SerialNo, Case When " & _
                GetIsNullForSQL() & "(L.Extended,0) = 1 Then 'Yes' Else 'No' End Extended, " & _
                " 0 As OverDueAmount, 0 As OverDueInterset " & _
                " From CfaTransactions C, LoanRepaymentsSchedule L , Accounts A, AccountType AT, AccountMapping AP " & _
                " Where A.AcNo = L.AcNo And A.AcType = AT.Code And L.AcNo = " & IIf(iAdvanceBorror = 2, "C.BorrowerAcNo", "C.AcNo") & _
                " And A.AcNo = AP.AcNo " & " And C.TrnAuto = L.IntAppAmt " & _
                " And " & IIf(iAdvanceBorror = 2, "C.BorrowerAcNo", "C.AcNo") & " Between " & mFromAcno & " And " & mToAcno & " " & strCondi
            ' An empty demand note number means no demand note filter; otherwise single quotes are
            ' doubled so the value stays one SQL string literal.
            If iDemandNoteNo <> "" Then
                strSQL = strSQL & " And C.DemandNoteNo = '" & Replace(iDemandNoteNo, "'", "''") & "'"
            End If
            Dim dtTmp As DataTable
            dtTmp = OpenDataTable(CStr(strSQL), dtTmp, "", True)
            If dtTmp.Rows.Count <= 0 Then blnData = False : Return Nothing
            ' The report is only loaded after rows are known to exist; its header text is again
            ' set in its own Try.
            If reportObj.GetReport(13381, RptFileTypeEnum.CrystalReport, True) = True Then
                reportObj.m_Report.Database.Tables(0).SetDataSource(dtTmp)
                Try
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Drawal Wise Repayment Schedule From AcNo " & mFromAcno & " And " & mToAcno
                    CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & mUserId & " / " & mTerminalId
                Catch ex As Exception

                End Try
                blnData = True
                dtTmp = Nothing
                GetDrawalWiseRePaymentSchedule = reportObj.m_Report
                reportObj = Nothing
                Exit Function
            Else
                GetDrawalWiseRePaymentSchedule = Nothing
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDrawalWiseRePaymentSchedule", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists authorised loan transactions (base type 5) for an account type range and an employee
    ''' id range over a date range. A guarantor column is filled in after the query from the surety
    ''' tables.
    ''' </summary>
    Public Function GetLoanTransactionList(ByRef blnData As Boolean, ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal empFromCode As Integer, ByVal empToCode As Integer, ByVal acOpenFromDate As Date, ByVal acOpenToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal reportFor As Short = 2) As ReportDocument
        Dim strSQL As New StringBuilder
        Dim dtTmp As New DataTable
        Dim reportObj As New clsCallReport
        Dim strTable As String = ""
        Dim isNull As String = GetIsNullForSQL()

        Try


            If reportObj.GetReport(13396, RptFileTypeEnum.CrystalReport, True) = True Then
                ' The source table follows the date range. A single day equal to the working date
                ' reads DailyTransactions. A range inside one calendar month that does not start
                ' on the working date reads that month's table. A range crossing months or years
                ' reads MonthlyTrnView. For example, 3 Jan to 25 Jan of one year reads January's
                ' table, and 28 Jan to 2 Feb reads MonthlyTrnView.
                If acOpenFromDate = acOpenToDate And acOpenFromDate = mworkingdate Then
                    strTable = "DailyTransactions"
                End If
                If acOpenFromDate <> mworkingdate And acOpenFromDate.Month = acOpenToDate.Month And acOpenFromDate.Year = acOpenToDate.Year Then
                    strTable = GetTrnMonthTableName(acOpenFromDate, True)
                End If
                If acOpenFromDate.Month <> acOpenToDate.Month Or acOpenFromDate.Year <> acOpenToDate.Year Then
                    strTable = "MonthlyTrnView"
                End If
                ' Silent interest comes from the OverDueHistory snapshot P when that value is
                ' nonzero, and from accountmaster otherwise. Gurrantor starts as an empty string
                ' and is filled by the loop below.
                strSQL.Append(" select m.acno,ac.accountname,ac.code,a.openingdate,m.trndate,m.amount,c.name,c.empid,'Loan' TranType,0 credit,m.particulars,am.clearbalance,case when " & isNull & "(p.Silentinterest,0)=0 then am.Silentinterest else p.Silentinterest end as silentinterest,instalmentamount,'' Gurrantor ")
                strSQL.Append(" from Customer C,accounts a ,accountmaster am,accounttype ac," & strTable & " m,")

                strSQL.Append(" loandetails l Left Outer Join (select Acno, " & isNull & "(O.DueSilentInterest,0) -  " & isNull & "(O.RecSilentInterest,0) As Silentinterest  ")
                ' Each account's snapshot is its earliest OverDueHistory date on or after
                ' acOpenToDate. Accounts with no row from that date on get no P match.
                strSQL.Append(" From OverDueHistory O Where O.TrnDate = (Select Min(O2.TrnDate) From OverDueHistory O2 Where O2.AcNo = O.AcNo And O2.TrnDate >= '" & GetDateStringForSQL(acOpenToDate, False) & "' ) ) P On P.AcNo = l.AcNo ")
                strSQL.Append(" where c.empid between " & empFromCode & " and " & empToCode)
                strSQL.Append(" and a.basetype=" & 5 & " and a.actype between " & fromAcType & " and " & toAcType)
                ' Closed accounts (status 9) still appear when they were closed on or after
                ' acOpenFromDate.
                strSQL.Append(" and c.code = a.customernumber and l.acno =a.acno and (a.status <> 9 or (a.status =9 and a.closingdate >='" & GetDateStringForSQL(acOpenFromDate, False) & "')) ")
                ' Only transactions with status 0 that are authorised are listed.
                strSQL.Append(" and a.acno = m.acno and a.acno = am.acno and a.basetype = ac.basetype and a.actype = ac.code and m.status =0 and m.authorised=1 ")
                ' reportFor 1 keeps only the transaction dated on each account's opening date, for
                ' accounts opened within the range. The default 2 keeps every transaction dated
                ' within the range. Any other value adds no date filter.
                Select Case reportFor
                    Case 1
                        strSQL.Append(" and m.trndate = a.openingdate ")
                        strSQL.Append(" and a.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "' ")
                    Case 2
                        strSQL.Append(" and m.trndate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "' ")
                End Select
                dtTmp = OpenDataTable(strSQL.ToString, "", True)
                AddToLog("GetLoanTransactionList", strSQL.ToString())

                Dim strSailingPerson As String = ""
                Dim dtSailingPerson As New DataTable
                Dim rowsSailingPerson As DataRow()
                Dim acNumber As Long
                Dim row As DataRow
                Dim strSP As String = ""
                ' Fetches every surety name for loan accounts in the account type range, matching
                ' surety and loan on branch. It is fetched once for the whole report instead of
                ' once per account.
                strSP = " select sa.acno,c1.Name from accounts a inner join loandetails l on a.acno = l.acno and a.actype between " & fromAcType & " and " & toAcType & " inner join SuretyAccount sa on sa.Acno = l.Acno and sa.BranchCode = l.branchcode " & _
                        " inner join SuretyMaster sm on sm.auto = sa.SuretyCode  " & _
                        " inner join customer c1 on c1.code = sm.CustNo  order by sa.acno "

                dtSailingPerson = OpenDataTable(strSP, "", True)
                If Not IsNothing(dtTmp) Then
                    If dtTmp.Rows.Count > 0 Then
                        If Not IsNothing(dtSailingPerson) Then
                            If dtSailingPerson.Rows.Count > 0 Then
                                ' acNumber starts at 0 and changes only when the acno differs from
                                ' the previous row. So only the first row of each consecutive run
                                ' of the same account gets the guarantor names; later rows of that
                                ' run keep the empty string.
                                For Each row In dtTmp.Rows
                                    If acNumber <> row.Item("acno") Then
                                        strSailingPerson = ""
                                        acNumber = row.Item("acno")
                                        ' DataTable.Select filters the already loaded surety rows
                                        ' in memory by account number.
                                        rowsSailingPerson = dtSailingPerson.Select("acno=" & acNumber)
                                        If rowsSailingPerson.Length > 0 Then
                                            For index As Int16 = 0 To rowsSailingPerson.Length - 1
                                                ' Names are joined with a line feed after each one;
                                                ' an account with two sureties gets two names, each
                                                ' followed by Chr(10), so the report can show them
                                                ' on separate lines.
                                                strSailingPerson = strSailingPerson & rowsSailingPerson(index).Item("Name") & "" & Chr(10)
                                            Next
                                            row.Item("Gurrantor") = strSailingPerson
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If


            Else
                Return Nothing
            End If
            ' An empty result returns Nothing with blnData False; the header text is only set once
            ' rows are known to exist.
            If dtTmp.Rows.Count = 0 Then blnData = False : Return Nothing
            CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' The title prints both dates as dd/MM/yyyy regardless of the machine's culture
            ' settings.
            CType(reportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Loan Tranasction List For " & acOpenFromDate.ToString("dd/MM/yyyy") & " to " & acOpenToDate.ToString("dd/MM/yyyy")
            reportObj.m_Report.Database.Tables(0).SetDataSource(dtTmp)
            blnData = True
            Return reportObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanTransactionList", g_modName, True)
        End Try
    End Function


End Class
