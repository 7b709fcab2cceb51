' Builds three Crystal report documents from database queries, and holds a private helper that
' sums an account's daily balances over a date range. Each public report method follows the same
' path: clsCallReport.GetReport loads a report template by numeric id, a SQL string is built from
' the caller's range parameters and run through OpenDataTable, the SQL is passed to AddToLog, and
' an empty result sets blnData to False and returns Nothing. Otherwise the page-header text
' objects are filled in, the table is bound as the report's first data source, and blnData is set
' to True. Any exception is wrapped by basGen.LANVOVEXError and rethrown. The Imports and the
' clsCommon base class are compiled in only when REMOTING is not defined.
#If Not REMOTING Then
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports iCBSEnum = Solroza.Banking.CBS.Enums
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.Transactions
#End If


Partial Public Class clsReport4
#If Not REMOTING Then
    Inherits clsCommon
#End If

    ''' <summary>
    ''' Lists limit accounts (a.baseType 5) whose SanctionDate falls in pFDate..PTDate, filtered by
    ''' inclusive ranges of account type, account number and security nature. It also shows the
    ''' first disbursement date and the amount still pending disbursement.
    ''' </summary>
    Public Function GetPeriodWiseSanctionRep(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFDate As Object, ByVal PTDate As Object, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal pFSecurityNature As Integer, ByVal pTSecurityNature As Integer) As Engine.ReportDocument
        Dim strSql As String = Nothing
        Dim objCallRpt As clsCallReport
        Dim dtRpt As New DataTable
        objCallRpt = New clsCallReport
        Try
            If objCallRpt.GetReport(9185, RptFileTypeEnum.General, True) Then
                strSql = " select  a.acno,a.Name ,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin, l.SanctionDate, "
                ' Both forms return at most one ActualDate per account: Oracle limits the subquery
                ' with Rownum, and other databases use Top 1.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strSql += "  (select ActualDate from DisbursementSchedule where acno = a.acno and Rownum <=1) as ActualDate, "
                Else
                    strSql += " ActualDate = (select Top 1 ActualDate from DisbursementSchedule where acno = a.acno ), "
                End If
                ' PendingDist sums DisbAmount over schedule rows that have no ActualDate yet, and
                ' returns 0 when there are none. The left outer join to Segment keeps accounts
                ' that have no English segment row; their Intro is then null. Rows with status 9
                ' on the account or the limit are dropped, as are limits with TodatInt 1.
                strSql = strSql & " l.Amount,l.DrawingPower, (select " & GetIsNullForSQL() & "(Sum(DisbAmount),0) from DisbursementSchedule   where ActualDate Is null and acno = a.acno  ) as PendingDist ,s.Descr ,se.Descr as Intro  from Accounts a,LimitAccount l,Customer c,SecurityNature s    , AccountCodes ac left Outer Join Segment se on ac.Segment = se.code and upper(se.LangId) = 'EN-US'  where a.acno = l.acno and  a.CustomerNumber = c.Code   and l.SecurityCode = s.code and " & _
                    GetIsNullForSQL() & "(a.status,0) <> 9 and " & _
                    GetIsNullForSQL() & "(a.Authorised,0) = 0 and a.baseType = 5   and " & _
                    GetIsNullForSQL() & "(l.TodatInt,0) <>1 and " & _
                    GetIsNullForSQL() & "(l.status,0) <> 9    and a.actype between " & pFAcType & "  and  " & pTAcType & _
                    "   and a.acno  between " & pFAcno & " and " & pTAcno & _
                    "   and l.SanctionDate between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(PTDate), False) & _
                    "'   and s.Code between " & pFSecurityNature & " and " & pTSecurityNature & _
                    " and ac.acno = a.acno  and upper(s.LangId) = 'EN-US' Order  by a.Acno "
                ' If GetReport fails, this line never runs and dtRpt stays the empty table made at
                ' declaration. The empty-result branch below then returns Nothing.
                dtRpt = OpenDataTable(strSql, "", True)
            End If
            AddToLog("GetPeriodWiseSanctionRep", strSql)
            ' On an empty result, the loaded template is closed and disposed before returning, so
            ' the caller never receives a report without data.
            If dtRpt.Rows.Count = 0 Then
                If objCallRpt.m_Report IsNot Nothing Then
                    objCallRpt.m_Report.Close()
                    objCallRpt.m_Report.Dispose()
                End If
                blnData = False
                Return Nothing
            End If
            ' The range dates are formatted as dd/MM/yyyy, while mworkingdate is appended through
            ' default Date-to-string conversion.
            Dim txtTitle As Engine.TextObject = CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), Engine.TextObject)
            txtTitle.Text = "Period Wise SanctionDate Report  From Date : " & CDate(pFDate).ToString("dd/MM/yyyy") & " To : " & CDate(PTDate).ToString("dd/MM/yyyy") & "  As On Date " & mworkingdate
            ' text13 carries the bank header from gStrRepHeader, and text16 carries "user /
            ' terminal".
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), Engine.TextObject).Text = userid & " / " & terminalid
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(dtRpt)
            blnData = True
            Return objCallRpt.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetPeriodWiseSanctionRep", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the sum of the account's end-of-day balances for each day from pEffStDt to
    ''' pEffEndDt, with both ends included. arrBal is indexed by month (1–12) and day (1–31), which
    ''' is why it is declared 12 by 31.
    ''' </summary>
    Private Function FindProduct(ByVal pStartAcNo As Double, ByVal pEffStDt As DateTime, ByVal pEffEndDt As DateTime) As Decimal
        Dim dtTrans As DataTable = Nothing
        Dim dtOpBal As DataTable = Nothing
        Dim dsTables As DataSet
        Dim dsBalances As DataSet
        Dim dtCur As DateTime
        Dim dtNext As DateTime
        Dim decTotal As Decimal
        Dim objIntCalc As New dIntCalc
        Dim arrBal(12, 31) As Decimal
        Try
            ' Returns 0 when the account's table set, its Accounts rows or its AccountMaster rows
            ' are missing, so callers get a zero product rather than an error.
            dsTables = objIntCalc.GetListOfTablesForIntCalc(pStartAcNo, 0, False)
            If dsTables Is Nothing Then
                Return 0
            End If
            Dim dblOpBal As Double
            Dim dtAccounts As DataTable = dsTables.Tables("Accounts")
            Dim dtAcMaster As DataTable = dsTables.Tables("AccountMaster")
            Dim dtAcType As DataTable = dsTables.Tables("AccountType")
            Dim dtAcTypeBrParam As DataTable = dsTables.Tables("AccountTypeBranchParameters")
            If dtAccounts Is Nothing OrElse dtAccounts.Rows.Count = 0 Then
                Return 0
            End If
            If dtAcMaster Is Nothing OrElse dtAcMaster.Rows.Count = 0 Then
                Return 0
            End If
            ' A null ClearBalance counts as 0. It is used only when no opening-balance row comes
            ' back.
            Dim dblClearBal As Double = CDbl(IIf(IsDBNull(dtAcMaster.Rows(0)("ClearBalance")), 0, dtAcMaster.Rows(0)("ClearBalance")))
            Dim dblInt7 As Double = CDbl(IIf(IsDBNull(dtAcMaster.Rows(0)("interestind7")), 0, dtAcMaster.Rows(0)("interestind7")))
            ' interestind7 is forced to zero or below.
            If dblInt7 > 0 Then
                dblInt7 *= -1
            End If
            Dim intInt7Cumm As Short = CShort(IIf(IsDBNull(dtAcTypeBrParam.Rows(0)("int7cumm")), 0, dtAcTypeBrParam.Rows(0)("int7cumm")))
            ' Table 0 of the returned set is read as the opening balance and table 1 as the
            ' transaction rows with closing balances.
            dsBalances = objIntCalc.gDataSetOfBalancesForIntCalc(pStartAcNo, pEffStDt, pEffEndDt)
            If dsBalances IsNot Nothing Then
                dtOpBal = dsBalances.Tables(0)
                dtTrans = dsBalances.Tables(1)
            End If
            If dtOpBal Is Nothing OrElse dtOpBal.Rows.Count = 0 Then
                dblOpBal = dblClearBal
            Else
                dblOpBal = CDbl(IIf(IsDBNull(dtOpBal.Rows(0)("OpeningBalance")), 0, dtOpBal.Rows(0)("OpeningBalance")))
            End If
            dtCur = pEffStDt
            Do While dtCur <= pEffEndDt
                ' Every day of the range starts at the opening balance, or at the account's clear
                ' balance when no opening-balance row comes back. Days up to the opening date are
                ' then zeroed, and later transaction rows overwrite these cells.
                arrBal(Month(dtCur), dtCur.Day) = CDec(dblOpBal)
                dtCur = dtCur.AddDays(1)
            Loop
            dtCur = pEffStDt
            ' Days up to and including the account's OpeningDate are zeroed. When the account
            ' opened before pEffStDt, this loop does not run.
            Do While dtCur <= CDate(dtAccounts.Rows(0)("OpeningDate"))
                arrBal(dtCur.Month, dtCur.Day) = 0
                dtCur = dtCur.AddDays(1)
            Loop
            ' Each transaction row writes its closing balance from its TrnDate to the end of the
            ' range. Rows are applied in the order returned, so for any day the last-processed row
            ' dated on or before it wins. For example, with a range of 1–3 Jan, an opening balance
            ' of 100 and one row on 2 Jan with closing balance 150, the cells are 100, 150 and
            ' 150.
            If dtTrans IsNot Nothing AndAlso dtTrans.Rows.Count > 0 Then
                For Each drTrn As DataRow In dtTrans.Rows
                    dtCur = CDate(drTrn("TrnDate"))
                    arrBal(Month(dtCur), dtCur.Day) = CDec(IIf(IsDBNull(drTrn("closingbalance")), 0, drTrn("closingbalance")))
                    dtNext = dtCur
                    Do While dtNext <= pEffEndDt
                        arrBal(Month(dtNext), dtNext.Day) = CDec(IIf(IsDBNull(drTrn("closingbalance")), 0, drTrn("closingbalance")))
                        dtNext = dtNext.AddDays(1)
                    Loop
                Next
            End If
            ' Continuing the example, the total is 100 + 150 + 150 = 400. If OpeningDate were 1
            ' Jan, that day would be zeroed, giving 300.
            decTotal = 0
            dtCur = pEffStDt
            Do While dtCur <= pEffEndDt
                decTotal += arrBal(Month(dtCur), dtCur.Day)
                dtCur = dtCur.AddDays(1)
            Loop
            Return decTotal
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FindProduct", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reports each account's balance together with the credits and debits for pTrnDate. baseType
    ''' picks the account group and the query shape, and pCurr "ALL" skips the currency filter.
    ''' </summary>
    Public Function GetTodayOprAcBal(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal mworkingdate As DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal IsGL As Boolean = False, Optional ByVal pTrnDate As Object = Nothing, Optional ByVal baseType As Short = 0) As Engine.ReportDocument
        Dim strBaseCond As String = Nothing
        Dim strCurrCond As String = Nothing
        Dim blnOperative As Boolean
        Dim objCallRpt As clsCallReport
        Dim dtRpt As DataTable
        Dim sb As New System.Text.StringBuilder
        dtRpt = New DataTable
        objCallRpt = New clsCallReport
        Try
            Dim strTableName As String
            blnOperative = True
            If pCurr <> "ALL" Then
                ' Single quotes in the currency code are doubled before it is embedded in the SQL
                ' literal.
                strCurrCond = " and a.CurrencyCode = '" & Replace(pCurr, "'", "''") & "'"
            End If
            ' baseType 1 and 2 filter on actype, not basetype. Values 3–6 map to basetype
            ' baseType−1 (for example, 4 selects basetype 3) and exclude scheme nature P. Values
            ' 7–10 and 16 select deposit accounts (basetype 6) and clear blnOperative, which
            ' switches the query to DepositMaster. Any other value, including the default 0,
            ' leaves strBaseCond as Nothing, so no group filter is added.
            If baseType = 1 Then
                strBaseCond = " and a.actype = 1 "
            ElseIf baseType = 2 Then
                strBaseCond = " and a.actype = 2 "
            ElseIf baseType >= 3 And baseType <= 6 Then
                strBaseCond = " and a.basetype = " & (baseType - 1) & " and (at.schemenature is null or at.schemenature<>'P') "
            ElseIf baseType = 7 Then
                strBaseCond = " and a.basetype = 6 and at.schemenature='F' "
                blnOperative = False
            ElseIf baseType = 8 Then
                strBaseCond = " and a.basetype = 6 and at.schemenature='R' "
                blnOperative = False
            ElseIf baseType = 9 Then
                strBaseCond = " and a.basetype = 6 and at.schemenature='D' "
                blnOperative = False
            ElseIf baseType = 10 Then
                strBaseCond = " and a.basetype = 6 and at.schemenature='C' "
                blnOperative = False
            ElseIf baseType = 11 Then
                strBaseCond = " and a.basetype = 11 "
            ElseIf baseType = 12 Then
                strBaseCond = " and a.basetype = 12 "
            ElseIf baseType = 13 Then
                strBaseCond = " and a.basetype = 12 and at.schemenature='P' "
            ElseIf baseType = 14 Then
                strBaseCond = " and (a.basetype = 2 or a.basetype = 3) and (at.schemenature is null or at.schemenature<>'P') "
            ElseIf baseType = 15 Then
                strBaseCond = " and (a.basetype = 4 or a.basetype = 5) "
            ElseIf baseType = 16 Then
                strBaseCond = " and a.basetype = 6 "
                blnOperative = False
            End If
            If objCallRpt.GetReport(9187, RptFileTypeEnum.General, True) Then
                ' Values other than 1 and 2 query the transaction table directly. Values 1 and 2
                ' use the Balances-based query in the Else branch.
                If Not baseType = 1 And Not baseType = 2 Then
                    ' When pTrnDate equals the working date, the live DailyTransactions table is
                    ' read. Otherwise the month table name comes from GetTrnMonthTableName.
                    If mworkingdate = CDate(pTrnDate) Then
                        strTableName = "DailyTransactions"
                    Else
                        strTableName = GetTrnMonthTableName(CDate(pTrnDate), True)
                    End If
                    sb.Append(" select Distinct a.CurrencyCode, d.Trndate  ,a.actype,  a.acno , a.Name,a.OpeningBalance, ")
                    If blnOperative Then
                        ' Operative balance is clear balance plus pending clearing, draft clearing
                        ' and accumulated interest, with each null taken as 0.
                        sb.Append(GetIsNullForSQL() & " (am.ClearBalance,0) + " & GetIsNullForSQL() & "(am.PendingClg,0) + " & GetIsNullForSQL() & "(am.DraftClg,0) + " & GetIsNullForSQL() & "(am.AccumulatedInt,0) as ClearBalance, ")
                    Else
                        ' Deposit balance is deposit amount less part withdrawals, plus interest,
                        ' less interest paid and cumulative tax.
                        sb.Append(GetIsNullForSQL() & " (dep.DepositAmount,0) - " & GetIsNullForSQL() & "(dep.PartWithdrawal,0) + " & GetIsNullForSQL() & "(dep.InterestAmount,0) - " & GetIsNullForSQL() & "(dep.InterestPaid,0) - " & GetIsNullForSQL() & "(dep.CummulativeTax,0) as ClearBalance, ")
                    End If
                    ' The correlated subqueries add up Amount for the row's account. crdr below 4
                    ' counts as credit and crdr above 3 as debit. Deposit rows are also matched on
                    ' DepositNumber. For the live table, no date filter is added.
                    sb.Append(" (select sum(Amount) from " & strTableName & " where acno between " & pFAcno & " and " & pTAcno & " ")
                    If mworkingdate = CDate(pTrnDate) Then
                    Else
                        sb.Append(" and Trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' ")
                    End If
                    If blnOperative Then
                        sb.Append(" and status =0 and type<26 and crdr<4 and acno = d.acno ) as Credit , ")
                    Else
                        sb.Append(" and status =0 and type<26 and crdr<4 and acno = d.acno and DepositNumber=d.DepositNumber ) as Credit , ")
                    End If
                    sb.Append(" (select sum(Amount) from " & strTableName & " where acno between " & pFAcno & " and " & pTAcno & " ")
                    If mworkingdate = CDate(pTrnDate) Then
                    Else
                        sb.Append(" and Trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' ")
                    End If
                    If blnOperative Then
                        sb.Append(" and status =0 and type<26 and crdr>3  and acno = d.acno ) as Debit ,at.Alphacode,at.code ")
                    Else
                        sb.Append(" and status =0 and type<26 and crdr>3  and acno = d.acno and DepositNumber=d.DepositNumber ) as Debit ,at.Alphacode,at.code ")
                    End If
                    If blnOperative Then
                        ' Operative accounts join AccountMaster. Deposit accounts join
                        ' DepositMaster on both account and deposit number.
                        sb.Append(" from " & strTableName & " D,Accounts a,AccountMaster am,AccountType at ")
                        sb.Append(" where d.acno = a.acno and a.acno = am.acno ")
                    Else
                        sb.Append(" from " & strTableName & " D,Accounts a,DepositMaster dep,AccountType at ")
                        sb.Append(" where d.acno = a.acno and a.acno = dep.acno and d.DepositNumber=dep.DepositNumber ")
                    End If
                    sb.Append(strBaseCond)
                    ' Only authorised transaction rows with status 0 and type below 26 are used,
                    ' on accounts whose status is not 9.
                    sb.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(d.status,0) = 0 and d.type< 26  and d.Authorised = 1 ")
                    sb.Append(" and a.acno  between " & pFAcno & " and " & pTAcno & "  ")
                    sb.Append(" and at.code = a.actype and a.basetype= at.basetype and a.currencycode = at.currencycode ")
                    ' The account-type range is applied only when both bounds are above zero. A 0
                    ' bound means all types.
                    If pFAcType > 0 AndAlso pTAcType > 0 Then
                        sb.Append(" and a.actype between " & pFAcType & " and " & pTAcType)
                    End If
                    If mworkingdate = CDate(pTrnDate) Then
                    Else
                        sb.Append(" and d.Trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' ")
                    End If
                    ' DISTINCT collapses the repeated rows that an account's several transactions
                    ' produce, because every selected column is per account.
                    sb.Append(strCurrCond & " order by d.Trndate,a.acno  ")
                Else
                    If mworkingdate = CDate(pTrnDate) Then
                        strTableName = "DailyTransactions"
                    Else
                        strTableName = GetTrnMonthTableName(CDate(pTrnDate), True)
                    End If
                    ' Starts from base-type-1 accounts and left joins that date's Balances row for
                    ' mbranchcode, plus per-account credit and debit totals from the chosen table.
                    ' An account with no activity still appears if either of its balances is
                    ' nonzero.
                    sb.Append("SELECT distinct a.CurrencyCode,b.trndate as  TrnDate,a.actype,a.acno,a.name," & GetIsNullForSQL() & "(b.openingbalance,0) as openingbalance ")
                    sb.Append(" ," & GetIsNullForSQL() & "(b.closingbalance,0) as ClearBalance ")
                    sb.Append(" ," & GetIsNullForSQL() & "(credit.Amount,0) as Credit," & GetIsNullForSQL() & "(debit.Amount,0) as Debit,  ")
                    sb.Append(" at.Alphacode, at.code FROM Accounts a ")
                    sb.Append(" inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode ")
                    sb.Append(" left outer join Balances b on B.acno = a.acno ")
                    sb.Append(" and b.trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' ")
                    sb.Append(" and b.Branchcode = " & mbranchcode & " ")
                    sb.Append(" left outer join (SELECT AcNo,sum(Amount) as Amount ")
                    sb.Append(" FROM " & strTableName & " ")
                    sb.Append(" where trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and crdr < 4  ")
                    sb.Append(" and  acno  between " & pFAcno & " and " & pTAcno & " ")
                    sb.Append(" and Branchcode = " & mbranchcode & " ")
                    sb.Append(" group by acno) credit  ")
                    sb.Append(" on credit.acno = a.Acno ")
                    sb.Append(" left outer join ")
                    sb.Append(" (SELECT AcNo,sum(Amount) as Amount ")
                    sb.Append(" FROM " & strTableName & "  ")
                    sb.Append(" where trndate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and crdr > 3 ")
                    sb.Append(" and  acno  between " & pFAcno & " and " & pTAcno & " ")
                    sb.Append(" and Branchcode = " & mbranchcode & " ")
                    sb.Append(" group by acno) debit ")
                    sb.Append(" on debit.acno = a.Acno ")
                    sb.Append(" where(a.Status <> 9) ")
                    sb.Append(" and  a.acno  between " & pFAcno & " and " & pTAcno & " ")
                    sb.Append(" and a.BaseType = 1 ")
                    sb.Append(strBaseCond)
                    ' Rows where opening balance, closing balance, credit and debit are all 0 (or
                    ' null) are dropped. For example, an account with balances 0 and 0 but a
                    ' credit of 500 is kept.
                    sb.Append(" and (" & GetIsNullForSQL() & "(b.openingbalance,0) <>0 or " & GetIsNullForSQL() & "(b.closingbalance,0)  <> 0 ")
                    sb.Append(" or " & GetIsNullForSQL() & "(credit.Amount,0) <> 0 or " & GetIsNullForSQL() & "(debit.Amount,0) <> 0) ")
                End If
                dtRpt = OpenDataTable(sb.ToString(), "", True)
            End If
            AddToLog("GetTodayOprAcBal", sb.ToString())
            ' Returns Nothing without binding the report when no rows come back. This also happens
            ' when GetReport failed and dtRpt is still the empty table.
            If dtRpt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The title shows mworkingdate, not pTrnDate.
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), Engine.TextObject).Text = "Today Operative Acount Balance Report As On Date  : " & mworkingdate.ToString("dd/MM/yyyy")
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), Engine.TextObject).Text = userid & " / " & terminalid
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(dtRpt)
            blnData = True
            Return objCallRpt.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTodayOprAcBal", g_modName, True)
        Finally
            ' Runs on both success and failure, after the SQL has already been logged.
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists today's clearing entries from DailyTransactions (crdr 2 and 5) for accounts within the
    ''' given number range and account-type code range, for account types with basetype 1 to 5.
    ''' </summary>
    Public Function GetCleringTransaction(ByRef blnData As Boolean, ByVal FAcType As Double, ByVal TAcType As Double, ByVal pStartAcNo As Double, ByVal pEndAcNo As Double, ByVal BranchId As Short, ByVal userid As String, ByVal terminalid As Integer) As Engine.ReportDocument
        Dim strSql As String = Nothing
        Dim objCallRpt As clsCallReport
        Dim dtRpt As New DataTable
        objCallRpt = New clsCallReport
        Try
            If objCallRpt.GetReport(9188, RptFileTypeEnum.Clearing, True) Then
                ' The CASE expressions split each entry into one column. For example, a row with
                ' crdr 5 and Amount 1000 gives Credit 0 and Debit 1000, while crdr 2 fills Credit
                ' instead. Only authorised rows with Type below 26 are included.
                strSql = "SElect c.AlphaCode As AcType,c.code, b.name,a.AcNo , (case a.crdr when 2 then a.Amount  else 0  end) as Credit,(case a.crdr when 5 then a.Amount  else 0  end) as Debit  from Dailytransactions a , Accounts b ,AccountType c where a.crdr in (2,5) and a.Authorised = 1 and  (a.Acno>=" & pStartAcNo & _
                    " and a.AcNO <= " & pEndAcNo & _
                    ") and a.Type < 26 and a.acno=b.acno  and c.basetype in(1,2,3,4,5) and b.acType = c.code and c.Code >= " & FAcType & _
                    " and c.code <= " & TAcType & "  order by a.AcNo"
                dtRpt = OpenDataTable(strSql, "", True)
            End If
            AddToLog("GetCleringTransaction", strSql)
            ' An empty result, including one left by a failed GetReport, returns Nothing and
            ' leaves blnData False.
            If dtRpt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The Clearing template names its header objects txtRepTitle, txtBank and
            ' txtuid_terminal. The title date is the machine clock's DateTime.Now, not a working
            ' date.
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), Engine.TextObject).Text = "Clearing Transaction Report on Daily Basis  : " & DateTime.Now.ToString("dd/MM/yyyy")
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), Engine.TextObject).Text = gStrRepHeader
            CType(objCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), Engine.TextObject).Text = userid & " / " & terminalid
            objCallRpt.m_Report.Database.Tables(0).SetDataSource(dtRpt)
            blnData = True
            Return objCallRpt.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCleringTransaction", g_modName, True)
        End Try
    End Function

End Class
