' Builds Crystal Reports documents for borrowing and advance accounts: a borrowing ledger
' statement or a ledger-wise daily position, and an instalment repayment schedule. Each method
' writes SQL in an Oracle form or a SQL Server form chosen by DBType, fills a DataTable through
' OpenDataTable, loads a layout through clsCallReport.GetReport, sets header text objects and
' formula fields, and binds the table as the report's data source. Both methods return Nothing
' when the query is empty or the layout does not load. Exceptions are wrapped by LANVOVEXError and
' rethrown. The daily-position path must run its two queries in order, because the second reads
' the working table that the first creates.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.FileSystem
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Global Declarations"

#End Region

    ''' <summary>
    ''' When mProgId is EVBEFENLedgerStatement this builds the borrowing account ledger statement. Any
    ''' other value builds the ledger-wise daily position for dStDate. The function returns Nothing
    ''' when the query yields no rows or the layout cannot be loaded.
    ''' </summary>
    Public Function GetEVBEFENLedgerStatement(ByRef blnData As Boolean, ByVal iFromType As String, ByVal iToType As String, ByVal dStDate As Date, ByVal mProgId As Integer, ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, Optional ByVal dToDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Working table name, used only by the daily-position branch.
        Dim tblName As String
        ' Supplies the layout through GetReport; its m_Report is the document returned on success.
        Dim tmpReport As New clsCallReport
        Dim myReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tblEVBEFENLedgerStat As DataTable

        Dim tmpStrQry As String

        Try
            ' Both branches bind their table to Tables(0) of the loaded layout and then fall
            ' through to the shared success steps at the end of the Try block.
            If mProgId = ProgIdEnum.EVBEFENLedgerStatement Then
                ' Oracle form: inline1 and inline2 give one row per account through ROWNUM < 2.
                ' The opening balance comes from balances rows on or after dStDate, falling back
                ' to accounts.openingbalance. The interest rate comes from ratetype 2 rows,
                ' falling back to 0. Val turns the type bounds into numbers, so "12abc" becomes 12
                ' and non-numeric text becomes 0.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' The crdr column decides the side: crdr up to 3 puts the amount in credit,
                    ' and anything above 3 puts it in debit. For example, crdr 5 with amount 100
                    ' gives credit 0 and debit 100.
                    tmpStrQry = " with inline1 as " & _
                    "(SELECT   acno," & _
                    "openingbalance " & _
                    "       FROM balances" & _
                    " WHERE trndate >= '" & GetDateStringForSQL(dStDate, False) & "' ORDER BY trndate), " & _
                    " inline2 as " & _
                    "(SELECT   acno," & _
                    "NVL (rate1, 0) AS rate1 " & _
                    "       FROM intratemaster WHERE ratetype = 2 ORDER BY startingdate)  " & _
                    "SELECT   AT.code, AUTO, trndate, particulars, CASE WHEN crdr <= 3 THEN amount ELSE 0 END credit, " & _
                    "CASE WHEN crdr > 3 THEN amount ELSE 0 END debit, accountname, " & _
                    "         NVL ((SELECT inline1.openingbalance " & _
                    "                 FROM inline1 WHERE inline1.acno = a.acno AND ROWNUM < 2), a.openingbalance) AS opbal, a.acno, " & _
                    "         (SELECT NVL (inline2.rate1, 0) as rate1 " & _
                    "                 FROM inline2 WHERE inline2.acno = a.acno AND ROWNUM < 2) AS intrate, a.NAME " & _
                    "    FROM monthlytransactions d, accounttype AT, accounts a " & _
                    "   WHERE AT.code BETWEEN " & Val(iFromType) & " and " & Val(iToType) & _
                    "     AND a.acno = d.acno " & _
                    "     AND d.actype = AT.code " & _
                    "     AND d.status = 0 " & _
                    "     AND d.authorised = 1 " & _
                    "     AND d.trndate BETWEEN '" & GetDateStringForSQL(dStDate, False) & "' AND '" & GetDateStringForSQL(dToDate, False) & "' "

                    ' The dailytransactions rows are added with UNION ALL only when the range ends
                    ' on the working date. Any other range reads monthlytransactions alone.
                    If dToDate = mWorkingDate Then
                        tmpStrQry = tmpStrQry & " Union all " & _
                        " SELECT   AT.code, AUTO, trndate, particulars, CASE WHEN crdr <= 3 THEN amount ELSE 0 END credit, " & _
                        "CASE WHEN crdr > 3 THEN amount ELSE 0 END debit, accountname, " & _
                        "         NVL ((SELECT inline1.openingbalance " & _
                        "                 FROM inline1 WHERE inline1.acno = a.acno AND ROWNUM < 2), a.openingbalance) AS opbal, a.acno, " & _
                        "         (SELECT   NVL (inline2.rate1, 0) AS rate1 " & _
                        "                 FROM inline2 WHERE inline2.acno = a.acno AND ROWNUM < 2) AS intrate, a.NAME " & _
                        "    FROM dailytransactions d, accounttype AT, accounts a " & _
                        "   WHERE AT.code BETWEEN " & Val(iFromType) & " and " & Val(iToType) & _
                        "     AND a.acno = d.acno " & _
                        "     AND d.actype = AT.code " & _
                        "     AND d.status = 0 " & _
                        "     AND d.authorised = 1 " & _
                        "     AND d.trndate BETWEEN '" & GetDateStringForSQL(dStDate, False) & "' AND '" & GetDateStringForSQL(dToDate, False) & _
                        "'  ORDER BY code, trndate, AUTO "
                    End If
                Else
                    ' SQL Server form: iFromType is matched as text against the part of oldacno
                    ' before the first hyphen, so oldacno "AB-123" matches "AB". iToType is not
                    ' used here. Single quotes are doubled before the text is embedded. Only
                    ' account types with isborrowertype = 1 are read. OpBal is the sum, over all
                    ' mapped accounts with that prefix, of the balances row at each account's
                    ' earliest trndate on or after dStDate.
                    tmpStrQry = "Select at.code, Auto, TrnDate, Particulars, case when crdr <= 3 then Amount else 0 end Credit, " & _
                    "case when crdr >3 then Amount else 0 end Debit, AccountName + ' ' + left(oldacno, charindex('-',oldacno) - 1) as AccountName, " & _
                    " (Select sum(isnull(b.Openingbalance,a.openingbalance)) From balances b, Accountmapping am, Accounts a, Accounttype at where a.actype = at.code and isnull(at.isborrowertype ,0) = 1 and b.acno = am.acno and left(oldacno, charindex('-',oldacno) - 1) = '" & Replace(iFromType, "'", "''") & "' and a.acno = b.acno and b.trndate = (Select Min(trndate) from Balances c where c.acno = a.acno and c.trndate >= '" & GetDateStringForSQL(dStDate, False) & "')) as OpBal, " & _
                    " a.Acno,(select top 1 isnull(rate1,0) from Intratemaster where acno=a.acno and ratetype = 2 order by startingdate) as IntRate,a.Name " & _
                    " ,cast('" & dStDate.ToString(SQLDATEFORMAT(False)) & "' as Datetime) as StartDate,cast('" & dToDate.ToString(SQLDATEFORMAT(False)) & "' as Datetime) as EndDate " & _
                    " From MonthlyTransactions D, Accounttype at, Accounts A , AccountMapping am " & _
                    " where A.Acno = d.acno And d.actype = at.code And D.Status = 0 And d.Authorised = 1 And D.TrnDate Between '" & GetDateStringForSQL(dStDate, False) & "' and '" & GetDateStringForSQL(dToDate, False) & "' and a.acno = am.acno and left(oldacno, charindex('-',oldacno) - 1) = '" & Replace(iFromType, "'", "''") & "'  and isnull(at.isborrowertype ,0) = 1 "
                    ' Same rule as the Oracle form: today's rows from DailyTransactions are
                    ' appended only when dToDate equals the working date.
                    If dToDate = mWorkingDate Then
                        tmpStrQry = tmpStrQry & " Union all " & _
                        "Select at.code, Auto, TrnDate, Particulars, case when crdr <= 3 then Amount else 0 end Credit, " & _
                        "case when crdr >3 then Amount else 0 end Debit, AccountName + ' ' + left(oldacno, charindex('-',oldacno) - 1) as AccountName,  " & _
                        " (Select sum(isnull(b.Openingbalance,a.openingbalance)) From balances b, Accountmapping am, Accounts a, Accounttype at where a.actype = at.code and isnull(at.isborrowertype ,0) = 1 and b.acno = am.acno and left(oldacno, charindex('-',oldacno) - 1) = '" & Replace(iFromType, "'", "''") & "' and a.acno = b.acno and b.trndate = (Select Min(trndate) from Balances c where c.acno = a.acno and c.trndate >= '" & GetDateStringForSQL(dStDate, False) & "')) as OpBal, " & _
                        " a.Acno,(select top 1 isnull(rate1,0) from Intratemaster where acno=a.acno and ratetype = 2 order by startingdate) as IntRate,A.Name " & _
                        ", cast('" & dStDate.ToString(SQLDATEFORMAT(False)) & "' as Datetime) as StartDate,cast('" & dToDate.ToString(SQLDATEFORMAT(False)) & "' as Datetime) as EndDate " & _
                        " From DailyTransactions D, Accounttype at, Accounts A , Accountmapping am " & _
                        " where A.Acno = d.acno And d.actype = at.code And D.Status = 0 And d.Authorised = 1 And D.TrnDate Between '" & GetDateStringForSQL(dStDate, False) & "' and '" & GetDateStringForSQL(dToDate, False) & "' and a.acno = am.acno and left(oldacno, charindex('-',oldacno) - 1) = '" & Replace(iFromType, "'", "''") & "'  and isnull(at.isborrowertype ,0) = 1 "
                    End If
                    ' This ORDER BY applies to the whole result, union included. Rows are sorted
                    ' by type code, then date, then Auto.
                    tmpStrQry = tmpStrQry & " order by at.code, TrnDate, Auto"
                End If

                tblEVBEFENLedgerStat = OpenDataTable(tmpStrQry, tblEVBEFENLedgerStat, "", True)
                ' An empty result sets blnData to False and returns Nothing before any layout is
                ' loaded.
                If tblEVBEFENLedgerStat.Rows.Count <= 0 Then
                    blnData = False
                    myReportDocument = Nothing
                    GoTo Exit_Function
                End If

                ' If the layout fails to load, the method returns Nothing and leaves blnData as
                ' the caller passed it.
                If tmpReport.GetReport(ReportId.BorrAcLedgerSt, EnumClass.RptFileTypeEnum.RPTPreview, True) Then


                    ' This inner Try swallows errors from missing text objects or formula fields,
                    ' so data is still bound. Any assignments after the one that fails are
                    ' skipped.
                    Try
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Borrowing Account Ledger Statement From Date : " & dStDate.ToString("dd/MM/yyyy") & " To : " & dToDate.ToString("dd/MM/yyyy")

                        ' CStr formats these dates with the current culture, unlike the fixed
                        ' dd/MM/yyyy format used in the title.
                        tmpReport.m_Report.DataDefinition.FormulaFields("StartDate").Text = CStr(dStDate)
                        tmpReport.m_Report.DataDefinition.FormulaFields("EndDate").Text = CStr(dToDate)
                    Catch ex As Exception

                    End Try

                Else
                    myReportDocument = Nothing
                    GoTo Exit_Function

                End If

                ' Binds the fetched table as the main report's data source.
                tmpReport.m_Report.Database.Tables(0).SetDataSource(tblEVBEFENLedgerStat)

            Else
                ' The name joins "#", the 12-hour time as hhmmss, a value from 0 to 999 from Rnd,
                ' and the terminal id. For example, at 02:15:30 with Rnd 0.4567 on terminal 7, the
                ' name is "#TmpLedgerStat0215304567". On SQL Server the leading # makes it a
                ' temporary table.
                tblName = "#TmpLedgerStat" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & mTerminalID
                ' Oracle builds the working table with CREATE TABLE AS SELECT, and SQL Server uses
                ' SELECT INTO. Both sum credits and debits per account type with basetype 5, using
                ' (+) or *= outer-join syntax on the GL account and the transactions.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' A start date equal to the working date reads DailyTransactions. Any other
                    ' date reads the month table named by GetTrnMonthTableName(dStDate, True).
                    If dStDate = mWorkingDate Then
                        tmpStrQry = "Create table " & tblName & " as Select at.code, at.accountname, " & _
                        "sum(case when crdr <= 3 then Amount else 0 end) as Credit , sum(case when crdr > 3 then Amount else 0 end) as Debit, " & _
                        " NVL((select * from (Select OpeningBalance From Balances where BranchCode = 9999 and Balances.Acno = GLAccountNumber and Trndate >='" & GetDateStringForSQL(dStDate, False) & "' Order By TrnDate) where rownum < 2 ),A.OpeningBalance) as OpeningBalance " & _
                        " From DailyTransactions d, Accounttype at , Accounts A where at.glaccountnumber = a.acno(+) and at.code = d.actype(+) and d.status = 0 and d.Authorised = 1 and at.basetype = 5 group by at.accountname, at.code, at.glaccountnumber, a.OpeningBalance"
                    Else
                        tmpStrQry = "Create table " & tblName & " as Select at.code, at.accountname, " & _
                        "sum(case when crdr <= 3 then Amount else 0 end) as Credit , sum(case when crdr > 3 then Amount else 0 end) as Debit, " & _
                        " NVL((select * from (Select OpeningBalance From Balances where BranchCode = 9999 and Balances.Acno = GLAccountNumber and Trndate >='" & GetDateStringForSQL(dStDate, False) & "' Order By TrnDate) where rownum < 2  ),A.OpeningBalance) as OpeningBalance " & _
                        " From " & GetTrnMonthTableName(dStDate, True) & " d, Accounttype at , Accounts A where at.glaccountnumber = a.acno(+) and at.code = d.actype(+) and d.status = 0 and d.Authorised = 1 and at.basetype = 5 " & _
                        "group by at.accountname, at.code, at.glaccountnumber, a.OpeningBalance"
                    End If
                Else
                    ' Same aggregation in the SQL Server dialect, using TOP 1 and the *= outer
                    ' join.
                    If dStDate = mWorkingDate Then
                        tmpStrQry = "Select at.code, at.accountname, " & _
                        "sum(case when crdr <= 3 then Amount else 0 end) as Credit , sum(case when crdr > 3 then Amount else 0 end) as Debit, " & _
                        " isnull((Select Top 1 OpeningBalance From Balances where BranchCode = 9999 and Balances.Acno = GLAccountNumber and Trndate >='" & GetDateStringForSQL(dStDate, False) & "' Order By TrnDate),A.OpeningBalance) as OpeningBalance into " & tblName & " " & _
                        " From DailyTransactions d, Accounttype at , Accounts A where at.glaccountnumber *= a.acno and at.code *= d.actype and d.status = 0 and d.Authorised = 1 and at.basetype = 5 " & _
                        "group by at.accountname, at.code, at.glaccountnumber, a.OpeningBalance"
                    Else
                        tmpStrQry = "Select at.code, at.accountname, " & _
                        "sum(case when crdr <= 3 then Amount else 0 end) as Credit , sum(case when crdr > 3 then Amount else 0 end) as Debit, " & _
                        " isnull((Select Top 1 OpeningBalance From Balances where BranchCode = 9999 and Balances.Acno = GLAccountNumber and Trndate >='" & GetDateStringForSQL(dStDate, False) & "' Order By TrnDate),A.OpeningBalance) as OpeningBalance into " & tblName & " " & _
                        " From " & GetTrnMonthTableName(dStDate, True) & " d, Accounttype at , Accounts A where at.glaccountnumber *= a.acno and at.code *= d.actype and d.status = 0 and d.Authorised = 1 and at.basetype = 5 " & _
                        "group by at.accountname, at.code, at.glaccountnumber, a.OpeningBalance"
                    End If
                End If
                ' Runs the create statement. The table returned here is replaced by the next call.
                tblEVBEFENLedgerStat = OpenDataTable(tmpStrQry, tblEVBEFENLedgerStat, "", False)

                ' The working table is read twice: once for each non-borrower type in the code
                ' range, and once for the type named by its borroweractype. For example, type 20
                ' with borroweractype 120 returns type 20's sums next to type 120's sums as
                ' BorrCredit, BorrDebit and BorrrOpBal. The join to a1 is inner, so a type whose
                ' borroweractype has no working row is dropped.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    tmpStrQry = "Select at.code, at.accountname, a.credit, a.debit, a.openingbalance, a1.credit as BorrCredit, a1.debit as BorrDebit, a1.openingbalance as BorrrOpBal " & _
                    "From " & tblName & " a, Accounttype At, " & tblName & " a1 where at.code = a.code(+) and at.IsBorrowerType = 0 and a1.code = at.borroweractype and at.code between " & Val(iFromType) & " and " & Val(iToType) & " Order by at.code"

                Else
                    tmpStrQry = "Select at.code, at.accountname, a.credit, a.debit, a.openingbalance, a1.credit as BorrCredit, a1.debit as BorrDebit, a1.openingbalance as BorrrOpBal " & _
                    "From " & tblName & " a, Accounttype At, " & tblName & " a1 where at.code *= a.code and at.IsBorrowerType = 0 and a1.code = at.borroweractype and at.code between " & Val(iFromType) & " and " & Val(iToType) & " Order by at.code"

                End If
                tblEVBEFENLedgerStat = OpenDataTable(tmpStrQry, tblEVBEFENLedgerStat, "", True)

                ' As in the ledger branch, an empty result sets blnData to False and returns
                ' Nothing.
                If tblEVBEFENLedgerStat.Rows.Count <= 0 Then
                    blnData = False
                    myReportDocument = Nothing
                    GoTo Exit_Function
                End If

                ' This branch uses the EVBEFENDailyPos layout in preview mode. Only the date in
                ' the title changes, and no formula fields are set.
                If tmpReport.GetReport(ReportId.EVBEFENDailyPos, EnumClass.RptFileTypeEnum.RPTPreview, True) Then

                    Try
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Ledger Wise Daily Position on : " & dStDate.ToString("dd/MM/yyyy")

                    Catch ex As Exception

                    End Try


                Else
                    myReportDocument = Nothing
                    GoTo Exit_Function

                End If

                ' Binds the joined result to the daily-position layout.
                tmpReport.m_Report.Database.Tables(0).SetDataSource(tblEVBEFENLedgerStat)

            End If

            ' Shared success path for both branches: it reports that data was found and hands back
            ' the loaded document.
            blnData = True
            myReportDocument = tmpReport.m_Report

            ' Only the local references are cleared. The document stays reachable through
            ' myReportDocument.
            tblEVBEFENLedgerStat = Nothing
            tmpReport = Nothing

        Catch ex As Exception
            ' Any exception is rethrown through LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "GetEVBEFENLedgerStatement", g_modName, True)
        End Try

' The GoTo exits land here with myReportDocument set to Nothing.
Exit_Function:
        Return myReportDocument

    End Function

    ''' <summary>
    ''' Builds the repayment schedule for the instalments of accounts in mFromAcno to mToAcno whose
    ''' instalment date falls between mStdate and mEnddate. Optional filters narrow it by account
    ''' kind, paid state, extended flag and customer range. The bank-wise and detail flags choose
    ''' the layout, its grouping formulas and which subreport is bound. blnData and a Nothing result
    ''' follow the same rules as the ledger statement.
    ''' </summary>
    Public Function GetEVBEFENBorrLoanRepay(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, _
                                         ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                         Optional ByVal mBankWise As Short = 0, Optional ByVal mPaidUnPaidInst As Short = 0, Optional ByVal mAdvanceBorro As Short = 0, _
                                         Optional ByVal mDetail As Short = 0, Optional ByVal mbranchcode As Int32 = 1001, _
                                         Optional ByVal mStdate As Date = Nothing, Optional ByVal mEnddate As Date = Nothing, Optional ByVal mStCustno As Integer = 0, Optional ByVal mEndCustno As Integer = 0, Optional ByVal mExtended As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim tmpReport As New clsCallReport
        Dim myReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tblBorrLoanRepayEVBEFEN As DataTable
        Dim tblSubRepDS As Data.DataTable
        ' Both conditions stay empty unless a matching option is chosen, and an empty condition
        ' adds no filter.
        Dim strCondition1 As String = String.Empty
        Dim strCondition2 As String = String.Empty
        Dim mProgID As Int64

        Dim tmpStrQry As String

        Try

            ' Advance accounts are types with a nonzero borroweractype, and borrowing accounts are
            ' types with isborrowertype = 1. Any other value leaves account types unfiltered.
            If mAdvanceBorro = BorrorAdv.AdvanceAccounts Then
                strCondition1 = " and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 "
            ElseIf mAdvanceBorro = BorrorAdv.BorrowingAccounts Then
                strCondition1 = "and " & GetIsNullForSQL() & "(at.isborrowertype,0) = 1"
            End If

            ' The paid state is read from PaymentDate: a non-null date means paid, and null means
            ' unpaid. Any other value keeps both.
            If mPaidUnPaidInst = EnumClass.LoanReport.PaidInstallments Then
                strCondition2 = " and lr.PaymentDate is not null  "
            ElseIf mPaidUnPaidInst = EnumClass.LoanReport.UnPaidInstallments Then
                strCondition2 = " and lr.PaymentDate is null"
            End If

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Detail and PaidDetail are embedded as constant columns so the layout can read
                ' the options. Rate1 takes the ratetype 2 row with the highest Auto for the
                ' account across all branches, then requires it to be in mbranchcode. If that row
                ' is in another branch, Rate1 becomes 0. A missing NoofAutomaticRenewal reads as
                ' 999.
                tmpStrQry = " Select a.EefcaPer,acmap.OldAcNo, 0 as Extended,c.code as CustCode,c.Name as CustName," & mDetail & " as Detail, " & mPaidUnPaidInst & " as PaidDetail, " & _
                " A.Acno, At.AccountName, A.Name, A.OpeningDate, " & _
                "LD.Principle, LR.SerialNo, LR.InstalmentDate, LR.Amount as InstAmount, LR.PaymentDate,at.alphacode " & _
                " ," & GetIsNullForSQL() & "((select rate1 from intratemaster i1 where acno = a.acno and ratetype = 2 and branchcode = " & _
                mbranchcode & " and auto = (Select max(Auto) From IntRatemaster i2 where i1.acno = i2.acno and i1.ratetype = i2.ratetype)),0) as Rate1" & _
                " ,CreditAmount," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal" & _
                " from Accounts A left Outer Join AccountMapping acmap on (A.AcNo = acmap.AcNo) , Accounttype at, LoanDetails LD, LoanRepaymentsschedule LR,customer c " & _
                " where A.Actype = at.Code " & _
                "and a.acno = LD. Acno " & _
                "and A.Acno = LR.Acno " & _
                " and A.Acno between " & mFromAcno & " and " & mToAcno & _
                " and  lr.InstalmentDate between '" & GetDateStringForSQL(mStdate, False) & "' and '" & GetDateStringForSQL(mEnddate, False) & "' " & _
                " and a.customernumber = c.code  " & _
                strCondition1 & "  " & strCondition2 & IIf(mExtended, IIf(Not mPaidUnPaidInst = 0, " and isnull(lr.Extended,0)  = 1", " "), " ") & " "


            Else
                ' SQL Server form: Rate1 is the first row returned for the account, ratetype 2 and
                ' mbranchcode, or 0 if there is none. The rest of the query matches the Oracle
                ' form.
                tmpStrQry = " Select a.EefcaPer,acmap.OldAcNo,   0 as Extended,c.code as CustCode,c.Name as CustName," & mDetail & " as Detail, " & mPaidUnPaidInst & " as PaidDetail, " & _
                " A.Acno, At.AccountName, A.Name, A.OpeningDate, " & _
                "LD.Principle, LR.SerialNo, LR.InstalmentDate, LR.Amount as InstAmount, LR.PaymentDate,at.alphacode " & _
                " ,Rate1 = " & GetIsNullForSQL() & "((select top 1 rate1 from intratemaster where acno = a.acno and ratetype = 2 and branchcode = " & _
                mbranchcode & " ),0) " & _
                " ,CreditAmount," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal" & _
                " from Accounts A left Outer Join AccountMapping acmap on (A.AcNo = acmap.AcNo) , Accounttype at, LoanDetails LD, LoanRepaymentsschedule LR,customer c " & _
                " where A.Actype = at.Code " & _
                "and a.acno = LD. Acno " & _
                "and A.Acno = LR.Acno " & _
                " and A.Acno between " & mFromAcno & " and " & mToAcno & _
                " and  lr.InstalmentDate between '" & GetDateStringForSQL(mStdate, False) & "' and '" & GetDateStringForSQL(mEnddate, False) & "' " & _
                " and a.customernumber = c.code  " & _
                strCondition1 & "  " & strCondition2 & IIf(mExtended, IIf(Not mPaidUnPaidInst = 0, " and isnull(lr.Extended,0)  = 1", " "), " ") & " "

            End If

            ' The customer range is applied only when both bounds are nonzero. For example, 0 to
            ' 500 adds no customer filter.
            If Not mStCustno = 0 And Not mEndCustno = 0 Then
                tmpStrQry = tmpStrQry & " and c.Code between  " & mStCustno & " and " & mEndCustno
            End If

            ' Rows are sorted by instalment date, whichever filters were applied.
            tmpStrQry = tmpStrQry & "  Order by LR.InstalmentDate"


            tblBorrLoanRepayEVBEFEN = OpenDataTable(tmpStrQry, tblBorrLoanRepayEVBEFEN, "", True)

            If tblBorrLoanRepayEVBEFEN.Rows.Count <= 0 Then
                blnData = False
                myReportDocument = Nothing
                GoTo Exit_Function
            End If

            ' Layout choice: bank-wise 1 with detail 0 gives EVBEFENBorLoanRepaymentSche, and with
            ' any nonzero detail gives BorrLoanRepayScheDetail. Any other bank-wise value gives
            ' EVBEFENLoanRepaymentSche for detail 0 and LoanRepaymentSCheduleEVBEFENDetail
            ' otherwise.
            If mBankWise = 1 Then
                If mDetail = 0 Then
                    mProgID = ReportId.EVBEFENBorLoanRepaymentSche
                Else
                    mProgID = ReportId.BorrLoanRepayScheDetail
                End If
            Else
                If mDetail = 0 Then
                    mProgID = ReportId.EVBEFENLoanRepaymentSche
                Else
                    mProgID = ReportId.LoanRepaymentSCheduleEVBEFENDetail

                End If
            End If


            ' This report loads in print mode, while the ledger reports load in preview mode. If
            ' loading fails, the method returns Nothing with blnData unchanged.
            If tmpReport.GetReport(mProgID, EnumClass.RptFileTypeEnum.RPTPrint, True) Then

                Try
                    ' For detail 1, bank-wise 1 groups by customer code and then alphacode, while
                    ' bank-wise 2 groups by rate and then customer code. Other combinations keep
                    ' the layout's own grouping formulas.
                    If mBankWise = 1 And mDetail = 1 Then
                        tmpReport.m_Report.DataDefinition.FormulaFields("Grptype1").Text = "{Command.CustCode}"
                        tmpReport.m_Report.DataDefinition.FormulaFields("Grptype2").Text = "{Command.Alphacode}"
                    ElseIf mBankWise = 2 AndAlso mDetail = 1 Then
                        tmpReport.m_Report.DataDefinition.FormulaFields("Grptype1").Text = "{Command.Rate1}"
                        tmpReport.m_Report.DataDefinition.FormulaFields("Grptype2").Text = "{Command.CustCode}"
                    End If

                    CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    ' The title says "Advance" only for advance accounts. Every other choice,
                    ' including no filter, is titled "Borrowing".
                    CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = IIf(mAdvanceBorro = BorrorAdv.AdvanceAccounts, "Advance ", " Borrowing ") & " Installment Re-payment schedule Details Report"

                    CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    CType(tmpReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")

                Catch ex As Exception

                End Try

            Else
                myReportDocument = Nothing
                GoTo Exit_Function

            End If

            ' The main report gets the schedule table. The subreport binding below depends on the
            ' same flags.
            tmpReport.m_Report.Database.Tables(0).SetDataSource(tblBorrLoanRepayEVBEFEN)

            ' Detail 1 binds the repayment subreport. Otherwise bank-wise 1 binds the bank summary
            ' and any other value binds the rate summary, both fed from the main table. A detail
            ' value other than 0 or 1 uses a detail layout but gets a summary subreport.
            If mDetail = 1 Then
                Try
                    ' The repayment rows are limited only by the account range. Dates and other
                    ' filters are not applied.
                    tmpStrQry = " select AcNo,SerialNo,Amount,ReceiveDate from CFArepaytrn where Acno between " & mFromAcno & " and " & mToAcno
                    tblSubRepDS = OpenDataTable(tmpStrQry, tblSubRepDS, "", True)

                    ' Errors here, such as a missing subreport, are swallowed, and the main report
                    ' is still returned.
                    tmpReport.m_Report.OpenSubreport("rptCFALoanRepay").Database.Tables(0).SetDataSource(tblSubRepDS)

                Catch ex As Exception

                End Try
            ElseIf mBankWise = 1 Then
                Try
                    tmpReport.m_Report.OpenSubreport("BorrLoanRepayBankSumm").Database.Tables(0).SetDataSource(tblBorrLoanRepayEVBEFEN)
                Catch ex As Exception

                End Try
            Else
                Try
                    tmpReport.m_Report.OpenSubreport("BorrLoanRepayRateSumm").Database.Tables(0).SetDataSource(tblBorrLoanRepayEVBEFEN)
                Catch ex As Exception

                End Try
            End If

            ' Reached only after the main table has been bound. A subreport binding may still have
            ' failed silently.
            blnData = True
            myReportDocument = tmpReport.m_Report

            tblBorrLoanRepayEVBEFEN = Nothing
            tmpReport = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEVBEFENBorrLoanRepay", g_modName, True)
        End Try

' Reached by the GoTo exits with Nothing, or by normal flow with the loaded document.
Exit_Function:
        Return myReportDocument

    End Function


End Class
