' Builds the Product Wise Balance Crystal report for one branch, or for all branches from head
' office, as on a given working date. GetProductWiseReport first fetches the USD note rate for
' that date, then loads the report template and builds SQL: per account with customer type for
' selection 1, or per product and GL account through a temporary table for selection 2. The rows
' are bound to the report, header texts and section visibility are set, and the report is
' returned. The Finally block drops the DB2 temporary table or closes the SQL Server connection.
#If DOTNET Then
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Data
#End If
Partial Public Class clsReport3
    Inherits clsCommon
#If DOTNET Then
    ''' <summary>
    ''' Returns the bound ReportDocument and sets blnData to True, or returns Nothing with blnData
    ''' False when the query yields no rows. The SQL text depends on DBType, on reportSelection, and
    ''' on whether pWorkingDate equals the branch's current working date.
    ''' </summary>
    Public Function GetProductWiseReport(ByRef blnData As Boolean, ByVal pBrCode As Integer, ByVal reportSelection As Integer, _
                                        ByVal pWorkingDate As Object, ByVal pUserID As String, ByVal pTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lRptNew As New clsCallReport
        Dim lDTable As New DataTable
        ' One builder is reused: for selection 2 it holds the temp-table creation first, is
        ' emptied, and then holds the final select.
        Dim m_strSQL As New Text.StringBuilder
        ' Holds the temporary table name for selection 2 so the Finally block can drop it on DB2.
        ' It stays empty for selection 1, so nothing is dropped then.
        Dim lstrTmpTabel As String = ""
        Dim lstrTempTable As String = ""
        ' Cached once so the same SQL text can use whichever null-replacement function the current
        ' database needs.
        Dim lstrISNULL As String = GetIsNullForSQL()
        ' Holds the USD note rate and is the divisor in every TotAmtUSD expression. For example, a
        ' balance of 1000 in a currency with note rate 2 and a USD rate of 4 gives 1000 * 2 / 4 =
        ' 500.
        Dim dTotAmt As Decimal
        Dim dUSDRate As Object
        Dim dWorkingDate As Date

        Try
            dWorkingDate = GetWorkingDate(pBrCode)
            ' A report date other than the branch's working date is a past date, so the USD rate
            ' comes from currencyhistory for that exact date. Otherwise the current rate in
            ' currency is used.
            If dWorkingDate <> pWorkingDate Then
                dUSDRate = ExecuteScalar("select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(pWorkingDate, False) & "' and  code='USD'", True)
            Else
                dUSDRate = ExecuteScalar("select " & GetIsNullForSQL() & "(NotRate,1) from currency where code='USD'", True)
            End If

            ' ISNULL(NotRate,1) only covers a row whose rate is null. When no row matches at all,
            ' the scalar is Nothing and the divisor falls back to 1, leaving converted amounts
            ' equal to rate times balance.
            If dUSDRate Is Nothing Then
                dTotAmt = 1
            Else
                dTotAmt = dUSDRate
            End If
            ' If the template cannot be loaded, the function exits, returning Nothing and leaving
            ' blnData as the caller passed it.
            If lRptNew.GetReport(LoanFacilityReports.Product_Wise_Balance_Report, RptFileTypeEnum.CrystalReportFiles, True) = False Then Exit Function
            ' Only selections 1 and 2 build any SQL.
            Select Case reportSelection
                Case 1 'Product Wise Report with Customer Details
                    ' For a past date, balances cannot be read from the account's current fields,
                    ' so each balance is rebuilt from the balances history.
                    If dWorkingDate <> pWorkingDate Then
                        If DBType = DataBaseTypeEnum.SQLServer Then
                            ' The closing balance falls back in three steps: the balances row's
                            ' closing balance on the date, else the opening balance of the
                            ' earliest later row, else the account's own opening balance. Accounts
                            ' with status 9 count only if their closing date is on or after the
                            ' report date, and every account must have opened on or before it.
                            m_strSQL.Append("select a.*,a.ClosingBal * (cast(c.notrate as money) / " & dTotAmt & " ) as TotAmtUSD from " & _
                            "(Select M.BranchCode,BM.Name brName,M.ACno,M.Name,M.BaseType,m.actype, t.AlphaCode,T.AccountName ,m.currencycode, 0 TotOpAcs , OpeningBalance OpeningBal , " & _
                            " (select  isnull((select closingbalance from balances where acno=am.acno and trndate='" & GetDateStringForSQL(pWorkingDate, False) & "'), " & _
                            " isnull((select top 1 openingbalance from balances where acno=am.acno and trndate>'" & GetDateStringForSQL(pWorkingDate, False) & "' order by trndate), " & _
                            " (isnull(m.openingbalance,0))))) ClosingBal" & _
                            ",ctc.Description CustTypeDescr  from Accounts M inner join BranchMaster BM on M.BranchCode = BM.Code " & _
                            " inner join customer c on M.CustomerNumber = C.Code " & _
                            " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype ,AccountMaster AM, AccountType T " & _
                            " Where M.AcType = T.Code And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) And (IsNull(M.Status,0) <> 9 or (IsNull(M.Status,0)=9 and m.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "'))" & _
                            " And M.BaseType > 1  and m.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "' And M.Acno=AM.Acno And m.BranchCode=AM.BranchCode ")
                            ' At the head-office branch code the branch filter is left off, so
                            ' every branch is reported.
                            If pBrCode <> HOBRANCHCODE Then
                                m_strSQL.Append(" And M.BranchCode = " & pBrCode)
                            End If
                            ' The second half covers BaseType 6 accounts, summing each account's
                            ' DepositMaster rows. A status-9 deposit adds 0. When the GL account
                            ' differs from the interest payable account, the balance is deposit
                            ' minus part withdrawal, e.g. 1000 - 200 = 800. When they are the
                            ' same, it is deposit plus interest minus part withdrawal, interest
                            ' paid and tax, e.g. 1050 - 225 = 825.
                            m_strSQL.Append(" union All Select A.BranchCode,BM.Name brName,A.ACno,A.Name,A.BaseType," & _
                            "A.actype, t.AlphaCode,T.AccountName,a.currencycode , 0 TotOpAcs , OpeningBalance OpeningBal , isnull(m.balance,0) clearbalance" & _
                             ",ctc.Description CustTypeDescr  from Accounts A inner join BranchMaster BM on A.BranchCode = BM.Code " & _
                             " inner join customer c on A.CustomerNumber = C.Code " & _
                             " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype " & _
                             " inner join AccountType T on A.Basetype=6 And A.Actype=T.Code And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode) " & _
                             " inner join (select D.acno, SUM(case D.Status when 9 then 0 else case when t.glaccountnumber<>t.interestpayableaccount then (ISNULL(depositamount,0) - ISNULL(partwithdrawal,0)) " & _
                             " ELSE (ISNULL(depositamount,0)+ISNULL(INTERESTAMOUNT,0)) - (ISNULL(partwithdrawal,0)+ISNULL(INTERESTPAID,0)+ISNULL(CUMMULATIVETAX,0)) end   end) as Balance from DepositMaster D" & _
                                 " inner join  accounts A on D.acno = A.acno and a.branchcode = A.Branchcode " & _
                                 " inner join AccountType T on A.AcType=T.Code And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode)  " & _
                                 " Where (IsNull(D.Status, 0) <> 9 or (IsNull(D.Status,0)=9 and D.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) " & _
                                 " and D.DepositDate <='" & GetDateStringForSQL(pWorkingDate, False) & "' group by D.acno) m on A.Acno=M.Acno and (IsNull(a.Status, 0) <> 9 or (IsNull(a.Status,0)=9 and a.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) " & _
                                " and a.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "'")
                            If pBrCode <> HOBRANCHCODE Then
                                m_strSQL.Append(" And A.BranchCode = " & pBrCode)
                            End If
                            ' A UNION takes its column names from its first select, so the deposit
                            ' half's clearbalance arrives as ClosingBal. TotAmtUSD is then
                            ' computed once over both halves against each row's currency.
                            m_strSQL.Append(" ) a ,Currency c where a.currencycode=c.code ")
                        Else
                            ' The balance as on pWorkingDate, selected as ClosingBal and converted again for TotAmtUSD.
                            Dim strClosingBal As String = "nvl(nvl((select  closingbalance from balances where balances.acno=am.acno and trndate='" & GetDateStringForSQL(pWorkingDate, False) & "'), " & _
                                " (select openingbalance from clearbal where clearbal.acno =am.acno and rownum <2)),m.openingbalance)"
                            ' This branch uses nvl, rownum and WITH clauses. The clearbal subquery
                            ' lists balances rows from the report date onward, ordered by trndate,
                            ' and rownum < 2 takes one of them as the fallback opening balance.
                            ' strClosingBal is pasted twice because the ClosingBal alias cannot be
                            ' referenced in the same select list.
                            m_strSQL.Append("select * from " & _
                           "(with  clearbal as (select acno ,openingbalance from balances where trndate >='" & GetDateStringForSQL(pWorkingDate, False) & "' order by trndate) " & _
                           " Select M.BranchCode,BM.Name brName,M.ACno,M.Name,M.BaseType,m.actype, t.AlphaCode,T.AccountName ,m.currencycode, 0 TotOpAcs , OpeningBalance as OpeningBal , " & _
                           " " & strClosingBal & " as ClosingBal, " & _
                           " (" & strClosingBal & " * (select nvl(notrate,1) from currency where code=m.currencycode) / " & dTotAmt & ") TotAmtUSD" & _
                           ",ctc.Description CustTypeDescr  from Accounts M inner join BranchMaster BM on M.BranchCode = BM.Code " & _
                           " inner join customer c on M.CustomerNumber = C.Code " & _
                           " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype ,AccountMaster AM, AccountType T " & _
                           " Where(M.AcType = T.Code And UPPER(M.CurrencyCode) = UPPER(T.CurrencyCode) And (nvl(M.Status, 0) <> 9 or (nvl(M.Status,0)=9 and m.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) And M.BaseType > 1 and m.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "') " & _
                           " And M.Acno=AM.Acno And m.BranchCode=AM.BranchCode ")
                            If pBrCode <> HOBRANCHCODE Then
                                m_strSQL.Append(" And M.BranchCode = " & pBrCode)
                            End If
                            ' Each half is a separate derived table because each carries its own
                            ' WITH clause. That is why clearbal can be defined differently in the
                            ' deposit half below.
                            m_strSQL.Append(") a ")
                            ' The deposit's balance as on pWorkingDate, selected as clearbalance and converted again for TotAmtUSD.
                            Dim strFdClosingBal As String = "nvl((select f.closingbalance from fdbalances f where f.acno=m.acno and f.depositnumber=m.depositnumber and f.trndate='" & GetDateStringForSQL(pWorkingDate, False) & "'), " & _
                                " nvl((select  f.closingbalance from clearbal f where f.acno=m.acno and f.depositnumber=m.depositnumber and rownum <2 ),(nvl(depositamount,0)-nvl(partwithdrawal,0))))"
                            ' Deposit rows come per deposit number: the scheme is reported as
                            ' actype, and balances come from fdbalances keyed by account and
                            ' deposit number. The fallback is deposit amount minus part
                            ' withdrawal. Unlike the account half, clearbal here starts strictly
                            ' after the report date.
                            m_strSQL.Append(" union all select *from (with clearbal as (select *from fdbalances where trndate >'" & GetDateStringForSQL(pWorkingDate, False) & "' order by trndate) " & _
                                " Select A.BranchCode,BM.Name brName,A.ACno,A.Name,A.BaseType,m.Scheme actype, t.AlphaCode,T.AccountName,a.currencycode , 0 TotOpAcs , OpeningBalance OpeningBal , " & _
                                strFdClosingBal & " as  clearbalance " & _
                                " ,(" & strFdClosingBal & " * (select nvl(notrate,1) from currency where code=a.currencycode) / " & dTotAmt & ") TotAmtUSD" & _
                                ",ctc.Description CustTypeDescr  from Accounts A inner join BranchMaster BM on A.BranchCode = BM.Code " & _
                                " inner join customer c on A.CustomerNumber = C.Code " & _
                                " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype ,DepositMaster M,AccountType T " & _
                                " Where(m.Scheme = t.Code And (nvl(m.Status, 0) <> 9 or (nvl(m.Status,0)=9 and m.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) and m.DepositDate <='" & GetDateStringForSQL(pWorkingDate, False) & "')  And A.Acno=M.Acno And A.Basetype=6 And A.Actype=T.Code And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode) " & _
                                " And A.BranchCode=M.BranchCode ")
                            ' Same head-office rule as above, applied to the deposit half.
                            If pBrCode <> HOBRANCHCODE Then
                                m_strSQL.Append(" And A.BranchCode = " & pBrCode)
                            End If
                            m_strSQL.Append(") a ")
                        End If
                    Else
                        ' For the current working date, ClearBalance on Accounts is taken as the
                        ' closing balance. On DB2 the rate ratio is cast to NUMBER(5,4) before
                        ' multiplying, while SQL Server casts the rate to money and then divides.
                        Select Case DBType
                            Case DataBaseTypeEnum.DB2
                                m_strSQL.Append("select a.*,a.ClosingBal * (cast((c.notrate / " & dTotAmt & ") as NUMBER(5,4)) ")
                            Case DataBaseTypeEnum.SQLServer
                                m_strSQL.Append("select a.*,a.ClosingBal * (cast(c.notrate as money) / " & dTotAmt & " ")
                        End Select

                        ' The leading parenthesis closes the one opened in the DB2 or SQL Server
                        ' fragment above, so those fragments and this one must change together.
                        m_strSQL.Append(" ) as TotAmtUSD from " & _
                        "(Select M.BranchCode,BM.Name brName,M.ACno,M.Name,M.BaseType,m.actype, t.AlphaCode,T.AccountName ,m.currencycode, 0 TotOpAcs , OpeningBalance OpeningBal ,ClearBalance as ClosingBal" & _
                             ",ctc.Description CustTypeDescr  from Accounts M inner join BranchMaster BM on M.BranchCode = BM.Code " & _
                             " inner join customer c on M.CustomerNumber = C.Code " & _
                             " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype ,AccountMaster AM, AccountType T " & _
                             " Where M.AcType = T.Code And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) And (" & lstrISNULL & "(M.Status,0) <> 9 or (" & lstrISNULL & "(M.Status,0)=9 and m.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) " & _
                             " And M.BaseType > 1  and m.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "' And M.Acno=AM.Acno And m.BranchCode=AM.BranchCode ")
                        If pBrCode <> HOBRANCHCODE Then
                            m_strSQL.Append(" And M.BranchCode = " & pBrCode)
                        End If
                        ' Deposit half for the current date, using the same status-9 and
                        ' interest-payable summing rules as the SQL Server past-date query.
                        m_strSQL.Append(" union All Select A.BranchCode,BM.Name brName,A.ACno,A.Name,A.BaseType," & _
                        "A.actype, t.AlphaCode,T.AccountName,a.currencycode , 0 TotOpAcs , OpeningBalance OpeningBal , " & lstrISNULL & "(m.balance,0) ClosingBal" & _
                                 ",ctc.Description CustTypeDescr   from Accounts A inner join BranchMaster BM on A.BranchCode = BM.Code " & _
                                " inner join customer c on A.CustomerNumber = C.Code " & _
                                " left outer join customertypecontrol ctc on c.customerType = ctc.customertype and c.basetype = ctc.basetype " & _
                                " inner join AccountType T on A.Basetype=6 And A.Actype=T.Code And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode) " & _
                                " inner join (select D.acno, SUM(case D.Status when 9 then 0 else case when t.glaccountnumber<>t.interestpayableaccount then (" & lstrISNULL & "(depositamount,0) - " & lstrISNULL & "(partwithdrawal,0)) " & _
                                " ELSE (" & lstrISNULL & "(depositamount,0)+" & lstrISNULL & "(INTERESTAMOUNT,0)) - (" & lstrISNULL & "(partwithdrawal,0)+" & lstrISNULL & "(INTERESTPAID,0)+" & lstrISNULL & "(CUMMULATIVETAX,0)) end   end) as Balance " & _
                                " from DepositMaster D" & _
                                " inner join  accounts A on D.acno = A.acno and a.branchcode = A.Branchcode  " & _
                                " inner join AccountType T on A.AcType=T.Code And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode)  " & _
                                " Where (" & lstrISNULL & "(D.Status, 0) <> 9 or (" & lstrISNULL & "(D.Status,0)=9 and D.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) " & _
                                " and D.DepositDate <='" & GetDateStringForSQL(pWorkingDate, False) & "' group by D.acno) m on A.Acno=M.Acno and (" & lstrISNULL & "(a.Status, 0) <> 9 or (" & lstrISNULL & "(a.Status,0)=9 and a.closingdate >='" & GetDateStringForSQL(pWorkingDate, False) & "')) " & _
                                " and a.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "'")
                        ' Head-office rule for the deposit half.
                        If pBrCode <> HOBRANCHCODE Then
                            m_strSQL.Append(" And A.BranchCode = " & pBrCode)
                        End If
                        ' Joins the combined rows to Currency for the note rate used in TotAmtUSD.
                        m_strSQL.Append(" ) a ,Currency c where a.currencycode=c.code ")
                    End If
                ' The summary is built in two passes. The first groups accounts by branch, GL
                ' account, product, currency and alpha code into a temporary table. The second
                ' joins that table to branch, account type and currency rates.
                Case 2 'Product Wise Report without Customer Details

                    If DBType = DataBaseTypeEnum.DB2 Then
                        ' The timestamp and terminal id make the name differ between terminals and
                        ' runs. On DB2 this is an ordinary table that the Finally block must drop.
                        lstrTmpTabel = "TempTab1" & Date.Now.ToString("ddmmyyyyhhmmss") & pTerminalId
                    Else

                        ' The # prefix makes a SQL Server local temporary table, which is visible
                        ' only to the session that created it.
                        lstrTmpTabel = "#TempTab1" & Date.Now.ToString("ddmmyyyyhhmmss") & pTerminalId
                    End If

                    ' Removes any table left under the same name so the create below does not
                    ' fail.
                    DropTableExist(lstrTmpTabel, True)

                    If DBType = DataBaseTypeEnum.DB2 Then
                        ' TotOpAcs counts the accounts in each group. ClosingBal is read from the
                        ' GL account's balance, so every account in a group carries the same value
                        ' and MAX only collapses them. MAX(OpeningBal) keeps the largest account
                        ' opening balance. The closing balance falls back from the dated balance
                        ' to the earliest later opening balance, then to branchglpl, then to 0.
                        m_strSQL.Append("Create Table " & lstrTmpTabel & " AS " & _
                                        "select ab.BranchCode,ab.actype,ab.currencycode, ab.AlphaCode , count(*) as TotOpAcs , MAx(ab.OpeningBal) as OpeningBal , Max(ab.ClosingBal  ) as ClosingBal ,ab.GLaccountnumber  " & _
                                        "from (Select t.glaccountnumber, M.BranchCode,m.actype,m.currencycode, t.AlphaCode ,  OpeningBalance as OpeningBal ," & _
                                        "(nvl((select closingbalance from balances where acno=t.glaccountnumber and trndate='" & GetDateStringForSQL(pWorkingDate, False) & "' and branchcode =m.branchcode), " & _
                                        " nvl((select openingbalance from balances where acno=t.glaccountnumber and branchcode =m.branchcode and rownum < 2 and trndate=(select min(trndate) from balances where acno=t.glaccountnumber and trndate>'" & GetDateStringForSQL(pWorkingDate, False) & "' and branchcode =m.branchcode)), " & _
                                        " (nvl((select closingbalance from branchglpl where acno = t.glaccountnumber and branchcode =  m.branchcode),0))))) as ClosingBal from Accounts M, AccountType T " & _
                                        "Where M.AcType = T.Code  And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) And (NVL(M.Status,0) <> 9 or (NVL(M.Status,0)=9 and m.closingdate >'" & GetDateStringForSQL(pWorkingDate, False) & "')) And  M.BaseType > 1 and m.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "'")

                        ' Branch filter inside the grouped subquery, so the counts cover only that
                        ' branch.
                        If pBrCode <> HOBRANCHCODE Then
                            m_strSQL.Append(" And M.BranchCode = " & pBrCode)
                        End If
                        m_strSQL.Append(" ) ab ")


                        ' The grouping includes the GL account and branch, so each group has
                        ' exactly one GL-derived closing balance.
                        m_strSQL.Append(" group by ab.BranchCode,ab.glaccountnumber, ab.actype,ab.currencycode, ab.AlphaCode order by ab.GlAccountNumber")
                    Else
                        ' SELECT ... INTO creates the SQL Server temporary table with the same
                        ' columns and balance fallbacks as the DB2 statement. Closed accounts
                        ' count only when their closing date is after the report date.
                        m_strSQL.Append("select ab.BranchCode,ab.actype,ab.currencycode, ab.AlphaCode , count(*) as TotOpAcs , MAx(ab.OpeningBal) as OpeningBal , Max(ab.ClosingBal  ) as ClosingBal ,ab.GLaccountnumber  into " & lstrTmpTabel & _
                                        " from (Select t.glaccountnumber, M.BranchCode,m.actype,m.currencycode, t.AlphaCode ,  OpeningBalance as OpeningBal ," & _
                                        "(select  isnull((select closingbalance from balances where acno=t.glaccountnumber and trndate='" & GetDateStringForSQL(pWorkingDate, False) & "' and branchcode =m.branchcode), " & _
                                        " isnull((select top 1 openingbalance from balances where acno=t.glaccountnumber and trndate>'" & GetDateStringForSQL(pWorkingDate, False) & "' and branchcode =m.branchcode order by trndate), " & _
                                        " (isnull((select closingbalance from branchglpl where acno = t.glaccountnumber and branchcode =  m.branchcode),0)))))  " & _
                                        " as ClosingBal " & _
                                        " from Accounts M, AccountType T Where M.AcType = T.Code  And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) And (IsNull(M.Status,0) <> 9 or (IsNull(M.Status,0)=9 and m.closingdate >'" & GetDateStringForSQL(pWorkingDate, False) & "')) And  M.BaseType > 1 and m.openingdate <='" & GetDateStringForSQL(pWorkingDate, False) & "'")

                        If pBrCode <> HOBRANCHCODE Then
                            m_strSQL.Append(" And M.BranchCode = " & pBrCode)
                        End If
                        m_strSQL.Append(" ) ab ")

                        m_strSQL.Append(" group by ab.BranchCode,ab.glaccountnumber, ab.actype,ab.currencycode, ab.AlphaCode order by ab.GlAccountNumber")
                    End If


                    ' Runs the creation immediately, because the select that follows reads from
                    ' the table it creates.
                    If DBType = DataBaseTypeEnum.DB2 Then
                        ExecuteQuery(m_strSQL.ToString, True, 180)
                    Else
                        ExecuteQuery(m_strSQL.ToString, False, 180)
                    End If

                    ' Empties the builder so the select below is not appended to the creation
                    ' text.
                    m_strSQL.Length = 0

                    If DBType = DataBaseTypeEnum.DB2 Then
                        ' A past date joins CurrencyHistory for that date's rates. Because it is
                        ' an inner join, groups whose currency has no history row on that date are
                        ' dropped. AccountType is an outer join, so a group without a matching
                        ' type still appears, with null type fields.
                        If pWorkingDate <> dWorkingDate Then
                            m_strSQL.Append("Select T1.BranchCode,BM.Name brName,t.BaseType, T1.actype,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal, t.AccountName, T.GLACCOUNTNUMBER,T.CurrencyCode" & _
                                            ",t1.ClosingBal * (cast((c.notrate / " & dTotAmt & ") as NUMBER(5,4))) as TotAmtUSD " & _
                                            " from " & lstrTmpTabel & " T1 inner join BranchMaster BM on T1.BranchCode = BM.Code " & _
                                            " left outer join AccountType T on T.code = T1.Actype And UPPER(T.CurrencyCode)=UPPER(T1.CurrencyCode)" & _
                                            " inner join CurrencyHistory c on t1.currencycode =c.Code " & _
                                            " and applcableratedate ='" & GetDateStringForSQL(pWorkingDate, False) & "' ")
                        Else
                            ' For the current date the rates come from Currency. The DB2
                            ' NUMBER(5,4) cast on the rate ratio is the same as in selection 1.
                            m_strSQL.Append("Select T1.BranchCode,BM.Name brName,t.BaseType, T1.actype,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal, t.AccountName, T.GLACCOUNTNUMBER,T.CurrencyCode" & _
                                           ",t1.ClosingBal * (cast((c.notrate / " & dTotAmt & ") as NUMBER(5,4))) as TotAmtUSD " & _
                                           " from " & lstrTmpTabel & " T1 inner join BranchMaster BM on T1.BranchCode = BM.Code " & _
                                           " left outer join AccountType T on T.code = T1.Actype And UPPER(T.CurrencyCode)=UPPER(T1.CurrencyCode)" & _
                                           " inner join Currency c on t1.currencycode =c.Code " & _
                                           " ")

                        End If
                    Else
                        ' SQL Server past-date select: same CurrencyHistory inner join as the DB2
                        ' version, with the rate cast to money before dividing.
                        If pWorkingDate <> dWorkingDate Then
                            m_strSQL.Append("Select T1.BranchCode,BM.Name brName,t.BaseType, T1.actype,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal, t.AccountName, T.GLACCOUNTNUMBER,T.CurrencyCode" & _
                                          ",t1.ClosingBal * (cast(c.notrate as money) / " & dTotAmt & ") as TotAmtUSD " & _
                                          " from " & lstrTmpTabel & " T1 inner join BranchMaster BM on T1.BranchCode = BM.Code " & _
                                          " left outer join AccountType T on T.code = T1.Actype And UPPER(T.CurrencyCode)=UPPER(T1.CurrencyCode)" & _
                                          " inner join CurrencyHistory c on t1.currencycode =c.Code " & _
                                          " and applcableratedate ='" & GetDateStringForSQL(pWorkingDate, False) & "' ")
                        Else
                            ' SQL Server current-date select against Currency.
                            m_strSQL.Append("Select T1.BranchCode,BM.Name brName,t.BaseType, T1.actype,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal, t.AccountName, T.GLACCOUNTNUMBER,T.CurrencyCode" & _
                                            ",t1.ClosingBal * (cast(c.notrate as money) / " & dTotAmt & " ) as TotAmtUSD " & _
                                            " from " & lstrTmpTabel & " T1 inner join BranchMaster BM on T1.BranchCode = BM.Code " & _
                                            " left outer join AccountType T on T.code = T1.Actype And UPPER(T.CurrencyCode)=UPPER(T1.CurrencyCode)" & _
                                            " inner join Currency c on t1.currencycode =c.Code " & _
                                            " ")

                        End If


                    End If

            End Select

            ' For selection 2 this reads the temporary table, which still exists because it is
            ' dropped only in Finally.
            lDTable = OpenDataTable(m_strSQL.ToString, "", True)

            ' An empty result returns early, but the Finally block still releases the table and
            ' connection.
            If lDTable.Rows.Count = 0 Then blnData = False : Return Nothing

            ' The DataTable's column names must match the fields defined in the template's first
            ' table.
            lRptNew.m_Report.Database.Tables(0).SetDataSource(lDTable)

            ' Errors while setting texts or sections are swallowed, so a template lacking one of
            ' these named objects still returns a report.
            Try
                ' pWorkingDate is concatenated in its default string form.
                CType(lRptNew.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Product Wise Report as on date " & pWorkingDate
                CType(lRptNew.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(lRptNew.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pUserID & " / " & pTerminalId
                ' Selection 1 shows the detail rows and group header and hides the group footer.
                ' Selection 2 reverses this, leaving the grouped summary rows.
                Select Case reportSelection
                    Case 1
                        lRptNew.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                        lRptNew.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                        lRptNew.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False

                    Case 2
                        lRptNew.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                        lRptNew.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                        lRptNew.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True

                End Select
            Catch ex As Exception

            End Try

            blnData = True
            Return lRptNew.m_Report

        Catch ex As Exception
            ' Any failure is rethrown as the result of LANVOVEXError, tagged with the method name
            ' and g_modName.
            Throw LANVOVEXError(ex, "GetProductWiseReport", g_modName, True)
        Finally
            ' Runs on every exit path, including the early return for no rows.
            If Not lDTable Is Nothing Then lDTable.Clear() : lDTable.Dispose() : lDTable = Nothing
            lRptNew = Nothing

            ' DB2 temporary tables are real tables and are dropped here. On SQL Server the
            ' connection is closed instead, and the # table belongs to that session.
            Select Case DBType
                Case DataBaseTypeEnum.DB2
                    If lstrTmpTabel <> "" Then DropTableExist(lstrTmpTabel, True)
                    If lstrTempTable <> "" Then DropTableExist(lstrTempTable, True)
                Case DataBaseTypeEnum.SQLServer
                    cnClose()
            End Select
        End Try
    End Function
#End If
End Class
