' Builds three Crystal Reports documents for a banking system: a loan overdue instalment register,
' an FD interest payable register, and a monthly interest recovery report. Each method follows the
' same path. It loads a report template through clsCallReport.GetReport, builds a SQL string from
' its parameters and the bank nature, and runs it with OpenDataTable. It then binds the rows to
' the template's first table and fills the page header text objects. On an empty result each
' method sets blnData to False and returns Nothing; any exception is wrapped by LANVOVEXError and
' rethrown.
Imports System.Data
Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

#Region " Loan Reports "

    ''' <summary>
    ''' Returns the overdue instalment register for loan accounts StAcNo to EndAcNo. instCriteria
    ''' picks how due and paid instalment counts are compared, and noOfInst sets the minimum gap.
    ''' iTrnDate decides whether live loan details or a history snapshot is read.
    ''' </summary>
    Public Function GetLoanOverDueInstallmentRegister(ByRef blnData As Boolean, ByVal StAcNo As Double, ByVal EndAcNo As Double, ByVal userid As String, ByVal terminalid As Integer, ByVal WorkingDate As Object, Optional ByVal instCriteria As Short = 0, Optional ByVal noOfInst As Short = 0, Optional ByVal iTrnDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sbSQL As New System.Text.StringBuilder
        Dim mDataTable As New DataTable
        Dim obj As New clsCallReport
        Dim mTableName, mCriteria As String
        mTableName = "" : mCriteria = ""
        ' mGenField holds the null-replacement function name from GetIsNullForSQL, so text such as
        ' mGenField & "(x,0)" becomes a call that turns a null column into 0.
        Dim mGenField As String = GetIsNullForSQL()
        Try

            ' If the template for report 13392 cannot be loaded, the whole query block is skipped,
            ' yet the code after it still sets blnData to True and returns obj.m_Report.
            If obj.GetReport(13392, RptFileTypeEnum.CRP_REPORT, True) Then
                ' When iTrnDate equals the working date, current figures come from loandetails
                ' with no date filter. Any other date reads the OverDueHistory rows stored for
                ' that exact TrnDate. An omitted iTrnDate keeps the Date default, so it takes the
                ' history branch unless the working date has that same value.
                If CDate(WorkingDate) = iTrnDate Then
                    mTableName = "loandetails"
                    mCriteria = ""
                Else
                    mTableName = "OverDueHistory"
                    mCriteria = " And L.TrnDate = '" & Me.GetDateStringForSQL(iTrnDate, False) & "'"
                End If

                ' For rural banks the instalment amount is looked up in the repayment schedule row
                ' whose date matches the loan's next instalment date. Other banks use the stored
                ' instalmentamount column and blank out a next instalment date that falls before
                ' iTrnDate.
                If Me.getBankNature = BankNatureEnum.Rural_Bank Then
                    sbSQL.Append(" Select a.acno,a.name,l.numberofinst,l.dueinstalment,l.paidinstalment,nextinstdate as  nextinstdate ,(select amount from loanrepaymentsschedule s1 where s1.acno=l.acno and s1.instalmentdate=l.nextinstdate) instalmentamount,inpa.classification," & mGenField & "(c.cellphone,resphone1) contactno  ")
                Else
                    sbSQL.Append(" Select a.acno,a.name,l.numberofinst,l.dueinstalment,l.paidinstalment,case when nextinstdate<'" & iTrnDate.ToString(SQLDATEFORMAT(False)) & "' then null else nextinstdate end as  nextinstdate ,instalmentamount,inpa.classification," & mGenField & "(c.cellphone,resphone1) contactno  ")
                End If
                ' MatDate is the earliest scheduled instalment on or before iTrnDate that still
                ' has no PaymentDate, i.e. the oldest unpaid instalment as of that day.
                sbSQL.Append(" ,c.basetype as custbasetype  ,(select MIN(instalmentdate) from LoanRepaymentsSchedule where Acno =a.acno and InstalmentDate <='" & iTrnDate.ToString(SQLDATEFORMAT(False)) & "' and PaymentDate is null ) as MatDate ")
                ' MaturedLoan is 1 when the loan maturity date is on or before iTrnDate, otherwise
                ' 0. maturedloandays counts the days from the oldest unpaid instalment to
                ' iTrnDate. If that instalment fell 45 days before iTrnDate the value is 45, and
                ' it is null when nothing is unpaid.
                sbSQL.Append(" ,case when l.loanmaturitydate <= '" & iTrnDate.ToString(SQLDATEFORMAT(False)) & " ' then 1 else 0 end MaturedLoan,datediff(d,(select MIN(instalmentdate) from LoanRepaymentsSchedule where Acno =a.acno and InstalmentDate <='" & iTrnDate.ToString(SQLDATEFORMAT(False)) & "' and PaymentDate is null ),'" & iTrnDate.ToString(SQLDATEFORMAT(False)) & "') maturedloandays")
                ' The join to accounts keeps only loan base type accounts. The account range,
                ' status, history date and instalment criteria appended next all extend this ON
                ' clause rather than a WHERE clause.
                sbSQL.Append(" from " & mTableName & " l inner join accounts a on l.acno=a.acno and a.basetype=" & BaseTypeEnum.LoanAccounts)
                sbSQL.Append(" and l.acno  between " & StAcNo & " and " & EndAcNo)
                ' A null status is kept explicitly, because a plain comparison with 9 would drop
                ' rows whose status is null.
                sbSQL.Append(" and (a.status is null or a.status <> 9) ")
                sbSQL.Append(mCriteria)
                ' The instalment gap is due minus paid with nulls taken as 0. Example for case 1
                ' with noOfInst = 3: due 7 and paid 3 give a gap of 4, which passes the >= 3 test,
                ' while paid 5 gives 2 and is dropped.
                Select Case instCriteria
                    Case 0    '  No criteria - Get all Over Due Loans
                    Case 1    '  Due Inst > Paid Inst
                        ' With noOfInst 0 or negative, case 1 keeps any loan whose due count
                        ' exceeds its paid count.
                        If noOfInst > 0 Then
                            sbSQL.Append(" and (" & GetIsNullForSQL() & "(l.dueinstalment,0)-" & mGenField & "(l.paidinstalment,0)) >= " & CInt(noOfInst))
                        Else
                            sbSQL.Append(" and (" & mGenField & "(l.dueinstalment,0)-" & mGenField & "(l.paidinstalment,0)) > 0 ")
                        End If

                    Case 2    '  Paid Inst > Due Inst
                        ' Case 2 reverses the subtraction, so noOfInst = 2 keeps loans paid at
                        ' least two instalments ahead. Without a count, a negative due-minus-paid
                        ' value means paid exceeds due.
                        If noOfInst > 0 Then
                            sbSQL.Append(" and (" & mGenField & "(l.paidinstalment,0)-" & mGenField & "(l.dueinstalment,0)) >= " & CInt(noOfInst))
                        Else
                            sbSQL.Append(" and (" & mGenField & "(l.dueinstalment,0)-" & mGenField & "(l.paidinstalment,0)) < 0 ")
                        End If
                    Case 3    '  Due of Inst Equals Paid Inst
                        sbSQL.Append(" and (" & mGenField & "(l.dueinstalment,0)-" & mGenField & "(l.paidinstalment,0)) = 0 ")
                End Select
                ' Customer and account master joins come after the criteria, so the criteria above
                ' stay inside the loan-to-accounts join condition.
                sbSQL.Append(" inner join customer c on a.customernumber = c.code ")
                sbSQL.Append(" inner join accountmaster am on a.acno = am.acno ")
                ' The NPA classification is a left join, so loans without a matching parameter row
                ' still appear, with a null classification. The subcode match treats null as 0 on
                ' both sides.
                sbSQL.Append(" left outer join inpaparameter inpa on am.npacode = inpa.code and " & mGenField & "(am.npasubcode,0) = " & mGenField & "(inpa.npasubcode,0) ")
                ' Only rural banks get a WHERE clause, which drops accounts whose clear balance
                ' and accumulated interest are both zero or null.
                If Me.getBankNature = BankNatureEnum.Rural_Bank Then
                    sbSQL.Append(" where (" & GetIsNullForSQL() & "(am.clearbalance,0) <> 0 or " & GetIsNullForSQL() & "(am.accumulatedint,0)<> 0 )")
                End If
                mDataTable = OpenDataTable(sbSQL.ToString, "", True)

                ' The Finally block still runs after this early exit, so sbSQL and the table are
                ' released on the empty path too.
                If mDataTable.Rows.Count = 0 Then
                    blnData = False
                    GetLoanOverDueInstallmentRegister = Nothing
                    Exit Function
                End If
                ' The result is bound to the template's first database table, so the column names
                ' selected above must match the fields that table defines.
                obj.m_Report.Database.Tables(0).SetDataSource(mDataTable)

                ' Header objects are set in their own Try with an empty Catch. A template without
                ' these named objects, or one where they are not TextObjects, still returns the
                ' bound report.
                Try
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title shows the working date, not iTrnDate, even when a history date was
                    ' queried.
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Overdue Installment Report" & " From A/c No " & StAcNo & " To " & EndAcNo & " for the Date of " & CDate(WorkingDate).ToString("dd/MM/yyyy")
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception
                End Try
            End If

            blnData = True
            Return obj.m_Report
        Catch ex As Exception
            ' Every failure, including SQL errors from OpenDataTable, is rethrown as the wrapped
            ' exception from LANVOVEXError tagged with this method's name.
            Throw LANVOVEXError(ex, "GetLoanOverDueInstallmentRegister", g_modName, True)
        Finally
            sbSQL = Nothing
            If Not IsNothing(mDataTable) Then
                mDataTable.Rows.Clear()
                mDataTable = Nothing
            End If
        End Try
    End Function

#End Region

#Region " Int Payable Due Report "

    ''' <summary>
    ''' Returns FD interest payable entries whose transaction date and provision date both fall
    ''' between stDate and endDate. Each entry shows the account that received the interest, when a
    ''' payment detail exists.
    ''' </summary>
    Public Function GetFDIntPayableReg(ByRef blnData As Boolean, ByVal stDate As Date, ByVal endDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal WorkingDate As Object) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sbSQL As New System.Text.StringBuilder
        Dim mDataTable As New DataTable
        Dim obj As New clsCallReport
        Dim mTableName As String
        mTableName = ""
        Try

            If obj.GetReport(13389, RptFileTypeEnum.CRP_REPORT, True) Then

                ' The source table follows the date range. A single day equal to the working date
                ' reads DailyTransactions. A range inside one month of the working date's year
                ' reads that month's table from GetTrnMonthTableName. Anything else, such as a
                ' range spanning two months, reads MonthlyTransactions.
                If stDate = CDate(WorkingDate) And endDate = CDate(WorkingDate) Then
                    mTableName = "DailyTransactions"
                ElseIf Month(stDate) = Month(endDate) And Year(stDate) = Year(endDate) And Year(endDate) = Year(CDate(WorkingDate)) Then
                    mTableName = GetTrnMonthTableName(stDate, True)
                Else
                    mTableName = "MonthlyTransactions"
                End If

                sbSQL.Append(" select i.AlphaCode,m.amount,d.acno,d.depositnumber,d.receiptnumber,paytoacno,paytoname,m.trndate ")
                ' Transactions are matched to deposit master rows by account and deposit number.
                ' The date, crdr, vouchertakenfrom, status, interest indicator, interest paid and
                ' provision date tests all sit in the join condition.
                sbSQL.Append(" from " & mTableName & " m inner join Depositmaster d on m.trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                sbSQL.Append(" and m.crdr = 6 and m.vouchertakenfrom = 201 and d.status <> 9 and interestindicator = 2 and interestpaid <> 0 and provisiondate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(endDate, False) & "' ")
                sbSQL.Append(" and m.acno=d.acno and m.depositnumber =d.depositnumber ")
                ' The derived table adds the pay-to account and the AlphaCode of its account type.
                ' Because it is a left join, deposits with no interest payment detail still appear
                ' with those columns null.
                sbSQL.Append(" left outer join (select i.acno,depositnumber,AlphaCode,paytoacno,paytoname ")
                sbSQL.Append(" from interestpaymentdetail i inner join accounts a on i.paytoacno = a.acno    ")
                sbSQL.Append(" inner join accounttype ac on a.actype = ac.code and a.basetype = ac.basetype ) i on d.acno =i.acno and d.depositnumber =i.depositnumber  ")
                ' Rows are listed by transaction date, then by deposit account.
                sbSQL.Append(" order by m.trndate,d.acno ")
                mDataTable = OpenDataTable(sbSQL.ToString, "", True)

                If mDataTable.Rows.Count = 0 Then
                    blnData = False
                    GetFDIntPayableReg = Nothing
                    Exit Function
                End If
                obj.m_Report.Database.Tables(0).SetDataSource(mDataTable)

                Try
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "FD Interest Payable Register For Int Payable Date between " & stDate.ToString("dd/MM/yyyy") & " and " & endDate.ToString("dd/MM/yyyy") & " As On " & CDate(WorkingDate).ToString("dd/MM/yyyy")
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception
                End Try
            End If

            blnData = True
            Return obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDIntPayableReg", g_modName, True)
        Finally
            sbSQL = Nothing
            If Not IsNothing(mDataTable) Then
                mDataTable.Rows.Clear()
                mDataTable = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Interest Recovery "
    ''' <summary>
    ''' Returns recovery amounts for the month iMonth of iYear, read from that month's transaction
    ''' table. iRecoveryType selects one of five queries, covering advances or loans and overdue or
    ''' NPA, plus a combined loans and advances view.
    ''' </summary>
    Public Function GetInterestRecoveryReport(ByRef blnData As Boolean, ByVal iRecoveryType As Integer, ByVal iMonth As Short, ByVal iYear As Integer, ByVal userid As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sSQL As String = ""
        Dim mDataTable As New DataTable
        Dim obj As New clsCallReport
        Dim sTrnTableName As String = "", sMessage As String = ""
        Dim dLastDayOfMonth As Date
        Dim ReportId As Long = 0
        Try
            ' Recovery types below 5 share the layout of report 13410; type 5 uses the layout of
            ' report 13411 because its query returns different columns.
            If iRecoveryType < 5 Then
                ReportId = 13410
            Else
                ReportId = 13411
            End If
            If obj.GetReport(ReportId, RptFileTypeEnum.CRP_REPORT, True) Then

                ' The cutoff is the last day of the month before the report month. iMonth = 5
                ' gives month 4 of the same year, and iMonth = 1 wraps to month 12 of iYear - 1.
                dLastDayOfMonth = Me.GetMonthEndDate(IIf(iMonth = 1, 12, iMonth - 1), IIf(iMonth = 1, iYear - 1, iYear))
                ' The month table name joins a prefix, the month name from GetMonthName and the
                ' year. If that table is missing, the method returns Nothing with blnData False
                ' before any query runs.
                sTrnTableName = "TRN" & GetMonthName(iMonth, True) & iYear

                If Not CheckTableExists(sTrnTableName) Then
                    blnData = False
                    GetInterestRecoveryReport = Nothing
                    Exit Function
                End If

                Select Case iRecoveryType
                    Case 1 'Advance Overdue
                        sMessage = "Advance Recovery Overdue For the Month of " & MonthName(iMonth, False) & " " & iYear
                        ' Sums recoveries per account for base type 4 accounts of branch 1001 that
                        ' have a limit account renewed by the cutoff and an NPA code, with null
                        ' taken as 0, below 2. An account must either have a status other than 9
                        ' or a closing date after the cutoff.
                        sSQL = " SELECT TA.ACNO, AC.NAME, SUM(TA.AMOUNT) As Amount " _
                            & " FROM " & sTrnTableName & " TA, " _
                            & " ACCOUNTS AC, LIMITACCOUNT LA, AccountMaster AM " _
                            & " WHERE TA.STATUS <> 1 AND TA.CRDR IN (1,2,3) " _
                            & " AND TA.ACNO = AC.ACNO AND AC.ACNO = LA.ACNO " _
                            & " And ac.acno = am.acno and " & Me.GetIsNullForSQL & "(am.npacode ,0) < 2 " _
                            & " AND LA.STATUS <> 9 AND LA.RENEWALDATE <= '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) _
                            & "' " _
                            & " AND (AC.STATUS <> 9 " _
                            & " OR AC.CLOSINGDATE > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "') " _
                            & " AND  AC.BRANCHCODE = 1001 and  ac.basetype = 4 " _
                            & " GROUP BY " _
                            & " TA.ACNO , AC.NAME " _
                            & " ORDER  BY  TA.ACNO "

                    Case 2 'Advance NPA
                        sMessage = "Advance Recovery NPA For the Month of " & MonthName(iMonth, False) & " " & iYear
                        ' Same per-account sum for base type 4 accounts whose NPA code exceeds 1
                        ' with an NPA date before the cutoff. Transactions of type 26 are
                        ' excluded.
                        sSQL = " SELECT TA.ACNO, AC.NAME, SUM(TA.AMOUNT) As Amount " _
                            & " From " & sTrnTableName & " TA, " _
                            & " ACCOUNTS AC, AccountMaster AM " _
                            & " WHERE TA.STATUS <> 1 AND TA.type not in (26) and TA.CRDR IN (1,2,3)" _
                            & " AND TA.ACNO  = AC.ACNO " _
                            & " AND  ac.acno = am.acno and  am.npacode >1 and am.npadate < '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "'" _
                            & " AND (AC.STATUS <> 9 " _
                            & " OR AC.CLOSINGDATE > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "')" _
                            & " AND  AC.BRANCHCODE = 1001 and  ac.basetype = 4 " _
                            & " GROUP BY " _
                            & " TA.ACNO , AC.NAME " _
                            & " ORDER  BY  TA.ACNO "

                    Case 3 'Loan Overdue
                        sMessage = "Loan Recovery Overdue For the Month of " & MonthName(iMonth, False) & " " & iYear
                        ' Loan overdue recoveries are limited to base type 5 accounts outside
                        ' account types 51, 52 and 57. Each account must have an OverDueHistory
                        ' row dated exactly on the cutoff with overdue above 0.
                        sSQL = " SELECT  TA.ACNO, AC.NAME, SUM(TA.AMOUNT) As Amount " _
                            & " FROM " & sTrnTableName & " TA, " _
                            & " ACCOUNTS AC, OVERDUEHISTORY oh, AccountMaster AM " _
                            & " WHERE TA.STATUS <> 1 AND TA.CRDR IN (1,2,3) AND TA.ACNO = AC.ACNO AND AC.ACNO = oh.ACNO " _
                            & " and ac.acno = am.acno and ac.actype not in (51,52,57) and " & Me.GetIsNullForSQL & "(am.npacode,0) < 2 " _
                            & " AND (AC.STATUS <> 9 " _
                            & " OR AC.CLOSINGDATE > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "') " _
                            & " AND  AC.BRANCHCODE = 1001 " _
                            & " and  ac.basetype = 5 " _
                            & " and  oh.overdue > 0 AND OH.TRNDATE = '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "'" _
                            & " GROUP BY" _
                            & " TA.ACNO, AC.NAME "

                    Case 4 'Loan NPA
                        sMessage = "Loan Recovery NPA For the Month of " & MonthName(iMonth, False) & " " & iYear
                        ' Loan NPA recoveries use the same account filters as loan overdue. They
                        ' take NPA codes above 1 instead of the history test and exclude type 26
                        ' transactions.
                        sSQL = " SELECT  TA.ACNO, AC.NAME, SUM(TA.AMOUNT) As AMount " _
                            & " FROM " & sTrnTableName & " TA, " _
                            & " ACCOUNTS AC, AccountMaster AM " _
                            & " WHERE  TA.STATUS <> 1 AND TA.TYPE NOT IN (26) AND TA.CRDR IN (1,2,3)" _
                            & " AND TA.ACNO  = AC.ACNO " _
                            & " And ac.acno = am.acno and ac.actype not in (51,52,57) and " & Me.GetIsNullForSQL & "(AM.npacode,0) > 1 " _
                            & " AND (AC.STATUS <> 9 " _
                            & " OR AC.CLOSINGDATE > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "') " _
                            & " AND  AC.BRANCHCODE = 1001 " _
                            & " And ac.basetype = 5 " _
                            & " GROUP BY " _
                            & " TA.ACNO , AC.NAME "
                    Case 5 'for group bank
                        sMessage = "Loan And Advance Recovery For the Month of " & MonthName(iMonth, False) & " " & iYear
                        ' Pairs each standard account of base type 4 or 5 with its interest
                        ' applied on the latest apply date before the first of the report month,
                        ' and with its recoveries this month. Accounts must appear in both
                        ' subqueries. Accounts listed with a limit renewal by the cutoff, or with
                        ' overdue on the latest history date before the month, are excluded.
                        sSQL = " select  a1.basetype, a1.acno, a1.name, in1.intappl, re1.recov " _
                            & " From (select  ac.basetype, ac.acno, ac.name, am.npacode " _
                            & " from   accounts ac , accountmaster am where  ac.acno = am.acno   and (ac.status <> 9 or ac.closingdate > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "') " _
                            & " and  ac.branchcode = 1001 and  ac.basetype  in (4,5)  and  am.npacode < 2)  a1 , " _
                            & " (select  acno, sum(drinterest+penalinterest) as intappl " _
                            & " from  IntAppliedDetails " _
                            & " where  intapplydate = (select max(intapplydate) from IntAppliedDetails where intapplydate < '" & Me.GetDateStringForSQL(DateSerial(iYear, iMonth, 1), False) & "')  group by  acno ) in1 , " _
                            & " (select  acno, sum(amount) as recov  " _
                            & " from " & sTrnTableName _
                            & " where STATUS <> 1 AND CRDR IN (1,2,3)  group by  acno ) re1 " _
                            & " where (a1.acno = in1.acno And a1.acno = re1.acno)  AND A1.ACNO NOT IN ( SELECT  ACNO  FROM  LIMITACCOUNT  " _
                            & " WHERE  STATUS <> 9 AND  RENEWALDATE <= '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) _
                            & "' UNION ALL SELECT  ACNO  FROM  OVERDUEHISTORY  WHERE  overdue > 0 AND TRNDATE = (select max(TRNDATE) from OVERDUEHISTORY where TRNDATE < '" & Me.GetDateStringForSQL(DateSerial(iYear, iMonth, 1), False) & "'))" _
                            & "  UNION ALL" _
                            & "  select  a1.basetype, a1.acno, a1.name, in1.intappl, re1.recov " _
                            & " from (select  ac.basetype, ac.acno, ac.name, am.npacode " _
                            & " from   accounts ac , accountmaster am" _
                            & " where  ac.acno = am.acno" _
                            & "  and (ac.status <> 9 or ac.closingdate > '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) & "')  and  ac.branchcode = 1001 and  ac.basetype  in (4,5)  and  am.npacode < 2)  a1 , " _
                            & " (select  acno, sum(drinterest+penalinterest) as intappl " _
                            & " from  IntAppliedDetails  " _
                            & " where intapplydate =  (select max(intapplydate) from IntAppliedDetails where intapplydate < '" & Me.GetDateStringForSQL(DateSerial(iYear, iMonth, 1), False) & "') group by  acno ) in1 , " _
                            & " (select acno, sum(amount) as recov " _
                            & " from  " & sTrnTableName & "  where BRANCHCODE = 1001 AND STATUS <> 1  AND CRDR IN (1,2,3) group by  ACTYPE, acno ) re1 " _
                            & " where a1.acno = in1.acno and a1.acno = re1.acno AND  A1.ACNO NOT IN ( SELECT  ACNO  FROM LIMITACCOUNT" _
                            & " WHERE STATUS <> 9 AND RENEWALDATE <= '" & Me.GetDateStringForSQL(dLastDayOfMonth, False) _
                            & "' UNION ALL SELECT  oh.ACNO  FROM OVERDUEHISTORY oh WHERE oh.acno not in (select acno  from accounts where  actype in(51,52,57)) " _
                            & " and oh.overdue > 0 AND oh.TRNDATE =" _
                            & " (select max(TRNDATE) from OVERDUEHISTORY" _
                            & " where TRNDATE < '" & Me.GetDateStringForSQL(DateSerial(iYear, iMonth, 1), False) & "'))  order   by a1.basetype, a1.acno "

                End Select

                mDataTable = OpenDataTable(sSQL, "", True)

                If mDataTable.Rows.Count = 0 Then
                    blnData = False
                    GetInterestRecoveryReport = Nothing
                    Exit Function
                End If
                obj.m_Report.Database.Tables(0).SetDataSource(mDataTable)

                Try
                    ' This layout names its bank header object txtBrName rather than txtBankName,
                    ' and the title is the sMessage chosen with the query.
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = sMessage
                    DirectCast(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid
                Catch ex As Exception
                End Try

            End If
            blnData = True
            ' Assigning the function name returns the report just as Return does in the other
            ' methods; the Finally block then runs before control leaves.
            GetInterestRecoveryReport = obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestRecoveryReport", g_modName, True)
        Finally
            sSQL = Nothing
            If Not IsNothing(mDataTable) Then
                mDataTable.Rows.Clear()
                mDataTable = Nothing
            End If
        End Try
    End Function
#End Region

End Class
