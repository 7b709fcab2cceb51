' Builds Crystal Reports documents for the society from SQL text: a loan statement that combines
' account details, repayment schedules and posted loan transactions, and an expenditure register
' of profit-and-loss sub-head postings. Each report method concatenates its filters into SQL,
' fills DataTables through OpenDataTable, asks clsCallReport to load a report by numeric id, binds
' the tables to the main report and named subreports, and then writes header text objects. A
' method returns Nothing when its first query finds no rows, and sets the ByRef blnData flag to
' True only after a report has been loaded and bound. Any exception is wrapped by LANVOVEXError
' with the method name and g_modName, then rethrown. Two small wrappers pass a statement to
' ExecuteQuery and a DataTable to UpdateDataTable.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsSociety
    Inherits clsCommon

#Region "Credit/Debit Banker's Statement"

    ''' <summary>
    ''' Returns the loan statement report for a range of account numbers. When mReportOption is 1,
    ''' only the account range filters the rows; any other value also applies the customer range.
    ''' When mClose is False, accounts with status 9 are excluded from all three queries. The date
    ''' range applies only to the transaction query, so the other two cover every schedule row and
    ''' account detail for the selected accounts. If no report is produced, blnData is left as the
    ''' caller passed it.
    ''' </summary>
    Public Function GetDCBLoanPaymentStatement(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mFromCustNo As Long, ByVal mToCustNo As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal BranchCode As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mReportOption As Integer, ByVal mClose As Boolean) As ReportDocument

        Dim mReport As New clsCallReport
        Dim dset As DataSet
        Dim mQry As String
        Dim dt1 As New DataTable
        Dim dt2 As New DataTable
        Dim dt3 As New DataTable
        Dim mSelection As String
        Dim strAccountLimitNumber As String
        Dim mLTaxAccountFormat As String, mLPercAccountFormat As String, strAccountMasterNumber As String

        Dim mGLcode As Integer

        ' Culture name of the current UI thread, used to pick the language-specific description
        ' rows from the lookup tables joined below.
        Dim mLangId As String = ""
        Dim objcultureInfo As Globalization.CultureInfo
        objcultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        mLangId = objcultureInfo.TextInfo.CultureName

        Try

            ' Main report rows: each account joined to its customer, loan, limit, interest-rate
            ' and lookup tables. Left outer joins keep an account even when a lookup row is
            ' missing, and those columns then come back null. Only rows with Authorised = 0 are
            ' selected, and the rate columns come only from intratemaster rows with ratetype 2. An
            ' account with several limits yields several rows, ordered by account and then by
            ' limit number.
            mQry = "Select distinct T.AccountName as LoanHead, C.Code as CustNo, A.Acno, A.acno as AcNo1,  T.AlphaCode, " & _
                    "C.Name, C.MemberNo, C.NoOfShares, C.sex, C.ResAddress1, C.ResAddress2, C.ResAddress3, " & _
                    " C.ResCity, C.ResPin, L.LastDisbDate, R.Rate1, R.Rate2, R.Rate3, " & _
                    " R.Rate4,  R.Rate5, O.Descr as Occupation,  p.Descr as Purpose, ct.Descr as Category," & _
                    " NPA.Descr as NPAStatus, AM.NPADate, L.NumberOfInst, " & _
                    " L.InstalmentAmount, L.InstallmentType, LMT.DrawingPower," & _
                    "LMT.SanctionDate, LMT.DocumentDate, " & _
                    " I.descr as Industry , ps.Descr as SubPurpose,lmt.LimitNumber" & _
                    " From Accounts A left outer join " & _
                    " Accountmaster am on am.acno = a.acno left outer join Accountcodes ac on ac.acno = a.acno left " & _
                    " outer join Customer C on A.CustomerNumber = C.Code left outer join AccountType T on A.AcType = " & _
                    " T.Code left outer join Occupation O on c.Occupation = O.code and o.langid ='" & mLangId & "'" & _
                    " left outer join  Purpose P on AC.Purpose = p.code and p.langid ='" & mLangId & "'" & _
                    " left outer join Category CT on c.Category = " & _
                    " CT.Code and ct.langid ='" & mLangId & "'" & _
                    " left outer join intratemaster R on a.acno = r.acno " & _
                    " and r.ratetype =2 " & _
                    " left outer join NPA NPA on AM.NPACode = NPA.Code" & _
                    " left outer join LoanDetails L on a.acno = l.acno " & _
                    " left outer join LimitAccount LMT on a.acno = LMT.acno" & _
                    " left outer join Industry I on ac.Industry = " & _
                    " I.code and i.langid ='" & mLangId & "'" & _
                    " left outer join subPurpose ps on Ac.SubPurpose = ps.code and" & _
                    " ps.langid ='" & mLangId & "' Where A.Authorised = 0 "

            ' The same filter block is repeated for each query so that all datasets cover the same
            ' accounts; when you change one copy, change the others to match.
            If mReportOption = 1 Then
                mQry = mQry & " And A.Acno between " & mFromNo & " and " & mToNo & ""
            Else
                mQry = mQry & " And A.CustomerNumber between " & mFromCustNo & " and " & mToCustNo & " and A.Acno between " & mFromNo & " and " & mToNo & ""
            End If
            ' GetIsNullForSQL supplies the database's null-replacement function name, so a null
            ' status counts as 0 and the account is kept.
            If mClose = False Then
                mQry = mQry & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If
            mQry = mQry & " order by a.acno,lmt.limitnumber"

            dt1 = OpenDataTable(mQry, "", True)

            ' With no accounts there is nothing to print, so the remaining queries and the report
            ' load are skipped and blnData stays unchanged.
            If dt1.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' Instalment schedule for the first subreport, with each row one schedule line and
            ' nulls turned to 0. BalanceOfPrinciple and BalanceOfInterest are per-account totals
            ' from correlated subqueries, so every line of an account repeats the same sums. For
            ' example, lines with principal break-ups of 500 and 300 both show 800.
            mQry = "Select L.Acno,L.instalmentDate As DueDate,L.PaymentDate As RecoveryDate, " & _
                    GetIsNullForSQL() & "(L.BalancePrincipal,0)  As PrincipleDue, " & _
                    GetIsNullForSQL() & "(L.PrincipleRecv,0) As PrincipleRecover, " & _
                    GetIsNullForSQL() & "((Select  Sum(PrincipleBreakUp) from LoanRepaymentsSchedule where acno = L.acno ),0) AS BalanceOfPrinciple, " & _
                    GetIsNullForSQL() & "(L.Interest,0)  As InterestDue, " & _
                    GetIsNullForSQL() & "(L.InterestRecv,0) As InterestRecover, " & _
                    GetIsNullForSQL() & "((Select  Sum(Interest)" & _
                    " From LoanRepaymentsSchedule where acno = L.acno ),0) AS BalanceOfInterest" & _
                    " From LoanRepaymentsSchedule L, " & _
                    " Accounts A " & _
                    " Where L.Acno = A.Acno "

            If mReportOption = 1 Then
                mQry = mQry & " And A.Acno between " & mFromNo & " and " & mToNo & ""
            Else
                mQry = mQry & " And A.CustomerNumber between " & mFromCustNo & " and " & mToCustNo & " and A.Acno between " & mFromNo & " and " & mToNo & ""
            End If
            If mClose = False Then
                mQry = mQry & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If

            dt3 = OpenDataTable(mQry, "", True)

            ' Posted loan transactions for the second subreport, taken from the monthly and daily
            ' transaction tables and merged with UNION ALL, so a row present in both tables
            ' appears twice. Only rows with Status 0, Authorised 1, CrDr 1 or 3 and a date inside
            ' the inclusive range are kept. The inner joins drop any transaction that has no
            ' matching balance or trnloandetails row for the same account and date.
            mQry = "Select a.customernumber , d.TrnDate , d.Acno, d.CrDr, " & _
                         "d.Amount, d.VoucherType, t.recPrinciple, t.RecInterest, " & _
                         " t.RecPenal, t.RecCharges ,b.OpeningBalance,d.acno as ACN" & _
                         " from Accounts a, monthlyTransactions D, " & _
                         "balances b,  trnloandetails t Where a.acno = d.acno and b.acno = d.acno and b.trndate = d.trndate and" & _
                         " t.dailyauto = d.auto  and t.acno = d.acno and t.trndate = d.trndate and d.Status = 0" & _
                         " And d.Authorised = 1 and crdr in (1,3)" & _
                         " and " & _
                         " d.TrnDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' "
            If mReportOption = 1 Then
                mQry = mQry & " And A.Acno between " & mFromNo & " and " & mToNo & ""
            Else
                mQry = mQry & " And A.CustomerNumber between " & mFromCustNo & " and " & mToCustNo & " and A.Acno between " & mFromNo & " and " & mToNo & ""
            End If
            If mClose = False Then
                mQry = mQry & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If
            ' The filter text is appended again for the daily half because each side of the UNION
            ' needs its own WHERE conditions.
            mQry = mQry & " union all" & _
                         " Select a.customernumber , d.TrnDate , d.Acno, d.CrDr, d.Amount, d.VoucherType, t.recPrinciple, " & _
                         " t.RecInterest, t.RecPenal, t.RecCharges ,b.OpeningBalance,d.acno as ACN" & _
                         " from accounts a, dailyTransactions D " & _
                         " , balances b, trnloandetails t Where a.acno = d.acno and b.acno = d.acno and b.trndate = d.trndate and " & _
                         " t.dailyauto  = d.auto and t.acno = d.acno and t.trndate = d.trndate and d.Status = 0" & _
                         " And d.Authorised = 1 " & _
                         " and crdr in (1,3)  " & _
                         " and d.TrnDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  "
            If mReportOption = 1 Then
                mQry = mQry & " And A.Acno between " & mFromNo & " and " & mToNo & ""
            Else
                mQry = mQry & " And A.CustomerNumber between " & mFromCustNo & " and " & mToCustNo & " and A.Acno between " & mFromNo & " and " & mToNo & ""
            End If
            If mClose = False Then
                mQry = mQry & " And " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If
            dt2 = OpenDataTable(mQry, "", True)

            If dt1.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' Report 11060 is loaded through clsCallReport. If it cannot be loaded, the function
            ' falls through and returns Nothing with blnData unchanged.
            If mReport.GetReport(11060, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal, True) Then


                ' The main table receives the account rows, and the subreports rptLoanTrn and
                ' rptLoanTrn2 receive the schedule and transaction tables. These names must match
                ' the subreports defined in the report file.
                mReport.m_Report.Database.Tables(0).SetDataSource(dt1)
                mReport.m_Report.Subreports("rptLoanTrn").Database.Tables(0).SetDataSource(dt3)
                mReport.m_Report.Subreports("rptLoanTrn2").Database.Tables(0).SetDataSource(dt2)


                ' Header text objects are looked up by name and cast to TextObject. A missing or
                ' differently typed object raises an exception, which the catch below wraps. The
                ' title shows the working date rather than the from and to dates.
                DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Surety Register For Loan As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer No Between " & mFromNo & " - " & mToNo

                GetDCBLoanPaymentStatement = mReport.m_Report
                blnData = True

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBLoanPaymentStatement", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Runs the caller's SQL text unchanged through ExecuteQuery, passing True and 180 as its
    ''' remaining arguments. Errors are wrapped and rethrown.
    ''' </summary>
    Public Function CreateTableFromQuery(ByVal mStr As String)

        Try

            ExecuteQuery(mStr, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTableFromQuery", g_modName, True)

        End Try

    End Function
    ''' <summary>
    ''' Returns whatever UpdateDataTable reports for the given table. Failures are wrapped and
    ''' rethrown rather than returned as False.
    ''' </summary>
    Public Function UpdateData(ByVal dt As DataTable) As Boolean
        Try

            UpdateData = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateData", g_modName, True)

        End Try


    End Function

#Region "Expenditure Register for Bank"

    ''' <summary>
    ''' Returns the expenditure register for profit-and-loss heads from mFromNo to mToNo, with
    ''' transactions dated from mFromDate to mToDate inclusive. An mReportOption of 0 selects report
    ''' layout 11061 and any other value selects 11062. Both layouts receive the same table and
    ''' header text.
    ''' </summary>
    Public Function GetExpenditureRegister(ByRef blnData As Boolean, ByVal mFromNo As Double, ByVal mToNo As Double, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mReportOption As Integer) As ReportDocument

        Dim mReport As New clsCallReport
        Dim mQry As String
        Dim dt As New DataTable
        Dim mTable As String, mOrderBy As String, strAccountTypeFormat As String, strAccountLimitNumber As String
        Dim mLTaxAccountFormat As String, mLPercAccountFormat As String, mGLcode As Integer, strAccountMasterNumber As String


        Try

            ' Rows come from plheadmapping joined to the monthly and daily transactions through
            ' the sub-head account, with UNION ALL combining the two sources. Amount is negated,
            ' so a posted value of -250 shows as 250. Only authorised, status-0 rows with type
            ' below 26 and CrDr 4, 5 or 6 are taken. DISTINCT applies within each half only, and
            ' the final ORDER BY sorts the combined result by head account.
            mQry = "select distinct a.PLSubHeadAc as PLSubHeadAc, a.PLSubHeadname,a.PLHeadAc as PLHeadAc," & _
                    "a.PLHeadName,  -b.Amount as Amount,c.Name,b.Trndate from plheadmapping a,MonthlyTransactions b," & _
                    "Accounts c  Where b.acno = a.plsubheadac And b.acno = c.acno And b.type < 26 And b.Authorised = 1 And  b.Status = 0 and b.crdr in (4,5,6) " & _
                     " and b.trndate Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" & _
                     " and a.PlHeadAc between " & mFromNo & " and " & mToNo & _
                     " union all " & _
                     "select distinct a.PLSubHeadAc as PLSubHeadAc, a.PLSubHeadname,a.PLHeadAc as PLHeadAc, " & _
                    "a.PLHeadName, -b.Amount as Amount,c.Name,b.Trndate from plheadmapping a, DailyTransactions b, " & _
                    " Accounts c Where b.acno = a.plsubheadac And b.acno = c.acno And b.type < 26 And b.Authorised = 1 " & _
                    " And b.Status = 0 and b.crdr in (4,5,6) and b.trndate Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" & _
                    " and a.PlHeadAc between " & mFromNo & " and " & mToNo & " order by a.PLHeadAc "


            dt = OpenDataTable(mQry, "", True)

            ' An empty result returns Nothing before any report is loaded, leaving blnData
            ' unchanged.
            If dt.Rows.Count <= 0 Then
                Return Nothing
            End If
            If mReportOption = 0 Then
                If mReport.GetReport(11061, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal, True) Then

                    mReport.m_Report.Database.Tables(0).SetDataSource(dt)

                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expenditure Register From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expense Head Between " & mFromNo & " - " & mToNo

                    GetExpenditureRegister = mReport.m_Report
                    blnData = True

                End If
            Else
                ' This branch binds and labels the report exactly as the 11061 branch does, so any
                ' change to one branch must be copied to the other.
                If mReport.GetReport(11062, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal, True) Then

                    mReport.m_Report.Database.Tables(0).SetDataSource(dt)

                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expenditure Register From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    DirectCast(mReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Expense Head Between " & mFromNo & " - " & mToNo

                    GetExpenditureRegister = mReport.m_Report
                    blnData = True

                End If
            End If

        Catch ex As Exception
            ' Errors from the query or from report binding are wrapped with this method's name and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetExpenditureRegister", g_modName, True)
        End Try

    End Function

#End Region

End Class
