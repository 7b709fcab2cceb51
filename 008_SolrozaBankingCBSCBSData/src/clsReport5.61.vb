' Builds and fills a Crystal report listing loan accounts in an account-number range, returning
' the loaded ReportDocument or Nothing. The All flag chooses between two queries: an employee-only
' query joining users to customers by employee id, or a general query filtered by Basetype. The
' general query has separate SQL Server and Oracle texts. A reportFor filter on account status and
' dates is applied in every query. The query result is bound to the layout chosen by ReportCode,
' header text objects are set, and blnData tells the caller whether rows were found and a layout
' loaded.
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Transactions

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blnData False when the query yields no rows or the layout cannot be
    ''' loaded. Callers must check blnData or test for Nothing before using the result. dtpToTrnDate
    ''' is the "as on" date for balances and the title, and dtpTrnDate starts the opening/closing
    ''' date window.
    ''' </summary>
    Public Function GetEmployeeLoanRegister(ByRef blnData As Boolean, _
                                     ByVal mFromAcno As Double, _
                                     ByVal mToAcno As Double, _
                                     ByVal varWorkingDate As Date, _
                                     ByVal Userid As String, _
                                     ByVal TerminalId As Integer, _
                                     Optional ByVal All As Boolean = False, _
                                     Optional ByVal Basetype As Long = 0, _
                                     Optional ByVal dtpTrnDate As Date = #12:00:00 AM#, _
                                     Optional ByVal dtpToTrnDate As Date = #12:00:00 AM#, Optional ByVal currCode As String = "ALL", Optional ByVal reportFor As Short = 0) _
                                     As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As New StringBuilder
        Dim clsReport As clsCallReport
        Dim ReportCode As Long

        ' The layout must match the query branch chosen below: All = False uses layout 10339 with
        ' the employee query, and All = True uses 13345 with the Basetype query.
        Try
            If All = False Then
                ReportCode = 10339
            Else
                ReportCode = 13345
            End If

            If All = False Then

                ' In the employee branch, users join customers through Employeeid = empid, so only
                ' customers linked to a user row are listed, with that user's designation.
                ' Basetype is ignored here.
                strSql.Append("Select u.Employeeid, a.acno, a.Name, u.Designation, b.Name as BranchName, a.CurrencyCode, a.openingdate, l.LoanMaturityDate, l.numberofinst, l.Principle, at1.accountname, ")

                ' Takes the rate from the newest intratemaster row (highest auto) with ratetype 2.
                ' It is 0 when none exists, and also 0 for basetype 2 accounts, since the
                ' a.basetype<>2 condition then empties the subquery.
                If DBType = 1 Then
                    strSql.Append(" isnull((Select top 1 rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc),0) rate1,")
                Else
                    strSql.Append(" NVL((select * from (Select rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc) where rownum < 2),0) as rate1,")
                End If
                ' The balance as on dtpToTrnDate falls back in two steps. First it uses that day's
                ' closing balance. If there is none, it uses the opening balance of the earliest
                ' later Balances row for the same account and branch. Failing both, it uses the
                ' account's own openingbalance. Example: rows on 28 Mar and 2 Apr with a to-date
                ' of 31 Mar give 2 Apr's opening balance.
                strSql.Append(" " & GetIsNullForSQL() & "((Select Closingbalance From Balances where Acno = A.Acno and TrnDate = '" & GetDateStringForSQL(dtpToTrnDate, False) & "' and BranchCode = A.BranchCode), ")
                strSql.Append(" " & GetIsNullForSQL() & "((Select Openingbalance From Balances b1 where Acno = A.Acno and TrnDate = (Select Min(TrnDate)  ")
                strSql.Append(" From Balances b2 where b1.Acno = b2.Acno and b1.BranchCode = b2.BranchCode and Trndate > '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                strSql.Append(" and BranchCode = A.BranchCode),a.openingbalance)) clearbalance ")
                strSql.Append(" From users u  Inner join BranchMaster b on u.BranchCode = b.code inner Join Customer c on  u.Employeeid = c.empid Inner join Accounts A on c.code = a.customernumber ")
                ' "ALL" adds no currency filter. Any other code is quote-escaped and added to the
                ' Accounts inner join, where it acts as a row filter.
                If currCode = "ALL" Then
                Else
                    strSql.Append(" and A.currencycode = '" & Replace(currCode, "'", "''") & "'")
                End If
                ' The comma before Accounttype makes it a cross join, limited by the actype
                ' condition in the WHERE clause that follows.
                strSql.Append(" Inner Join LoanDetails l on l.acno = a.acno Inner join Accountmaster am on a.acno = am.acno , Accounttype at1 where a.actype = at1.code and A.Acno between " & mFromAcno & " And " & mToAcno)
                ' With reportFor 0, accounts whose status is not 9 are kept, along with status 9
                ' accounts whose closing date falls between the two dates. With 1, only non-9
                ' accounts opened between the dates are kept. With 2, only status 9 accounts
                ' closed between the dates are kept. Any other value adds no status or date
                ' filter. Example: reportFor 2, 01/04 to 30/06 keeps only status 9 rows with
                ' closingdate in that quarter.
                Select Case reportFor
                    Case 0
                        strSql.Append(" And (" & GetIsNullForSQL() & "(a.status,0) <> 9 or ( " & GetIsNullForSQL() & "(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "')) ")
                    Case 1
                        strSql.Append(" And " & GetIsNullForSQL() & "(a.status,0) <> 9  and a.openingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "' ")
                    Case 2
                        strSql.Append(" And ( " & GetIsNullForSQL() & "(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                End Select
                strSql.Append(" Order By A.Acno")


            ElseIf DBType = 1 Then '---For Sql
                ' SQL Server text of the general register. It has the same column names as the
                ' Oracle text below, so either can feed layout 13345.
                strSql.Append(" Select at1.Code as AcTypeCode,at1.AlphaCode as AcType, ")

                strSql.Append(" a.Acno, a.Name as BorrowerName,   ")
                strSql.Append(" b.Name as BranchName, ")

                strSql.Append(" a.CurrencyCode, a.openingdate as LoanSancDate,   ")
                ' Base type 5 takes the end date and principal from LoanDetails, and base type 4
                ' takes them from the LimitAccount summary. Other base types get NULL for both.
                strSql.Append("  (case a.BaseType when 5 then l.LoanMaturityDate when 4 then lm.RenewalDate end)  as InstEndDate , l.numberofinst, (case a.BaseType when 5 then l.Principle  when 4 then lm.Amount end) as Principle ,  ")
                strSql.Append(" at1.accountname, isnull((Select top 1 rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc),0) Roi,")
                strSql.Append(" isnull((Select Closingbalance From Balances where Acno = A.Acno and TrnDate = '" & GetDateStringForSQL(dtpToTrnDate, False) & "' and BranchCode = A.BranchCode), ")
                strSql.Append(" isnull((Select Openingbalance From Balances b1 where Acno = A.Acno and TrnDate = (Select Min(TrnDate)  ")
                strSql.Append(" From Balances b2 where b1.Acno = b2.Acno and b1.BranchCode = b2.BranchCode and Trndate > '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                strSql.Append(" and BranchCode = A.BranchCode),a.openingbalance)) clearbalance, ")

                ' Picks the first disbursement by lowest DisbNo, then earliest date. The column is
                ' NULL when the account has no schedule rows.
                strSql.Append(" (Select top 1 DisbDate From DisbursementSchedule where Acno = a.acno ")
                strSql.Append(" order by DisbNo,DisbDate ")
                strSql.Append(" ) as DisbDate ,l.FirstInstDate as InstStDate, ")
                strSql.Append("  l.InstalmentAmount, ")
                ' Joins the three residence address lines with spaces, and null parts become empty
                ' strings.
                strSql.Append(" (" & GetIsNullForSQL() & "(ResAddress1,'') + ' ' + " & GetIsNullForSQL() & "(ResAddress2,'') ")
                strSql.Append(" +  ' ' + " & GetIsNullForSQL() & "(ResAddress3,'')) as Address ")
                strSql.Append(" From  BranchMaster b  inner Join  ")

                strSql.Append(" Customer c on  b.code = c.BranchCode  ")

                strSql.Append(" Inner join Accounts A on c.code = a.customernumber  ")
                If currCode = "ALL" Then
                Else
                    strSql.Append(" and A.currencycode = '" & Replace(currCode, "'", "''") & "'")
                End If
                strSql.Append(" Inner join Accountmaster am on  ")
                strSql.Append(" a.acno = am.acno ")
                strSql.Append("  ")
                ' Outer joins keep accounts with no LoanDetails or LimitAccount rows, and their
                ' columns from those tables come back NULL.
                strSql.Append(" Left Outer Join  LoanDetails l on l.acno = a.acno  ")
                ' Produces one row per account from LimitAccount: the latest RenewalDate and the
                ' sum of Amount (nulls counted as 0), over rows whose status is not 9.
                strSql.Append(" Left Outer join (Select AcNo,max(RenewalDate) as RenewalDate,Sum(" & GetIsNullForSQL() & "(Amount,0)) as Amount from LimitAccount ")
                strSql.Append(" where(" & GetIsNullForSQL() & "(status, 0) <> 9) ")
                strSql.Append(" group by AcNo) lm on a.AcNo = lm.AcNo ")
                strSql.Append(" ,")

                strSql.Append(" Accounttype at1 ")

                ' The parenthesis opened after WHERE is closed only in the final Acno clause
                ' before Order By, so any condition added between them must keep that balance.
                strSql.Append("  where(a.actype = at1.code And a.basetype = " & Basetype)
                Select Case reportFor
                    Case 0
                        strSql.Append(" And (isnull(a.status,0) <> 9 or ( isnull(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "')) ")
                    Case 1
                        strSql.Append(" And isnull(a.status,0) <> 9  and a.openingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "' ")
                    Case 2
                        strSql.Append(" And ( isnull(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                End Select

                strSql.Append(" and A.Acno between " & mFromAcno & " And " & mToAcno & ") Order By A.Acno ")

            ElseIf DBType = 2 Then '- For Oracle
                ' The Oracle text uses a WITH clause for disbursements and takes one DisbDate per
                ' account through ROWNUM < 2, where the SQL Server text uses TOP 1.
                strSql.Append(" WITH TEST AS (Select ACNO,DisbDate From DisbursementSchedule ")
                strSql.Append(" order by DisbNo,DisbDate) ")
                strSql.Append(" Select at1.Code as AcTypeCode,at1.AlphaCode as AcType, a.Acno, a.Name as BorrowerName,b.Name as BranchName, a.CurrencyCode, a.openingdate as LoanSancDate,  ")
                strSql.Append(" (case a.BaseType when 5 then l.LoanMaturityDate when 4 then lm.RenewalDate end)  as InstEndDate  , l.numberofinst, (case a.BaseType when 5 then l.Principle  when 4 then lm.Amount end) as Principle, at1.accountname, ")
                strSql.Append(" NVL((select * from (Select rate1 from intratemaster where acno=a.acno and a.basetype<>2 and ratetype=2 order by auto desc) where rownum < 2),0) as Roi, ")
                strSql.Append(" nvl((Select Closingbalance From Balances where Acno = A.Acno and TrnDate = '" & GetDateStringForSQL(dtpToTrnDate, False) & "' and BranchCode = A.BranchCode), ")
                strSql.Append(" nvl((Select Openingbalance From Balances b1 where Acno = A.Acno and TrnDate = (Select Min(TrnDate)  ")
                strSql.Append(" From Balances b2 where b1.Acno = b2.Acno and b1.BranchCode = b2.BranchCode and Trndate > '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                strSql.Append(" and BranchCode = A.BranchCode),a.openingbalance)) clearbalance, ")

                strSql.Append(" (Select DisbDate From TEST where TEST.Acno = A.acno ")
                strSql.Append(" AND ROWNUM < 2  ")
                strSql.Append(" ) as DisbDate , ")
                strSql.Append(" l.FirstInstDate as InstStDate, ")
                strSql.Append(" l.InstalmentAmount , ")
                ' Oracle joins strings with || where SQL Server uses +.
                strSql.Append(" (" & GetIsNullForSQL() & "(ResAddress1,'') || ' ' || " & GetIsNullForSQL() & "(ResAddress2,'') ")
                strSql.Append(" ||  ' ' || " & GetIsNullForSQL() & "(ResAddress3,'')) as Address ")

                strSql.Append(" From  BranchMaster b  inner Join  ")

                strSql.Append(" Customer c on  b.code = c.BranchCode  ")

                strSql.Append(" Inner join Accounts A on c.code = a.customernumber  ")
                If currCode = "ALL" Then
                Else
                    strSql.Append(" and A.currencycode = '" & Replace(currCode, "'", "''") & "'")
                End If
                strSql.Append(" Inner join Accountmaster am on a.acno = am.acno ")
                strSql.Append(" Left Outer Join  LoanDetails l on l.acno = a.acno ")
                strSql.Append(" Left Outer join (Select AcNo,max(RenewalDate) as RenewalDate,Sum(" & GetIsNullForSQL() & "(Amount,0)) as Amount from LimitAccount ")
                strSql.Append(" where(" & GetIsNullForSQL() & "(status, 0) <> 9) ")
                strSql.Append(" group by AcNo) lm on a.AcNo = lm.AcNo ")
                strSql.Append(" , Accounttype at1  ")


                ' Unlike the SQL Server text, this WHERE clause has no wrapping parenthesis.
                strSql.Append(" where a.actype = at1.code And a.basetype = " & Basetype)
                Select Case reportFor
                    Case 0
                        strSql.Append(" And (nvl(a.status,0) <> 9 or ( nvl(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "')) ")
                    Case 1
                        strSql.Append(" And nvl(a.status,0) <> 9  and a.openingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "' ")
                    Case 2
                        strSql.Append(" And ( nvl(a.status,0) = 9 and a.closingdate between '" & GetDateStringForSQL(dtpTrnDate, False) & "' and '" & GetDateStringForSQL(dtpToTrnDate, False) & "') ")
                End Select

                strSql.Append(" and A.Acno between " & mFromAcno & " And " & mToAcno & " Order By A.Acno ")
            End If

            ' The same DataTable serves both as the emptiness check and as the report's data
            ' source.
            Dim dt As DataTable = OpenDataTable(strSql.ToString, "", True)

            ' No rows means no report is built, and the caller sees blnData False.
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            clsReport = New clsCallReport
            ' The data is bound to the layout's first table only, so the layout's fields must
            ' match the selected column names.
            If clsReport.GetReport(CInt(ReportCode), EnumClass.RptFileTypeEnum.rptFileCrystalLayout, True) = True Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(dt)

                ' The header text objects are looked up by name. If one is missing from the
                ' layout, the exception is caught and the report is still returned with blnData
                ' True.
                Try
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title shows the account range and the to-date formatted as dd/MM/yyyy.
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Employee Loan Register : From A/c " & mFromAcno & " To " & mToAcno & " As On " & dtpToTrnDate.ToString("dd/MM/yyyy")
                    ' Uses the machine's current date and time, not varWorkingDate, which this
                    ' method does not read.
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects.Item("txtWorkingDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects.Item("txtuserId"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                Catch ex1 As Exception

                End Try
                blnData = True
                Return clsReport.m_Report
            Else
                ' The layout could not be loaded, which the caller handles the same way as an
                ' empty result.
                blnData = False
                Return Nothing
            End If


        Catch ex As Exception
            ' Any failure in building, querying or loading is rethrown through LANVOVEXError,
            ' tagged with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetEmployeeLoanRegister", g_modName, True)
        Finally
            strSql = Nothing
        End Try


    End Function

End Class
