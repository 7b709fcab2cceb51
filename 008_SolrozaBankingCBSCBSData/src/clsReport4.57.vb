' Builds three Crystal Reports documents: an NPA recovery statement, a loan information summary,
' and a daily deposit collection register. Each function builds a SQL string from its parameters
' and reads it through OpenDataTable. Database-specific syntax comes from DBType or from
' GetIsNullForSQL. A clsCallReport then loads a report definition by id, the table is bound to it,
' and header text objects are filled. A function signals found rows through its ByRef Boolean and
' returns Nothing when the result is empty or the report cannot be loaded; exceptions are rethrown
' wrapped by LANVOVEXError. GetLoanInformationSummary must call Loan_OverDue_Calculation_Table
' before its query reads the per-terminal overdue table.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Globalization

Partial Public Class clsReport4
    Inherits clsCommon

    ' <summary> 
    ' Description       :   NPA Recovery Statement Report
    ' 10165   NPA Recovery Statement Register
    ' </summary>
    Public Function GetNPARecoveryData(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, _
                                       ByVal mStDate As Date, ByVal mEndDate As Date, _
                                        ByVal ChkSumm As Short, ByVal Stitle As String, _
                                        ByVal mbranchcode As Short, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DtblData As DataTable
        Dim mSqlStr As String
        Dim rptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim Rep As clsCallReport = New clsCallReport
        Dim strFromTrnMonthTable As String
        Dim strToTrnMonthTable As String

        mSqlStr = String.Empty
        strFromTrnMonthTable = String.Empty
        strToTrnMonthTable = String.Empty

        Try
            ' The start and end dates can fall in different monthly transaction tables, so
            ' recoveries are summed from the table for each date and merged in the derived table
            ' below.
            strFromTrnMonthTable = GetTrnMonthTableName(mStDate, True)
            strToTrnMonthTable = GetTrnMonthTableName(mEndDate, True)
            ' When both dates map to the same table, both halves of the union read the same rows.
            ' Plain UNION then drops the duplicate (acno, total) row, so the period is counted
            ' once. Example: account 101 totals 500 in each half; UNION yields one row and
            ' trnRecovery 500, where UNION ALL would give 1000. With different tables UNION ALL
            ' keeps both halves, even when their totals happen to be equal.
            Dim strUnion As String = If(strFromTrnMonthTable = strToTrnMonthTable, " union ", " union all ")
            ' Both branches return the same columns; they differ only in null handling (nvl or
            ' isnull) and in how a single row is picked (RowNum or Top 1). Any column change has
            ' to be made in both.
            If DBType = 2 Then
                ' ChkSumm and both dates come back as constant columns on every row, so the report
                ' reads them from its data source. BalanceFirstDt and BalanceSecondDate take the
                ' latest Balances row on or before each date. The overdue columns need a row dated
                ' exactly on that date. Any of these is 0 when no row matches. trnRecovery stays
                ' null for an account with no matching transactions, because of the left outer
                ' join. Only accounts in the branch with status other than 9 and npacode above 1
                ' are kept, matched to iNPAParameter and to loan details of the same branch. The
                ' acno range is inclusive, and rows are ordered by acno.
                mSqlStr = " select " & ChkSumm & " as summ ,at.AccountName, '" & GetDateStringForSQL(mStDate, False) & "'  as StDate,'" & GetDateStringForSQL(mEndDate, False) _
                    & "' as EndDate,  at.code,at.AlphaCode, a.acno,a.name,inp.Classification as NPA,nvl(Ln.Principle,0) as AdvanceAmt,t.trnRecovery, " _
                    & " (select disbDate from  DisbursementSchedule S where s.acno=a.acno and s.actualamount>0 and RowNum <=1) as AdvanceDate ," _
                    & " ln.LoanMaturityDate as DueDate, " _
                    & " nvl((Select * From (Select ClosingBalance From Balances where Acno = a.acno and trndate <=  '" & GetDateStringForSQL(mStDate, False) & "' order by trndate desc) a where Rownum <=1),0) as BalanceFirstDt, " _
                    & " nvl((Select * From (Select ClosingBalance From Balances where Acno = a.acno and trndate <=  '" & GetDateStringForSQL(mEndDate, False) & "' order by trndate desc) a where Rownum <=1),0) as BalanceSecondDate, " _
                    & " nvl((Select * From (Select Overdue From overduehistory where Acno = a.acno and trndate =  '" & GetDateStringForSQL(mStDate, False) & "' order by trndate desc) a where Rownum <=1),0) as OverDueFirstDt, " _
                    & " nvl((Select * From (Select Overdue From overduehistory where Acno = a.acno and trndate =  '" & GetDateStringForSQL(mEndDate, False) & "' order by trndate desc) a where Rownum <=1),0) as OverdueSecondDate " _
                    & " from  Accounts a,accountmaster AM, accounttype At,iNPAParameter INP,loandetails Ln  " _
                    & " left outer join  " _
                    & " (select trn.acno, sum(trn.TotRecovery) as trnRecovery from " _
                    & " (select acno,sum(amount) as TotRecovery " _
                    & " from  " & strFromTrnMonthTable & "  where  CrDr<4 and TrnDate between " _
                    & " '" & GetDateStringForSQL(mStDate, False) & "' and  '" & GetDateStringForSQL(mEndDate, False) & "' group by acno " & strUnion & " select acno,sum(amount) as TotRecovery from  " & strToTrnMonthTable _
                    & " where CrDr<4 and TrnDate between '" & GetDateStringForSQL(mStDate, False) & "' " _
                    & " and  '" & GetDateStringForSQL(mEndDate, False) & "' " _
                    & " group by acno ) trn group by trn.acno) T on t.acno=ln.acno " _
                    & " where nvl(a.Status,0)<>9  " _
                    & " and a.BranchCode = " & mbranchcode & " and a.Acno=AM.Acno AND A.Actype = At.Code and  nvl(AM.npacode,0) > 1 " _
                    & " and AM.NPACode=inp.Code and Ln.Acno=a.Acno and Ln.BranchCode=a.BranchCode " _
                    & " and a.acno between " & mFromAcno & " " _
                    & " and  " & mToAcno & " order by a.acno "
            Else
                ' Same query in isnull and Top 1 syntax. AdvanceDate is assigned with the
                ' alias-equals form rather than "as".
                mSqlStr = " select " & ChkSumm & " as summ ,at.AccountName, '" & GetDateStringForSQL(mStDate, False) & "'  as StDate,'" & GetDateStringForSQL(mEndDate, False) _
                    & "' as EndDate,  at.code,at.AlphaCode, a.acno,a.name,inp.Classification as NPA,isnull(Ln.Principle,0) as AdvanceAmt,t.trnRecovery, " _
                    & " AdvanceDate = (select top 1 disbDate from  DisbursementSchedule S where s.acno=a.acno and s.actualamount>0), " _
                    & " ln.LoanMaturityDate as DueDate, " _
                    & " isnull((Select Top 1 ClosingBalance From Balances where Acno = a.acno and trndate <=  '" & GetDateStringForSQL(mStDate, False) & "' order by trndate desc),0) as BalanceFirstDt, " _
                    & " isnull((Select Top 1 ClosingBalance From Balances where Acno = a.acno and trndate <=  '" & GetDateStringForSQL(mEndDate, False) & "' order by trndate desc),0) as BalanceSecondDate, " _
                    & " isnull((Select Top 1 Overdue From overduehistory where Acno = a.acno and trndate =  '" & GetDateStringForSQL(mStDate, False) & "' order by trndate desc),0) as OverDueFirstDt, " _
                    & " isnull((Select Top 1 Overdue From overduehistory where Acno = a.acno and trndate =  '" & GetDateStringForSQL(mEndDate, False) & "' order by trndate desc),0) as OverdueSecondDate " _
                    & " from  Accounts a,accountmaster AM, accounttype At,iNPAParameter INP,loandetails Ln  " _
                    & " left outer join  " _
                    & " (select trn.acno, sum(trn.TotRecovery) as trnRecovery from " _
                    & " (select acno,sum(amount) as TotRecovery " _
                    & " from  " & strFromTrnMonthTable & "  where  CrDr<4 and TrnDate between " _
                    & " '" & GetDateStringForSQL(mStDate, False) & "' and  '" & GetDateStringForSQL(mEndDate, False) & "' group by acno " & strUnion & " select acno,sum(amount) as TotRecovery from  " & strToTrnMonthTable _
                    & " where CrDr<4 and TrnDate between '" & GetDateStringForSQL(mStDate, False) & "' " _
                    & " and  '" & GetDateStringForSQL(mEndDate, False) & "' " _
                    & " group by acno ) trn group by trn.acno) T on t.acno=ln.acno " _
                    & " where isnull(a.Status,0)<>9  " _
                    & " and a.BranchCode = " & mbranchcode & " and a.Acno=AM.Acno AND A.Actype = At.Code and  isnull(AM.npacode,0) > 1 " _
                    & " and AM.NPACode=inp.Code and Ln.Acno=a.Acno and Ln.BranchCode=a.BranchCode " _
                    & " and a.acno between " & mFromAcno & " " _
                    & " and  " & mToAcno & " order by a.acno "
            End If

            ' An empty result sets blnData to False and returns Nothing, so the caller can tell
            ' "no rows" apart from a built report.
            DtblData = OpenDataTable(mSqlStr, DtblData, "", True)
            If DtblData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' GetReport loads layout 10165 into Rep.m_Report. On failure Nothing is returned
            ' without assigning blnData, so the caller keeps whatever value it passed in.
            If Rep.GetReport(10165, 2, True) = False Then
                Return Nothing
            End If

            ' The table is bound to the first database table of the layout, so the query column
            ' names must match the fields that layout expects.
            Rep.m_Report.Database.Tables(0).SetDataSource(DtblData)

            ' Errors from the named text objects are swallowed, so a layout missing one of them
            ' still produces the report.
            Try
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Stitle
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                ' The printed system date is the machine's current date, not mWorkingDate.
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            Catch ex As Exception
            End Try
            ' blnData becomes True only after the report is bound, just before it is returned.
            blnData = True
            GetNPARecoveryData = Rep.m_Report
            DtblData = Nothing
            Rep = Nothing
        Catch Ex As Exception
            ' Every failure leaves through LANVOVEXError, tagged with the function name and
            ' g_modName.
            Throw LANVOVEXError(Ex, "GetNPARecoveryData", g_modName, True)
        End Try

    End Function

#Region "Loan Information Summary Report"

    ' <summary> 
    ' Parameter         :   Report Type
    ' Return Value      :   Crystal Report Document
    ' Description       :   Get Information of all type of loans which are in operation and their Loan Amount & Outstanding
    ' </summary> 
    Public Function GetLoanInformationSummary(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, Optional ByVal pIncludeClosedAc As Boolean = True) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DtblData As DataTable
        Dim mSqlStr As String = ""
        Dim pTbleName As String
        Dim DtCalDate As Date
        Dim blnError As Boolean
        Dim BbalanceAtLast As Decimal
        Dim lAcBalance As Decimal
        Dim pIntDueAmt As Decimal
        Dim pIntRecAmt As Decimal
        Dim pPrDueAmt As Decimal
        Dim pPrRecAmt As Decimal
        Dim lCurPrincipal As Decimal
        Dim lCurInterest As Decimal
        Dim lTotCurDueAmount As Decimal
        Dim ldiffdate As Long
        Dim lLTotalPenalInterestDue As Decimal
        Dim lLTotalPenalInterestPaid As Decimal
        Dim lLTotalOverDueDays As Integer
        Dim lLTotalAccruedPenalInt As Decimal
        Dim lLTotalAccruedIntDue As Decimal
        Dim lLTotalInterestDue As Decimal
        Dim lLTotalInterestPaid As Decimal
        Dim pTotRemainInst As Decimal
        Dim lLTotalPrincipalDue As Decimal
        Dim lLTotalPrincipalPaid As Decimal
        Dim mDtTransaction As DataTable
        Dim mWhere As String = ""
        Dim strFromTrnMonthTable As String
        Dim mclDate As Date
        Dim lcultinfoName As String = ""
        Dim pCultinfo As CultureInfo
        Dim pGetExBal As Boolean


        Dim Rep As clsCallReport = New clsCallReport
        Dim DsetAccriledBal As DataSet
        Dim DsetFetchBal As DataSet
        Dim pbchcode As Integer = 0
        Dim mDate As Object

        Try


            ' Condition for Showing Closed Account
            If pIncludeClosedAc = False Then
                ' mWhere stays empty when pIncludeClosedAc is True, so accounts of any status are
                ' kept. GetIsNullForSQL supplies the null-replacement function name for the
                ' current database.
                mWhere = " and " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If

            ' Report Date Year Back
            mclDate = DateSerial(mWorkingDate.Year - 1, mWorkingDate.Month, mWorkingDate.Day)

            lcultinfoName = ""
            pCultinfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            lcultinfoName = pCultinfo.TextInfo.CultureName

            ' The query below reads the LoanOverDue table for this terminal, so this call has to
            ' run first. The totals it returns ByRef are not read afterwards in this function.
            ' When it returns False the function exits, returning Nothing and leaving blnData
            ' unchanged.
            If Not Loan_OverDue_Calculation_Table(mFromAcno, mToAcno, lCurPrincipal, lCurInterest, lTotCurDueAmount, pPrRecAmt, pPrDueAmt, pIntRecAmt, pIntDueAmt, lLTotalAccruedIntDue, lLTotalInterestDue, lLTotalInterestPaid, lLTotalOverDueDays, DtCalDate, BbalanceAtLast, mSqlStr, mWorkingDate, mTerminalId, True, 0) Then
                Exit Function
            End If

            ' A name starting with # is a SQL Server local temporary table; other databases use a
            ' plain table. Both names carry the terminal id so terminals read their own rows.
            ' Example: terminal 7 gives "#LoanOverDue7" or "LoanOverDue7".
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                pTbleName = "#LoanOverDue" & mTerminalId
            Else
                pTbleName = "LoanOverDue" & mTerminalId
            End If

            ' Produces one row per account type. The overdue subset p keeps rows with
            ' overdueinstall at least 0 or installmenttype 1, a positive loan or limit overdue,
            ' and negative rbal. DueAcNo and RecoveredAcNo count accounts with positive totdue or
            ' totrec. DisburAcNo counts only accounts that have a LimitAccount row. The la.status
            ' test turns a missing limit row into 0, so such accounts still pass. The maturity
            ' columns compare LoanMaturityDate with the working date and with mclDate, the same
            ' day one year earlier; DateSerial rolls a 29 February working date to 1 March. The
            ' Health 6 columns add that code to the working-date test.
            mSqlStr = "select   count(p.acno)as OverDueAcNo, at1.code,at1.alphacode  , " _
             & " sum(p.totdue)as DueAmt,sum(p.totrec) as RecoveredAmt, " _
             & " sum(case when " & GetIsNullForSQL() & "(p.totdue,0) > 0 then 1 else 0 end) as DueAcNo " _
             & " ,sum(case when " & GetIsNullForSQL() & "(p.totrec,0)  > 0 then 1 else 0 end) as RecoveredAcNo " _
             & " ,sum(La.Amount) as DisburAmt ,count(La.AcNo) as DisburAcNo " _
             & " ,Abs(sum(am.ClearBalance)) as OutStandAmt,count(am.Acno) as OutStandAcNo " _
             & " ,sum(case when l.LoanMaturityDate <'" & GetDateStringForSQL(mWorkingDate, False) & "' " _
             & " then  abs(am.ClearBalance)  else 0 end) as MatLoanAmt " _
             & " ,sum(case when l.LoanMaturityDate <'" & GetDateStringForSQL(mWorkingDate, False) & "' then 1 else 0 end) as MatLoanAcNo " _
             & " ,sum(case when l.LoanMaturityDate < '" & GetDateStringForSQL(mclDate, False) & "' then  abs(am.ClearBalance) else 0 end) as OneYearMatLoanAm  " _
             & " ,sum(case when l.LoanMaturityDate < '" & GetDateStringForSQL(mclDate, False) & "' then 1 else 0 end) as OneYearMatLoanAcNo " _
             & " ,sum(case when ac.Health= 6 and l.LoanMaturityDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then abs(am.clearbalance)  else 0 end)as SrOutMatAmt " _
             & " ,sum(case when ac.Health =6 and l.LoanMaturityDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then 1 else 0 end) as SrOutMatAcNo  " _
             & " from Accounts A Left Outer Join LimitAccount La On A.Acno = La.Acno " _
             & " left outer join ( select overdueinstall,l.acno,l.actype, l.totdue, l.totrec  " _
             & " from " & pTbleName & " l   where (l.overdueinstall >= 0 or l.installmenttype = 1 ) and  (l.LoanOverDue>0 or l.LimitOverDue>0) and  l.rbal <0 )p on a.Actype=p.actype " _
             & " and p.acno = a.Acno  ,accounttype at1,AccountMaster AM , LoanDetails L ,AccountCodes Ac " _
             & " Where  A.Actype = at1.code" _
             & " And A.Acno = AM.Acno " _
             & " and " & GetIsNullForSQL() & "(la.status,0) <> 9 " _
             & " and a.acno=Ac.Acno  " _
             & mWhere _
             & " and  A.Acno = L.Acno" _
             & " and a.Acno between " & mFromAcno _
             & " And " & mToAcno & " " _
             & " group by at1.Code,at1.AlphaCode "

            ' No rows gives blnData False and Nothing, as in the NPA report.
            DtblData = OpenDataTable(mSqlStr, DtblData, "", True)
            If DtblData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' Layout 10171 is loaded after the query. Its header text is set before the table is
            ' bound, and the order does not affect the result.
            If Rep.GetReport(10171, 2, True) = False Then
                Return Nothing
            End If

            Try
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title is built from mWorkingDate, while the system-date line below uses the
                ' machine's current date.
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "SUMMARY OF LOAN INFORMATION AS ON " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                CType(Rep.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")

            Catch ex As Exception

            End Try

            Rep.m_Report.Database.Tables(0).SetDataSource(DtblData)

            blnData = True

            GetLoanInformationSummary = Rep.m_Report
            DtblData = Nothing
            Rep = Nothing
        Catch Ex As Exception
            ' Failures are wrapped with this function's name and g_modName before being rethrown.
            Throw LANVOVEXError(Ex, "GetLoanInformationSummary", g_modName, True)
        End Try
    End Function
#End Region

    ' <summary> 
    ' Report No.        :   10174
    ' </summary> 
    ' Daily DepositScheme Excess Cash
    Public Function GetTDAccessCashReg(ByRef blndata As Boolean, _
                                        ByVal varAsOnDate As Date, _
                                        ByVal mBranchCode As Integer, _
                                        ByVal mWorkingDate As Date, _
                                        ByVal UserID As String, _
                                        ByVal TerminalId As Integer, _
                                        Optional ByVal dblStAcNo As Double = 0, _
                                        Optional ByVal dblEnAcNo As Double = 0, _
                                        Optional ByVal varToDate As Date = Nothing, _
                                        Optional ByVal pAccessInd As Short = 0, _
                                        Optional ByVal pFromAgentCode As Integer = 0, _
                                        Optional ByVal pToAgentCode As Integer = 0 _
                                        ) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DtblData As New DataTable
        Dim Rep As clsCallReport = New clsCallReport
        Dim strSql As New Text.StringBuilder
        Dim strBranch As String
        Dim strTitle As String
        Dim pRptid As EnumClass.ReportId

        strBranch = ""
        strTitle = ""


        Try
            ' When the caller leaves varToDate out, the range collapses to the single day
            ' varAsOnDate.
            If IsDateNull(varToDate) = True Then
                varToDate = varAsOnDate
            End If


            ' The head-office branch code adds no branch filter, so every branch's transactions
            ' are included.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and DT.branchcode =" & mBranchCode
            End If

            ' Mode 4 picks the abnormal collection layout; every other mode uses the excess cash
            ' layout. The title set here is replaced by the Select below for modes 0 to 4 and
            ' survives only for other values.
            If pAccessInd = 4 Then
                pRptid = EnumClass.ReportId.AbnormalCollectionRegister
                strTitle = "Abnormal Collection Report "
            Else
                pRptid = EnumClass.ReportId.DailyDepositExcessCashReg
                strTitle = "Daily Deposit Excess Cash Register "
            End If
            Select Case pAccessInd
                Case 0
                    strTitle = "Excess Collection Register "
                Case 1
                    strTitle = "Short Collection Register "
                Case 2
                    strTitle = "Exact Collection Register "
                Case 3
                    strTitle = "All Collection Register "
                Case 4
                    strTitle = "Abnormal Collection Register "
            End Select

            ' The layout is loaded before any SQL runs, so a missing layout returns Nothing
            ' without querying and leaves blndata unassigned.
            If Rep.GetReport(pRptid, 1, True) = False Then
                Return Nothing
            End If

            ' The EN-US culture fixes the month abbreviations whatever the thread culture is.
            If varToDate = varAsOnDate Then
                strTitle = strTitle & " Entries On Date : " & varAsOnDate.ToString("dd-MMM-yyyy", (New CultureInfo("EN-US")))
            Else
                strTitle = strTitle & " Entries For Date : " & varAsOnDate.ToString("dd-MMM-yyyy", (New CultureInfo("EN-US"))) & " To " & varToDate.ToString("dd-MMM-yyyy", (New CultureInfo("EN-US")))
            End If

            ' Inner DT sums authorised transactions with status 2 or 3 per account and day. In
            ' mode 0 the installment is multiplied by a factor from the scheme's
            ' DailyDepositControl row: excessfordailyfreq for frequency 3, excessforweeklyfreq for
            ' frequency 4, and 1 otherwise. Example: installment 100, daily factor 2, received 350
            ' gives AccessCash 350 − 200 = 150. The excess goes to LienAmount when Lien is 1 and
            ' to OtherAmount when Lien is 0.
            If pAccessInd = 0 Then
                strSql.Append("select DT.AcNo," & GetIsNullForSQL() & "(DT.RecAmount,0) as RecAmount,DT.Name ,DT.TransactionDate, DM.Agent," _
                              & GetIsNullForSQL() & "(DM.InstallmentAmount,0) as InstallAmount,(" & GetIsNullForSQL() & "(DT.RecAmount,0)-" _
                              & GetIsNullForSQL() & "(DM.InstallmentAmount,0) * (case dm.installmentfrequency when 3 then t.excessfordailyfreq when 4 then t.excessforweeklyfreq else 1 end)) as AccessCash, " _
                              & " DA.AgentName, " _
                              & " Case " & GetIsNullForSQL() & "(Lien,0) When 1 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() _
                              & "(DM.InstallmentAmount,0) * (case dm.installmentfrequency when 3 then t.excessfordailyfreq when 4 then t.excessforweeklyfreq else 1 end)) Else 0 End LienAmount, " _
                              & " Case " & GetIsNullForSQL() & "(Lien,0) When 0 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() _
                              & "(DM.InstallmentAmount,0) * (case dm.installmentfrequency when 3 then t.excessfordailyfreq when 4 then t.excessforweeklyfreq else 1 end)) Else 0 End OtherAmount, " _
                              & " Case " & GetIsNullForSQL() & "(InstallmentFrequency,0) When 2 Then 'Non Monthly' When 3 Then 'Daily' When 4 Then 'Weekly' When 5 Then 'FortNightly' End CollectionMode " _
                              & " from DepositMaster DM,DailyAgent DA,DailyDepositControl t, " _
                            & " (select Dt.Acno,Sum(TransactionAmount) as RecAmount,AC.Name,Dt.TransactionDate " _
                              & " from DailyDepositTransaction DT,Accounts AC " _
                              & " where Dt.Acno = AC.Acno and " _
                              & " DT.Status in (2,3) And DT.Authorised = 1 " _
                              & strBranch _
                              & " and DT.acno between " & dblStAcNo & " and " & dblEnAcNo & " and TransactionDate between '" & GetDateStringForSQL(varAsOnDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' " _
                              & " Group by DT.AcNo,AC.Name,Dt.TransactionDate ) DT " _
                              & " where DM.AcNO = DT.AcNo  and DM.Agent = DA.Code and DM.BranchCode = DA.BranchCode and t.AcType =dm.scheme ")
            Else
                ' Modes other than 0 drop the DailyDepositControl join, so AccessCash is just the
                ' amount received minus the unscaled installment.
                strSql.Append("select DT.AcNo," & GetIsNullForSQL() & "(DT.RecAmount,0) as RecAmount,DT.Name ,DT.TransactionDate, DM.Agent," _
                             & GetIsNullForSQL() & "(DM.InstallmentAmount,0) as InstallAmount,(" & GetIsNullForSQL() & "(DT.RecAmount,0)-" _
                             & GetIsNullForSQL() & "(DM.InstallmentAmount,0)) as AccessCash, " _
                             & " DA.AgentName, " _
                             & " Case " & GetIsNullForSQL() & "(Lien,0) When 1 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() _
                             & "(DM.InstallmentAmount,0)) Else 0 End LienAmount, " _
                             & " Case " & GetIsNullForSQL() & "(Lien,0) When 0 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() _
                             & "(DM.InstallmentAmount,0)) Else 0 End OtherAmount, " _
                             & " Case " & GetIsNullForSQL() & "(InstallmentFrequency,0) When 2 Then 'Non Monthly' When 3 Then 'Daily' When 4 Then 'Weekly' When 5 Then 'FortNightly' End CollectionMode " _
                             & " from DepositMaster DM,DailyAgent DA, " _
                           & " (select Dt.Acno,Sum(TransactionAmount) as RecAmount,AC.Name,Dt.TransactionDate " _
                             & " from DailyDepositTransaction DT,Accounts AC " _
                             & " where Dt.Acno = AC.Acno and " _
                             & " DT.Status in (2,3) And DT.Authorised = 1 " _
                             & strBranch _
                             & " and DT.acno between " & dblStAcNo & " and " & dblEnAcNo & " and TransactionDate between '" & GetDateStringForSQL(varAsOnDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' " _
                             & " Group by DT.AcNo,AC.Name,Dt.TransactionDate ) DT " _
                             & " where DM.AcNO = DT.AcNo  and DM.Agent = DA.Code and DM.BranchCode = DA.BranchCode  ")

            End If

            ' Mode 0 keeps rows where more than the installment was received and the installment
            ' is nonzero, which keeps the division defined. The received/installment ratio must
            ' also exceed the factor: the daily factor for frequencies 2 and 3, the weekly factor
            ' for 4. Frequency 5 rows never pass. Example: installment 100, received 350, daily
            ' factor 3 gives a ratio of 3.5, so the row is kept.
            If pAccessInd = 0 Then
                strSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) < " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
                strSql.Append(" and " & GetIsNullForSQL() & "(DM.InstallmentAmount,0) <> 0  ")
                strSql.Append(" and  ((dm.installmentfrequency in(2,3) and (" _
                            & GetIsNullForSQL() & "(DT.RecAmount,0) / " & GetIsNullForSQL() _
                            & "(DM.InstallmentAmount,0)) > t.excessfordailyfreq) or (installmentfrequency =4 and (" _
                            & GetIsNullForSQL() & "(DT.RecAmount,0) / " & GetIsNullForSQL() _
                            & "(DM.InstallmentAmount,0)) > t.excessforweeklyfreq) )")
            ElseIf pAccessInd = 1 Then
                ' Short collection: less was received than the installment.
                strSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) > " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
            ElseIf pAccessInd = 2 Then
                ' Exact collection: the amount received equals the installment.
                strSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) = " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
            ElseIf pAccessInd = 3 Then
                ' All collections: no comparison filter.
                strSql.Append(" ")
            End If

            ' Comparing an Integer with Nothing compares it with 0, so the agent range is added
            ' only when both codes are nonzero. Example: codes 0 and 10 add no agent filter.
            If pFromAgentCode <> Nothing And pToAgentCode <> Nothing Then
                strSql.Append(" And DM.Agent between " & pFromAgentCode & " and " & pToAgentCode)
            End If

            ' Mode 4 keeps every day whose amount received differs from the installment, whether
            ' short or excess.
            If pAccessInd = 4 Then
                strSql.Append(" And " & GetIsNullForSQL() & "(DT.RecAmount,0) <> " & GetIsNullForSQL() & "(DM.InstallmentAmount,0) ")
            End If

            ' The ordering by agent, date, then account matches the grouping the register is
            ' printed in.
            strSql.Append(" order by DM.Agent,DT.TransactionDate,DT.AcNo ")

            ' The full query text is written to the log before it runs.
            AddToLog("GetTDAccessCashReg", strSql.ToString)

            ' No rows sets blndata False and returns Nothing.
            DtblData = OpenDataTable(strSql.ToString, "", True)

            If DtblData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            Rep.m_Report.Database.Tables(0).SetDataSource(DtblData)


            ' For modes other than 4, the subreport DailyDepExcessCashRegSub is bound to the same
            ' table as the main report.
            If pAccessInd <> 4 Then
                Rep.m_Report.Subreports("DailyDepExcessCashRegSub").Database.Tables(0).SetDataSource(DtblData)
            End If

            Try
                ' These text objects are looked up through the first section of named header and
                ' footer areas. The footer shows the working date with the current clock time.
                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strTitle
                CType(Rep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay().ToString("HH:mm")
                CType(Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            ' blndata becomes True only once the report and any subreport are bound.
            blndata = True
            Return Rep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDAccessCashReg", g_modName, True)
        End Try
    End Function

End Class
