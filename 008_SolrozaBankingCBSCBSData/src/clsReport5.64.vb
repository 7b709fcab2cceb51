' Builds filled Crystal Reports documents for loan and cash-credit registers. Each public function
' follows the same path: it loads a numbered report template through clsCallReport.GetReport,
' builds a SQL string from the caller's filters, reads the rows with OpenDataTable, binds them to
' the report's first table and writes the header text objects. The ByRef flag tells the caller
' whether rows were found; an empty result returns Nothing with the flag False. Failures while
' setting header text are swallowed so the report still returns, while any other exception is
' wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Drawing.Printing

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Lists cash-credit accounts whose limit renewal date falls in the given period, filtered to
    ''' an account-number range; mBranchCode and mWorkingDate are accepted but not read here.
    ''' </summary>
    Public Function GetCashCreditIndividualMonth(ByRef blndata As Boolean, ByVal stAcno As Double, ByVal EnAcno As Double, _
                                                        ByVal mfromDate As Date, ByVal mtoDate As Date, _
                                                        ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim SqlStr As String
        Dim dsRepPrintGrn As New DataTable
        Dim rptObj As New clsCallReport   ' Object Created 
        Try
            ' The SQL is only built once the template loads; otherwise the function returns
            ' Nothing and leaves blndata at whatever value the caller passed in.
            If rptObj.GetReport(13404, RptFileTypeEnum.Memory, True) Then

                ' Rows need a matching LimitAccount, AccountMaster and AccountType row, since
                ' these are inner joins. Both status tests wrap the column in isnull(…,0), so a
                ' NULL status is kept and only status 9 is dropped. The account type must also
                ' match on currency code as well as code.
                SqlStr = " SElect a.BranchCode,at.AlphaCode as AcType , a.Acno,a.Name,b.Amount as LimitAmount, " & _
                        " c.ClearBalance as Balance,b.RenewalDate as DueDate " & _
                        " from accounts a,LimitAccount b ,AccountMaster c,AccountType at " & _
                        " where a.Actype = at.Code and a.CurrencyCode = at.CurrencyCode  " & _
                        " and (a.Acno = b.AcNo And isnull(a.Status, 0) <> 9) " & _
                        " and isnull(b.Status,0) <> 9 and a.Acno = c.AcNo  and a.BaseType = 4 and " & _
                        " a.Acno between " & stAcno & " and " & EnAcno & _
                        " and b.RenewalDate Between '" & GetDateStringForSQL(mfromDate, False) & "' and '" & GetDateStringForSQL(mtoDate, False) & "'" & _
                        " Order by a.Acno "
               
            Else
                ' Nothing is assigned to the return value on this path, so the caller receives
                ' Nothing.
                Exit Function
            End If
            ' SqlStr is assigned only inside the success branch above, so reaching this line
            ' guarantees it holds the built query.
            dsRepPrintGrn = OpenDataTable(SqlStr.ToString, "", True)
            AddToLog("GetCashCreditIndividualMonth", SqlStr.ToString)
            ' No rows is treated as a normal outcome and not as an error: the flag is cleared and
            ' no report is returned.
            If dsRepPrintGrn.Rows.Count <= 0 Then blndata = False : GetCashCreditIndividualMonth = Nothing : Exit Function

            ' Binds the rows to the template's first database table, so the query's column names
            ' must match the fields the template expects.
            rptObj.m_Report.Database.Tables(0).SetDataSource(dsRepPrintGrn)

            ' Header text objects are looked up by name in the first section of PageHeaderArea1.
            ' If a template lacks one of these names, the cast or lookup throws and is ignored
            ' here, leaving the remaining headers unset.
            Try
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Statement showing the unrenewed Cash Credit Account of individual for the From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid

            Catch ex As Exception
            End Try

            ' The flag is set True only after data binding succeeds, so True always comes with a
            ' non-Nothing report.
            blndata = True
            GetCashCreditIndividualMonth = rptObj.m_Report
            Exit Function

        Catch ex As Exception
            ' Wraps the exception with the method name and module name before rethrowing, so
            ' callers always see the wrapped form.
            Throw LANVOVEXError(ex, "GetCashCreditIndividualMonth", g_modName, True)
        Finally
            ' The Finally block runs on every exit path, including the early Exit Function returns
            ' above.
            dsRepPrintGrn = Nothing
            rptObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists risk-fund amounts posted on loan transactions in a date range. The rows are chosen
    ''' either by account-number range or by account-type range, and can optionally be limited to
    ''' one branch.
    ''' </summary>
    Public Function GetRiskFundConstributionReport(ByRef blndata As Boolean, ByVal stAcno As Double, ByVal EnAcno As Double, _
                                                        ByVal mfromDate As Date, ByVal mtoDate As Date, _
                                                        ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, _
                                                        ByVal stAcType As Double, ByVal EnAcType As Double) As ReportDocument

        Dim SqlStr As String
        Dim dsRepPrintGrn As New DataTable
        Dim rptObj As New clsCallReport   ' Object Created 
        Try
            ' Report template 13415 must be available; if it is not, the function returns Nothing
            ' and blndata is left unchanged.
            If rptObj.GetReport(13415, RptFileTypeEnum.Memory, True) Then

                ' Age is computed by datediff(year), which counts calendar-year boundaries, so a
                ' December birthday against a January working date gives 1. NoofMonths multiplies
                ' the instalment count by a factor chosen from InstFrequency: 10 instalments at
                ' frequency 90 give 10*3 = 30. A frequency outside 0, 30, 90, 180 or 360 makes the
                ' CASE return NULL, so NoofMonths is NULL.
                SqlStr = " SELECT a.Name,datediff(year,c.BirthDate, '" & GetDateStringForSQL(mWorkingDate, False) & "') as Age, " & _
                          " c.MemberNo,td.Acno,at.AlphaCode,ld.NumberOfInst* " & _
                          " case " & GetIsNullForSQL() & "(ld.InstFrequency,0)   when 0 then 1 when 30 then 1 when 90 then 3 when 180 then 6 when 360 then 12 end as NoofMonths, " & _
                          " ld.Principle, la.SanctionDate, ld.LoanMaturityDate, td.RiskFundAmount  FROM trnloandetails td " & _
                          " inner join Accounts a on td.Acno = a.Acno  inner join Customer c on c.Code = a.CustomerNumber " & _
                          " inner join accounttype at on at.Code = a.Actype  inner join LoanDetails  ld on ld.acno = td.acno " & _
                          " inner join LimitAccount  la on la.AcNo = td.Acno  where td.Status = 0 " & _
                          " and a.BaseType = 5 "

                ' Both type bounds being zero switches the filter to account numbers. Any non-zero
                ' type bound ignores stAcno and EnAcno completely.
                If stAcType = 0 And EnAcType = 0 Then
                    SqlStr = SqlStr & " and  a.Acno between " & stAcno & " and " & EnAcno & ""
                Else
                    SqlStr = SqlStr & " and  a.AcType between " & stAcType & " and " & EnAcType & ""
                End If

                ' Only transactions with a non-zero risk-fund amount are kept, and a NULL amount
                ' counts as zero.
                SqlStr = SqlStr & " and td.TrnDate Between '" & GetDateStringForSQL(mfromDate, False) & "' " & _
                " and '" & GetDateStringForSQL(mtoDate, False) & "' " & _
                " and " & GetIsNullForSQL() & "(td.RiskFundAmount,0) <> 0 "
                ' The value 9999 adds no branch condition, so rows from every branch remain. Any
                ' other code limits the rows to transactions of that branch.
                If mBranchCode <> 9999 Then SqlStr = SqlStr & " and td.BranchCode = " & mBranchCode & ""
                SqlStr = SqlStr & " Order by a.Acno "
            Else
                Exit Function
            End If
            dsRepPrintGrn = OpenDataTable(SqlStr.ToString, "", True)
            AddToLog("GetCashCreditIndividualMonth", SqlStr.ToString)
            ' An empty result returns Nothing with blndata False, the same way the other reports
            ' handle it.
            If dsRepPrintGrn.Rows.Count <= 0 Then blndata = False : GetRiskFundConstributionReport = Nothing : Exit Function

            rptObj.m_Report.Database.Tables(0).SetDataSource(dsRepPrintGrn)

            Try
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Risk Fund Contribution Report  for the From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid

            Catch ex As Exception
            End Try

            blndata = True
            GetRiskFundConstributionReport = rptObj.m_Report
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRiskFundConstributionReport", g_modName, True)
        Finally
            dsRepPrintGrn = Nothing
            rptObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Summarises the risk-fund rows per branch for the period. It uses the same inner query as the
    ''' detail report, filtered by an account-type range only, and adds no branch parameter filter.
    ''' </summary>
    Public Function GetRiskFundConstributionSummary(ByRef blndata As Boolean, ByVal stAcType As Integer, ByVal EnAcType As Integer, _
                                                        ByVal mfromDate As Date, ByVal mtoDate As Date, _
                                                        ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim SqlStr As String
        Dim dsRepPrintGrn As New DataTable
        Dim rptObj As New clsCallReport   ' Object Created 
        Dim CreditDate As Date
        Try
            If rptObj.GetReport(13416, RptFileTypeEnum.Memory, True) Then

                ' Gives the last day of mtoDate's month. A to-date in a 30-day month yields the
                ' 30th, and DaysInMonth handles leap-year February.
                CreditDate = DateSerial(mtoDate.Year, mtoDate.Month, DateTime.DaysInMonth(mtoDate.Year, mtoDate.Month))

                ' BranchMaster is the left side of an outer join, so every branch except code 9999
                ' appears even without contributions. For such a branch, count(tab.acno) gives 0
                ' and the sum is NULL. Month name, year and credit date all come from mtoDate and
                ' are repeated on every row as constants.
                SqlStr = " SELECT datename(month,'" & GetDateStringForSQL(mtoDate, False) & "') as MonthName," & _
                         mtoDate.Year & " as RemittedYear,  b.Code,b.Name,count(tab.acno) as NoofTrn, " & _
                         " sum(tab.RiskFundAmount) as AmountRemitted,'" & CreditDate.ToString("dd/MM/yyyy").ToString & "' as CreditDate " & _
                         " FROM BranchMaster b left outer join" & _
                         " ( SELECT td.BranchCode,a.Name,datediff(year,c.BirthDate, '" & GetDateStringForSQL(mWorkingDate, False) & "') as Age, " & _
                          " c.MemberNo,td.Acno,at.AlphaCode,ld.NumberOfInst* " & _
                          " case " & GetIsNullForSQL() & "(ld.InstFrequency,0)   when 0 then 1 when 30 then 1 when 90 then 3 when 180 then 6 when 360 then 12 end as NoofMonths, " & _
                          " ld.Principle, la.SanctionDate, ld.LoanMaturityDate, td.RiskFundAmount  FROM trnloandetails td " & _
                          " inner join Accounts a on td.Acno = a.Acno  inner join Customer c on c.Code = a.CustomerNumber " & _
                          " inner join accounttype at on at.Code = a.Actype  inner join LoanDetails  ld on ld.acno = td.acno " & _
                          " inner join LimitAccount  la on la.AcNo = td.Acno  where td.Status = 0 " & _
                          " and a.BaseType = 5 and  a.AcType between " & stAcType & " and " & EnAcType & _
                         " and td.TrnDate Between '" & GetDateStringForSQL(mfromDate, False) & "' " & _
                        " and '" & GetDateStringForSQL(mtoDate, False) & "' " & _
                        " and " & GetIsNullForSQL() & "(td.RiskFundAmount,0) <> 0 " & _
                                " ) tab" & _
                        " on tab.BranchCode = b.Code where b.Code <> 9999 group by b.Code,b.Name  Order by b.name"

            Else
                Exit Function
            End If
            dsRepPrintGrn = OpenDataTable(SqlStr.ToString, "", True)
            AddToLog("GetCashCreditIndividualMonth", SqlStr.ToString)
            If dsRepPrintGrn.Rows.Count <= 0 Then blndata = False : GetRiskFundConstributionSummary = Nothing : Exit Function

            rptObj.m_Report.Database.Tables(0).SetDataSource(dsRepPrintGrn)

            Try
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Risk Fund Contribution Summary Report  for the From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            Catch ex As Exception
            End Try

            blndata = True
            GetRiskFundConstributionSummary = rptObj.m_Report
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRiskFundConstributionSummary", g_modName, True)
        Finally
            dsRepPrintGrn = Nothing
            rptObj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts in an account-type range and one branch whose summed qualifying debit amounts
    ''' in the period exceed iAmount.
    ''' </summary>
    Public Function GetDebitCashRegister(ByRef blnData As Boolean, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal sDate As Date, ByVal eDate As Date, _
                                      ByVal iAmount As Decimal, ByVal userid As String, ByVal iBranchCode As Integer) As ReportDocument

        Dim SqlStr As String = "", aDate As Date = Nothing, strTableName As String = "", dtReport As New DataTable
        Dim objRpt As New clsCallReport, strSort As String = "", strTitle As String = "", iRow As Long
        Try
            If objRpt.GetReport(13412, RptFileTypeEnum.Memory, True) Then

                ' The transaction table is chosen by sDate's month and year only. Rows for dates
                ' in a later month of the range are therefore not read, and the TrnDate filter
                ' applies inside this single table.
                strTableName = "TRN" & GetMonthName(sDate.Month, True) & sDate.Year
                ' A missing monthly table is reported as no data rather than as an error, which
                ' avoids a SQL failure on the select.
                If CheckTableExists(strTableName) = False Then
                    blnData = False
                    GetDebitCashRegister = Nothing
                    Exit Function
                End If

                strTitle = "Debit Cash Register "

                ' A row qualifies if its CrDr is 4, or if it has voucher type 13 or 1, CrDr 6, and
                ' a BranchCode that differs from its TransactionCode. The HAVING test is strict:
                ' with iAmount 50000, two rows of 30000 (sum 60000) are listed, but a single 50000
                ' row is not.
                SqlStr = " Select T.AcNo, A.Name, Sum(T.Amount) As Amount " & _
                                       " From " & strTableName & " T, Accounts A " & _
                                       " Where T.AcNo = A.AcNo And A.AcType Between " & sAcType & " And " & eAcType & " And T.Status=0 And " & _
                                       " (T.CrDr In (4) Or (T.VoucherType in (13,1) And T.BranchCode <> T.TransactionCode And T.CrDr In (6)))  And T.TrnDate Between '" & GetDateStringForSQL(sDate, False) & "' And '" & GetDateStringForSQL(eDate, False) & "' And A.BranchCode = " & iBranchCode & _
                                       " Group by T.AcNo, A.Name   Having(Sum(T.Amount) > " & iAmount & ") Order By T.AcNo "

                dtReport = OpenDataTable(SqlStr, "", True)

                ' Unlike the other reports, the empty-result check and data binding sit inside the
                ' template-loaded branch.
                If dtReport.Rows.Count = 0 Then blnData = False : GetDebitCashRegister = Nothing : Exit Function

                objRpt.m_Report.Database.Tables(0).SetDataSource(dtReport)

                Try
                    CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strTitle
                    CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid
                Catch ex As Exception
                End Try
            Else
                ' Unlike the first three functions, a failed template load explicitly clears
                ' blnData.
                blnData = False : GetDebitCashRegister = Nothing : Exit Function
            End If

            blnData = True

            GetDebitCashRegister = objRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDIntPayableReg", g_modName, True)
        Finally
            SqlStr = Nothing
            ' The row-clearing step runs only when the table reference is set, which covers the
            ' case where an exception left it as Nothing.
            If IsNothing(dtReport) = False Then dtReport.Rows.Clear() : dtReport = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists instalment-basis loan accounts whose repayment schedule shows more than six
    ''' instalments that are already paid but fall due after the work date.
    ''' </summary>
    Public Function GetAdvanceLoanPaymentReport(ByRef blnData As Boolean, ByVal sWorkDate As Date, _
                                         ByVal userid As String, ByVal mAsOnDate As Date) As ReportDocument

        Dim SqlStr As String = "", aDate As Date = Nothing, strTableName As String = "", dtReport As New DataTable
        Dim objRpt As New clsCallReport, strSort As String = "", strTitle As String = "", iRow As Long
        Try
            If objRpt.GetReport(13438, RptFileTypeEnum.Memory, True) Then

                strTitle = "Advance Loan Repayment Register for more than 6 Instalment As On " & mAsOnDate.ToString("dd-MM-yyyy")

                ' The inner query counts schedule rows dated after sWorkDate that have a payment
                ' date. HAVING count(*) > 6 means 7 such rows qualify and 6 do not. The outer
                ' query joins loans by both branch code and account number and keeps only
                ' installmenttype 0. The type must have basetype 5 and intonemibasis 1, and this
                ' is checked both through the join and through the IN subquery.
                SqlStr = "select a.BranchCode,A.Acno,A.name as AcName,l.Principle,ls.AdvInst,ls.AdvancePayment,ls.PrincipleBrkup," & _
                                        "ls.InterestBrkup from accounts a,loandetails l,accounttype t, " & _
                                        " (select acno,sum(amount) as AdvancePayment,sum(principlebreakup) as PrincipleBrkup,sum(interest) as Interestbrkup," & _
                                        "count(*) as AdvInst" & _
                                         " from loanrepaymentsschedule where acno > 0 and serialno > 0 and" & _
                                        " instalmentdate >'" & GetDateStringForSQL(sWorkDate, False) & "'" & _
                                         " and paymentdate is not null " & _
                                         " group by acno having count(*) > 6 ) ls " & _
                                          " where status <> 9 and a.actype = t.code and a.currencycode = t.currencycode and t.basetype = 5 and t.intonemibasis = 1 and ls.acno =a.acno" & _
                                         " and a.branchcode = l.branchcode and a.acno =l.acno and a.acno = ls.acno" & _
                                         " and l.installmenttype = 0" & _
                                         "   and actype in(select code from accounttype where basetype = 5 and intonemibasis = 1) "

                ' The filter uses sWorkDate, while mAsOnDate only feeds the title text.
                dtReport = OpenDataTable(SqlStr, "", True)


                ' No qualifying account gives Nothing and a False flag, and the template is left
                ' without bound data.
                If dtReport.Rows.Count = 0 Then blnData = False : GetAdvanceLoanPaymentReport = Nothing : Exit Function

                objRpt.m_Report.Database.Tables(0).SetDataSource(dtReport)

                Try
                    ' This template's header objects are found through
                    ' ReportDefinition.ReportObjects directly, not through a named area and
                    ' section as in the other functions.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = strTitle
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtuserId"), TextObject).Text = "User Id : " & userid
                Catch ex As Exception
                End Try
            Else
                blnData = False : GetAdvanceLoanPaymentReport = Nothing : Exit Function
            End If

            blnData = True

            GetAdvanceLoanPaymentReport = objRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdvanceLoanPaymentReport", g_modName, True)
        Finally
            SqlStr = Nothing
            If IsNothing(dtReport) = False Then dtReport.Rows.Clear() : dtReport = Nothing
        End Try
    End Function

End Class
