' Builds a loan report as of a chosen date for loan accounts whose sanctioned principal meets a
' minimum. It assembles one large SQL query as text, in an Oracle dialect or a non-Oracle dialect
' depending on DBType, and that query returns one row per matching account. Each row carries the
' sanctioned amount, disbursement, overdue amount, last payment details, delay in days and the
' outstanding balance. The rows become the data source of a Crystal Reports template loaded
' through clsCallReport, whose header text objects are then filled in. The shared gStrRepHeader
' must be set before the call, because it is cleared once it has been written into the report.
Option Strict Off
Option Explicit On
Imports GlobalClass = Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Builds the credit-bureau loan report as of pFDate for loan accounts whose sanctioned
    ''' principal is at least pLoanSanc. It returns Nothing with blnData False when no rows
    ''' match, and returns Nothing without changing blnData when the report template does not
    ''' load. Any other error is wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Public Function CIBReport(ByRef blnData As Boolean, ByVal pFDate As Date, ByVal pLoanSanc As Double, ByVal mworkingdate As DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' strDisbursementSel holds one reusable SQL expression for the overdue amount, strAcList
        ' holds the full query, and strFilter holds an optional extra WHERE clause.
        Dim strDisbursementSel, strAcList, strFilter As String
        ' Report loads the template, and its m_Report is the document this function returns.
        Dim Report As New clsCallReport
        strAcList = ""
        ' This placeholder is replaced by the table that OpenDataTable returns, so its initial
        ' value is never read.
        Dim mTable As New DataTable
        strFilter = ""
        ' Any exception in this block, including one from SQL execution, reaches the outer Catch
        ' and is rethrown in wrapped form.
        Try

            Dim strSecLanCheck As String
            strSecLanCheck = ""
            ''CHECK UI CULTURE
            Dim str As System.Globalization.CultureInfo
            ' The name of the thread's current UI culture, for example "en-US", is passed to
            ' GetSubQueryForLang1 when the SecurityNature join is built.
            str = System.Threading.Thread.CurrentThread.CurrentUICulture
            strSecLanCheck = str.TextInfo.CultureName
            str = Nothing

            ' Only a branch code other than HOBRANCHCODE limits the rows to that branch's
            ' accounts. A call made with HOBRANCHCODE has no branch restriction in the WHERE
            ' clause.
            If mbranchcode <> (HOBRANCHCODE) Then
                strFilter &= " and a.branchcode = " & mbranchcode
            End If

            ' The two branches build the same query in two dialects. Oracle uses NVL, ROWNUM over
            ' an ordered inline view, GetDateStringForSQL and date subtraction, while the other
            ' uses isnull, top 1, SQLDATEFORMAT and DateDiff. Any change to one branch must be
            ' repeated in the other, or the report will differ between databases.
            If DBType = GlobalClass.DataBaseTypeEnum.Oracle Then
                ' The overdue expression covers two cases. If the loan matured on or before
                ' pFDate, it is the balance as of pFDate: ClearBalance when the working date
                ' equals pFDate, otherwise the closing balance on pFDate from balances. When that
                ' row is missing, it falls back to the opening balance of the next later balances
                ' row, and failing that to the account's opening balance.
                strDisbursementSel = "(Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & "then (case when '" & GetDateStringForSQL(mworkingdate, False) & "' = '" & GetDateStringForSQL(pFDate, False) & "' then Am.ClearBalance else (select closingbalance= NVL((select NVL(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(pFDate, False) & "'"
                strDisbursementSel &= "), NVL((Select * From (select openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(pFDate, False) & "' order by trndate) Where RowNum<= 1), (select openingbalance from accounts where acno=a.acno)))) "
                strDisbursementSel &= "end) "
                ' For a loan not yet matured, the overdue amount is totDr minus totCr when that is
                ' positive, otherwise 0. For example, 500000 in Crdr > 3 rows minus 420000 in Crdr
                ' < 4 rows gives 80000, while 400000 minus 420000 gives 0.
                strDisbursementSel &= " when ((MonthlyDebit.totDr-MonthlyCredit.TotCr) > 0) then (MonthlyDebit.totDr-MonthlyCredit.TotCr) else 0 end)"
                strDisbursementSel &= ""
                ' The first columns come from the account, its codes, its limit and its security
                ' nature. RecNo is the constant 1 on every row.
                strAcList = "Select SecurityNature.Code as Code, SecurityNature.Descr as SectorName , a.BranchCode, a.Acno, a.Name,AC.BorrowerCode,AC.ActivityCode, "
                ' strDisbursementSel is inlined four times here: as totOverAmount and as the gate
                ' for LastPaymentAmount, LastPaymentDate and PmtDelayDays, which are 0 or null
                ' when it is not positive. Qualifying payments are MonthlyTransactions up to
                ' pFDate plus DailyTransactions on pFDate, with status 0, authorised, Crdr < 4,
                ' type other than 21 and below 26. For matured loans the last payment figures use
                ' LD.Principle and LoanMaturityDate. Otherwise they use the latest qualifying
                ' trndate and the sum of amounts on that date, and UNION drops identical
                ' amount/date/account rows.
                strAcList &= " LM.LimitNature,NVL(DS.Disbursement,0) as Disbursement, (Select * From (select  regiondate from (select disbdate,regiondate from disbursementschedule,regiondatemst r where acno=a.acno and disbdate=englishdate) a order by disbDate desc) Where RowNum <= 1 ) DisbDate, 1 as RecNo,LD.Principle LoanSactionAmt, " & strDisbursementSel & " totOverAmount, " & " Case when " & strDisbursementSel & " > 0 then " & _
                            "(Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & _
                                    " then LD.Principle else " & _
                                " (select sum(Amount) from (select Amount,trndate,acno from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                  " union select Amount,trnDate,acno from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                " ) a where trndate=(Case when (Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & " then Am.ClearBalance when ((MonthlyDebit.totDr-MonthlyCredit.TotCr) > 0) then (MonthlyDebit.totDr-MonthlyCredit.TotCr) else 0 end) > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & " then (LoanMaturityDate) " & _
                          " else ((Select * From (select  trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and crdr< 4 and type <> 21 and type < 26 and trndate ='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc)Where RowNum<=1)) end) end) group by ACNO) " & _
                               " end) else 0 end LastPaymentAmount, " & _
                              "Case when " & strDisbursementSel & " > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & " then (select regiondate from regiondatemst where englishdate=LoanMaturityDate)" & _
                          " else (select regiondate from regiondatemst where englishdate=" & _
                          "(SElect * From (select trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc) Where RowNum <=1)) end) end LastPaymentDate , " & _
                                " Case when " & strDisbursementSel & " > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & GetDateStringForSQL(pFDate, False) & "'" & " then to_Date('" & GetDateStringForSQL(pFDate, False) & "') - to_Date(LoanMaturityDate)" & _
                          " else to_Date('" & GetDateStringForSQL(pFDate, False) & "') - (Select * from (select trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & GetDateStringForSQL(pFDate, False) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc) Where RowNum<=1)" & _
                                " end) " & _
                               "else 0 end" & _
                                " PmtDelayDays, " & _
  " case when '" & GetDateStringForSQL(mworkingdate, False) & "' = '" & GetDateStringForSQL(pFDate, False) & "' then NVL(Am.ClearBalance,0) else " & _
  " (select  NVL((select NVL(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(pFDate, False) & "'" & _
  ") as closingbalance, NVL((Select * From (select openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(pFDate, False) & "' order by trndate)Where RowNum<=1 ), (select openingbalance from accounts where acno=a.acno)))) " & _
  "end totOSAmount,  (Select * from (select regiondate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' and Acno=A.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & GetDateStringForSQL(pFDate, False) & "' and Acno=A.AcNo " & _
                                " ) a,regiondatemst r where a.trndate = r.englishdate order by trndate desc)Where RowNum<=1 )" & _
                          " settlementDate " & _
                          " from accounts  a " & _
                          " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                          " left outer join AccountCodes AC on A.AcNo = AC.AcNo " & _
                          " left outer join (select acno,LimitNature,SecurityCode,sum(amount) as LimitPrincipal from limitaccount l where NVL(Status,0) <> 9 and (select Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(pFDate, False) & "' group by acno,LimitNature,SecurityCode) LM on a.Acno = LM.AcNo " & _
                          "  Left Outer Join " & GetSubQueryForLang1("SecurityNature", strSecLanCheck) & " on LM.SecurityCode = SecurityNature.Code " & _
                          " Left Outer Join (Select Acno, NVL(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule d Where DisbDate <= '" & GetDateStringForSQL(pFDate, False) & "' group by Acno) DS on DS.Acno = a.acno " & _
                          " left outer join (Select Principle,AcNo,LoanMaturityDate from LoanDetails) LD on a.Acno = LD.AcNo " & _
                          " left outer join (select AcNo,sum(Amount) totDr from " & _
                                " MonthlyTransactions" & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr > 3 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' group by AcNo) MonthlyDebit on A.Acno = MonthlyDebit.AcNo " & _
                          " left outer join (select AcNo,sum(Amount) totCr from " & _
                                " MonthlyTransactions" & _
                                " where NVL(status,0)=0 and NVL(Authorised,0)=1 and Crdr < 4 and trndate <='" & GetDateStringForSQL(pFDate, False) & "' group by AcNo) MonthlyCredit on A.Acno = MonthlyCredit.AcNo " & _
                          "  where Basetype in (5) and (a.Status <> 9 and a.openingdate <= '" & GetDateStringForSQL(pFDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(pFDate, False) & "' and a.Status = 9))  " & _
                            " and LD.Principle >= " & pLoanSanc & strFilter & _
                            " and (case when '" & GetDateStringForSQL(mworkingdate, False) & "' = '" & GetDateStringForSQL(pFDate, False) & "' then NVL(Am.ClearBalance,0) else (select closingbalance= NVL((select NVL(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(mworkingdate, False) & "'"
                ' Closes the nonzero-balance filter, which uses mworkingdate rather than pFDate
                ' for its balances lookup. The result is ordered by account number so that each
                ' account's rows stay together in the report.
                strAcList &= "), NVL((Select * from(select openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(mworkingdate, False) & "' order by trndate)Where RowNum<=1), (select openingbalance from accounts where acno=a.acno)))) end) <> 0 " & _
                         " order by a.acno"
            Else
                ' This is the non-Oracle form of the same overdue expression, with isnull and top
                ' 1 in place of NVL and ROWNUM. The dates are formatted with SQLDATEFORMAT(False)
                ' instead of GetDateStringForSQL.
                strDisbursementSel = "(Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & "then (case when '" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "' = '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' then Am.ClearBalance else (select closingbalance= isnull((select isnull(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & pFDate.ToString(SQLDATEFORMAT(False)) & "'"
                ' The fallback order matches the Oracle form: closing balance on pFDate, then the
                ' opening balance of the earliest later balances row, then the opening balance
                ' stored on the account.
                strDisbursementSel &= "), isnull((select top 1 openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & pFDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) "
                strDisbursementSel &= "end) "
                ' Debits are summed from Crdr > 3 rows and credits from Crdr < 4 rows in the
                ' MonthlyDebit and MonthlyCredit joins, both limited to trndate on or before
                ' pFDate.
                strDisbursementSel &= " when ((MonthlyDebit.totDr-MonthlyCredit.TotCr) > 0) then (MonthlyDebit.totDr-MonthlyCredit.TotCr) else 0 end)"
                strDisbursementSel &= ""
                ' The column aliases must match the fields the report template binds to, so
                ' renaming any of them affects the layout loaded later.
                strAcList = "Select SecurityNature.Code as Code, SecurityNature.Descr as SectorName , a.BranchCode, a.Acno, a.Name,AC.BorrowerCode,AC.ActivityCode, "
                ' PmtDelayDays is DateDiff in days from LoanMaturityDate, or from the latest
                ' qualifying payment date, to pFDate. A last payment 14 days before pFDate gives
                ' 14. Rows come from Basetype 5 accounts that are open and opened by pFDate, or
                ' closed with a closing date after pFDate. LD.Principle >= pLoanSanc also drops
                ' accounts with no LoanDetails row, because a null comparison is not true. The
                ' limit join groups by LimitNature and SecurityCode, so one account can produce
                ' several rows.
                strAcList &= " LM.LimitNature,isnull(DS.Disbursement,0) as Disbursement, (select top 1 regiondate from (select disbdate,regiondate from disbursementschedule,regiondatemst r where acno=a.acno and disbdate=englishdate) a order by disbDate desc)  DisbDate, 1 as RecNo,LD.Principle LoanSactionAmt, " & strDisbursementSel & " totOverAmount, " & " Case when " & strDisbursementSel & " > 0 then " & _
                            "(Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                                    " then LD.Principle else " & _
                                " (select sum(Amount) from (select Amount,trndate,acno from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                  " union select Amount,trnDate,acno from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                " ) a where trndate=(Case when (Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & " then Am.ClearBalance when ((MonthlyDebit.totDr-MonthlyCredit.TotCr) > 0) then (MonthlyDebit.totDr-MonthlyCredit.TotCr) else 0 end) > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & " then (LoanMaturityDate) " & _
                          " else ((select top 1 trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and crdr< 4 and type <> 21 and type < 26 and trndate ='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc)) end) end) group by ACNO) " & _
                               " end) else 0 end LastPaymentAmount, " & _
                              "Case when " & strDisbursementSel & " > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & " then (select regiondate from regiondatemst where englishdate=LoanMaturityDate)" & _
                          " else (select regiondate from regiondatemst where englishdate=" & _
                          "(select top 1 trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc)) end) end LastPaymentDate , " & _
                                " Case when " & strDisbursementSel & " > 0 " & _
                          " then (Case when LD.LoanMaturityDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & " then DateDiff(dd,LoanMaturityDate,'" & pFDate.ToString(SQLDATEFORMAT(False)) & "')" & _
                          " else DateDiff(dd,(select top 1 trndate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=a.Acno " & _
                                " ) a order by trndate desc),'" & pFDate.ToString(SQLDATEFORMAT(False)) & "')" & _
                                " end) " & _
                               "else 0 end" & _
                                " PmtDelayDays, " & _
" case when '" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "' = '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' then isnull(Am.ClearBalance,0) else " & _
" (select closingbalance= isnull((select isnull(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & pFDate.ToString(SQLDATEFORMAT(False)) & "'" & _
"), isnull((select top 1 openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & pFDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) " & _
"end totOSAmount,  (select top 1 regiondate from (select trndate from " & _
                                " MonthlyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=A.Acno " & _
                                  " union select trndate from " & _
                                " DailyTransactions " & _
                                " MT " & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and type <> 21 and type < 26 and trndate ='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and Acno=A.AcNo " & _
                                " ) a,regiondatemst r where a.trndate = r.englishdate order by trndate desc)" & _
                          " settlementDate " & _
                          " from accounts  a " & _
                          " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                          " left outer join AccountCodes AC on A.AcNo = AC.AcNo " & _
                          " left outer join (select acno,LimitNature,SecurityCode,sum(amount) as LimitPrincipal from limitaccount l where isnull(Status,0) <> 9 and (select Openingdate from accounts where l.acno=acno) <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' group by acno,LimitNature,SecurityCode) LM on a.Acno = LM.AcNo " & _
                          "  Left Outer Join " & GetSubQueryForLang1("SecurityNature", strSecLanCheck) & " on LM.SecurityCode = SecurityNature.Code " & _
                          " Left Outer Join (Select Acno, isnull(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule d Where DisbDate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' group by Acno) DS on DS.Acno = a.acno " & _
                          " left outer join (Select Principle,AcNo,LoanMaturityDate from LoanDetails) LD on a.Acno = LD.AcNo " & _
                          " left outer join (select AcNo,sum(Amount) totDr from " & _
                                " MonthlyTransactions" & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr > 3 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' group by AcNo) MonthlyDebit on A.Acno = MonthlyDebit.AcNo " & _
                          " left outer join (select AcNo,sum(Amount) totCr from " & _
                                " MonthlyTransactions" & _
                                " where isnull(status,0)=0 and isnull(Authorised,0)=1 and Crdr < 4 and trndate <='" & pFDate.ToString(SQLDATEFORMAT(False)) & "' group by AcNo) MonthlyCredit on A.Acno = MonthlyCredit.AcNo " & _
                          "  where Basetype in (5) and (a.Status <> 9 and a.openingdate <= '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' or (a.closingdate > '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' and a.Status = 9))  " & _
                            " and LD.Principle >= " & pLoanSanc & strFilter & _
                            " and (case when '" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "' = '" & pFDate.ToString(SQLDATEFORMAT(False)) & "' then isnull(Am.ClearBalance,0) else (select closingbalance= isnull((select isnull(closingbalance,0) from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate='" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "'"
                ' The last condition keeps only accounts whose balance at mworkingdate is nonzero.
                ' That balance is ClearBalance when the working date equals pFDate, and otherwise
                ' comes from the same balances fallback.
                strAcList &= "), isnull((select top 1 openingbalance from balances where acno=a.acno and a.branchcode=" & mbranchcode & " and trndate>'" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) end) <> 0 " & _
                         " order by a.acno"
            End If

            ' The complete SQL text is written to the log under the function name before it runs,
            ' which helps when comparing output from the two dialects.
            AddToLog("CIBReport", strAcList)

            ' Every row returned by the query becomes report data as it is; no further filtering
            ' or aggregation happens in code.
            mTable = OpenDataTable(strAcList, "", True)

            ' With no matching rows the caller gets Nothing and blnData False, and no report
            ' template is loaded.
            If mTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Only a successful GetReport leads to the template being filled. A failure returns
            ' Nothing and leaves blnData as the caller passed it.
            If Report.GetReport(10186, GlobalClass.RptFileTypeEnum.PDF, True) Then
                Try
                    ' Any exception while the template is filled is caught by the empty Catch
                    ' below, so blnData is still set True and the report is returned.
                    With Report.m_Report
                        ' The whole DataTable becomes the source of the template's first table, so
                        ' its column names must match the fields in the template.
                        .Database.Tables(0).SetDataSource(mTable)
                        ' The header objects are located by name in the first section of the
                        ' second area of the report definition.
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtBrName"),  _
                                        CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The date and time shown come from the machine's local clock at
                        ' generation time, not from mworkingdate.
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysDate"),  _
                         CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' The user line combines the user id and the terminal number, for example
                        ' "User : abc/3".
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtUserID"),  _
                            CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & userid & "/" & CStr(terminalid)
                        ' The shared header text is cleared after use, so the next report needs it
                        ' assigned again before it is built.
                        gStrRepHeader = ""
                        ' The title shows the regiondate looked up for pFDate in yyyy/MM/dd form,
                        ' followed by pFDate itself in MM/dd/yyyy form.
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), _
                                        CrystalDecisions.CrystalReports.Engine.TextObject).Text = "CIB LOAN REPORT AS ON " & CDate(ExecuteScalar("select regiondate from regiondatemst where englishdate='" & pFDate.ToString(SQLDATEFORMAT(False)) & "'", True)).ToString("yyyy/MM/dd") & "  " & pFDate.ToString("MM/dd/yyyy")

                    End With
                Catch ex As Exception
                End Try

            Else
                ' A failed template load ends the function here without touching blnData.
                Return Nothing
            End If
            ' This point is reached only after rows were found and the template loaded, even if
            ' filling the header text failed.
            blnData = True
            ' The caller receives the filled ReportDocument owned by Report.
            Return Report.m_Report
        Catch ex As Exception
            ' The exception is wrapped with the function name and g_modName before it is rethrown,
            ' so callers see it in LANVOVEXError's form rather than the raw exception.
            Throw LANVOVEXError(ex, "CIBReport", g_modName, True)
        End Try
    End Function

End Class
