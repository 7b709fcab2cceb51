' Builds a matrix report of accounts whose combined balance is negative, optionally joined by
' investment holdings, and groups them by interest rate, outstanding balance or repayment period
' as the report type chooses. GetALMLoanReport first calls the row, column and heading helpers,
' which set ArrRow, ArrCol, RowHead, RowCondition and ColHead for all later steps. It then creates
' a per-terminal detail table and writes one row per account, saving each row as it goes. Each row
' holds the account's row bucket, its balance spread over thirteen amount columns and a
' one-account flag. A second per-terminal table is then filled, either by copying those rows or by
' summing them per account type and row bucket. That table is bound to the loaded report and its
' subreports, and Finally drops both working tables.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility



Imports System.Math
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows.Forms

Partial Public Class dALM : Inherits DataCommon
    'This provides Matrix type of report initializing to zero.

    Public Function GetALMLoanReport(ByRef blndata As Boolean, ByVal overduetitle As String, ByVal intReportType As Short, ByVal RepDate As Date, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal dblStAcno As Long, ByVal dblEnAcNo As Long, ByVal intNormal As Short, ByVal intOverDue As Short, ByVal intNPA As Short, ByVal intMatDate As Short, ByVal WorkingDate As Object, ByVal intTerminalId As Short, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal gBranchCity As String, ByVal pblUserID As String, Optional ByRef varIntRate As Object = Nothing, Optional ByRef varAmount As Object = Nothing, Optional ByVal varPeriod As Object = Nothing, Optional ByVal blnInvestmentData As Boolean = False) As ReportDocument

        ' Builds one detail row per account in the first working table. It then either copies
        ' those rows (type 7) or sums them by account type and row bucket into the second table,
        ' and binds that table to the report. Report types: 1 rate/period, 2 rate/balance, 3
        ' balance/period, 4 balance/rate, 5 period/rate, 6 period/balance, 7 account/period.
        Dim lngPaidInst As Integer
        ' Built only in the non-Oracle query branch. For each account it is rebuilt as the
        ' investment detail lookup for that account's key.
        Dim strInvQuery As String = Nothing
        ' Both table names are assigned just before their tables are created. Finally passes
        ' whatever these variables hold at that point to DelTmpTable.
        Dim strRTableName As String = Nothing
        Dim strTableName As String = Nothing
        ' Indices 0 to 11 receive the period cut-off dates as dd-MMM-yyyy text. Slot 12 is never
        ' filled, so every period search stops at 11 and falls through to the overflow index 12.
        Dim varDate(12) As Object
        Dim dblAmount As Decimal
        ' Thirteen per-account amount buckets, copied into Col0 to Col12 of the detail row. They
        ' are zeroed at the start of every account, so amounts never carry over between accounts.
        Dim varColHeadwiseAmount(12) As Decimal
        Dim dblPrinciple As Decimal
        Dim lngAmtColHeadIndex As Integer
        Dim varDueAmount As Decimal
        Dim lngDuePrinciple2 As Decimal
        Dim intImmediateInst As Integer
        Dim varCalDueDate As Object
        Dim lngFreqDays As Integer
        Dim varFirstInstDate As Object
        Dim grp As Integer
        Dim intCount As Integer
        Dim lngInstFreq As Integer
        Dim varInstallmentAmount As Decimal
        Dim lngRowIndex As Integer
        Dim varMaturityDate As Object
        Dim objCallReport As clsCallReport
        Dim lngNextInstDate As Date
        Dim varNextInstDate As Object
        ' Per-account flags that sit beside the amount buckets. Each account's bucketing path adds
        ' 1 to a single slot, so summing Sum0 to Sum12 later counts accounts per column.
        Dim lngColHeadwiseCount(12) As Long
        ' A fresh report loader for each call. Its m_Report is the document that is configured and
        ' returned.
        objCallReport = New clsCallReport
        Dim lngNumberofInst As Integer
        Dim dblNPABalance As Decimal
        Dim dblOverDue As Decimal
        Dim lngPrinciple As Decimal
        Dim rcvPrinciple As Decimal
        Dim lngColumnIndex As Integer
        Dim adotargettable As System.Data.DataTable
        Dim adosourcetable As System.Data.DataTable
        Dim invadosourcetable As System.Data.DataTable
        Dim adselrep As System.Data.DataTable
        Dim adoSelectAlphaCode As System.Data.DataTable
        Dim adselact As System.Data.DataTable

        ' Passed with the caught exception to the error wrapper in Catch, so the error names this
        ' routine's label.
        Const SOURCE As String = "GetDepositQuery"

        Try
            Dim invadselact As System.Data.DataTable
            Dim strInstOrMature As String
            ' Reused for every SQL statement in turn: table creation, the account query, each
            ' detail lookup and each summary aggregate.
            Dim strQuery As String
            Dim dblTmpPrin As Decimal
            Dim varPeriodSplit As Object
            Dim varSplit As Object
            Dim lngAmtColumnindex As Integer
            Dim cc As Short
            ' Reused as the new row for both tables. Each new row is added only after all its
            ' fields are set.
            Dim adoselcommand As DataRow
            Dim ccAct As Short

            ' These run before any bucketing; the code below reads ArrRow, ArrCol, RowHead,
            ' RowCondition and ColHead.
            FillRowArray(intReportType, varIntRate, varAmount, varPeriod)
            FillColArray(intReportType, varIntRate, varAmount, varPeriod)
            ' Both heading helpers receive WorkingDate, whereas the period cut-offs in varDate
            ' below are built from RepDate.
            LoanRowHead(intReportType, WorkingDate)
            LoanColHead(intReportType, WorkingDate)
            ' Types 2 and 4 have no period axis. Types 5 and 6 pick their row by date, and types
            ' 1, 3 and 7 spread instalments by date, so these five need varDate.
            If intReportType = 1 Or intReportType = 3 Or intReportType = 5 Or intReportType = 6 Or intReportType = 7 Then
                ' varPeriod must hold at least 12 "|"-separated entries of the form "n^u". When u
                ' is 0, n counts days; any other u makes n count months. Example: "30^0|6^1|..."
                ' gives RepDate + 30 days, then RepDate + 6 months. Types 2 and 4 never fill
                ' varDate and never read it.
                varSplit = Split(varPeriod, "|")
                ' Only entries 0 to 11 are read. Extra entries are ignored, and fewer than twelve
                ' make the indexing fail, which Catch wraps and rethrows.
                intCount = 0
                Do While intCount <= 11
                    varPeriodSplit = Split(varSplit(intCount), "^")
                    ' With Option Strict Off the unit text is compared to 0 numerically, so "0"
                    ' and "00" both select days.
                    If varPeriodSplit(1) = 0 Then
                        ' The dates are kept as formatted text and turned back into dates with
                        ' CDate wherever they are compared.
                        varDate(intCount) = RepDate.AddDays(varPeriodSplit(0)).ToString("dd-MMM-yyyy")
                    Else
                        varDate(intCount) = RepDate.AddMonths(varPeriodSplit(0)).ToString("dd-MMM-yyyy")
                    End If
                    intCount = intCount + 1
                Loop
            End If

            strInstOrMature = " a.acno between " & CStr(dblStAcno) & " and " & CStr(dblEnAcNo)

            ' The terminal id suffix gives each terminal its own working table. Both tables are
            ' dropped in Finally.
            strRTableName = "ALMLoanDetails" & intTerminalId.ToString.Trim

            ' DBType picks the SQL dialect. Both branches create the same column names in the same
            ' order, and the ordinal-based copies later depend on that order.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Col0 to Col12 receive the spread amounts, Sum0 to Sum12 the per-column account
                ' flags, and RowValue the row bucket index that the summary groups on.
                strQuery = "CREATE TABLE " & strRTableName _
                    & "(AcType number(5) default 0, AcNo number(15), PartyName varchar2 (40) default '', " _
                    & "Balance number(20,2) Default 0, OverDue number(20,2) Default 0, NPABalance number(20,2) Default 0, DrIntRate number(20,2) Default 0, " _
                    & "OpenDate date , InstAmt number(20,2) default 0, Principle number(20,2) default 0, NoOfInst number(5) default 0, " _
                    & "DueInst number(5) default 0, PaidInst number(5) default 0, InstFreq number(5) default 0, FIDate date , NIDate date , " _
                    & "Col0 number(20,2) Default 0, Col1 number(20,2) Default 0, Col2 number(20,2) Default 0, Col3 number(20,2) Default 0, Col4 number(20,2) Default 0, " _
                    & "Col5 number(20,2) Default 0, Col6 number(20,2) Default 0, Col7 number(20,2) Default 0, Col8 number(20,2) Default 0, Col9 number(20,2) Default 0, " _
                    & "Col10 number(20,2) Default 0, Col11 number(20,2) Default 0, Col12 number(20,2) Default 0, RowValue number(5) default 0, " _
                    & "RepIndex number(5) default 0, Sum0 number(5) Default 0, Sum1 number(5) Default 0, Sum2 number(5) Default 0, Sum3 number(5) Default 0, " _
                    & "Sum4 number(5) Default 0, Sum5 number(5) Default 0, Sum6 number(5) Default 0, Sum7 number(5) Default 0, Sum8 number(5) Default 0, " _
                    & "Sum9 number(5) Default 0, Sum10 number(5) Default 0, Sum11 number(5) Default 0, Sum12 number(5) Default 0, AlphaCode varchar(50) default '', AccountName varchar(50) default '')"
            Else
                ' The SQL Server layout uses varchar keys and Money amounts, but its column
                ' sequence matches the Oracle layout column for column.
                strQuery = "CREATE TABLE " & strRTableName _
                         & "(AcType varchar(10) default ''," _
                         & "AcNo varchar(15) default ''," _
                         & "[PartyName][varchar](40) default ''," _
                         & "[Balance][Money]Default 0," _
                         & "[OverDue][Money]Default 0," _
                         & "[NPABalance][Money]Default 0," _
                         & "[DrIntRate][Money]Default 0," _
                         & "[OpenDate][DateTime]," _
                         & "[InstAmt][money]default 0," _
                         & "[Principle][money]default 0," _
                         & "[NoOfInst][SmallInt]default 0," _
                         & "[DueInst][SmallInt]default 0," _
                         & "[PaidInst][SmallInt]default 0," _
                         & "[InstFreq][smallint]default 0," _
                         & "[FIDate][DateTime]," _
                         & "[NIDate][DateTime]," _
                         & "[Col0][Money]Default 0," _
                         & "[Col1][Money]Default 0," _
                         & "[Col2][Money]Default 0," _
                         & "[Col3][Money]Default 0," _
                         & "[Col4][Money]Default 0," _
                         & "[Col5][Money]Default 0," _
                         & "[Col6][Money]Default 0," _
                         & "[Col7][Money]Default 0," _
                         & "[Col8][Money]Default 0," _
                         & "[Col9][Money]Default 0," _
                         & "[Col10][Money]Default 0," _
                         & "[Col11][Money]Default 0," _
                         & "[Col12][Money]Default 0," _
                         & "[RowValue][smallint]default 0," _
                         & "[RepIndex][smallint]default 0," _
                         & "[Sum0][smallint]Default 0," _
                         & "[Sum1][smallint]Default 0," _
                         & "[Sum2][smallint]Default 0," _
                         & "[Sum3][smallint]Default 0," _
                         & "[Sum4][smallint]Default 0," _
                         & "[Sum5][smallint]Default 0," _
                         & "[Sum6][smallint]Default 0," _
                         & "[Sum7][smallint]Default 0," _
                         & "[Sum8][smallint]Default 0," _
                         & "[Sum9][smallint]Default 0," _
                         & "[Sum10][smallint]Default 0," _
                         & "[Sum11][smallint]Default 0," _
                         & "[Sum12][smallint]Default 0, AlphaCode varchar(50) default '', AccountName varchar(50) default '')"
            End If

            ' The working table must exist before the next OpenDataTable call can read its schema.
            CreateDummyTableBySQLString(strRTableName, strQuery)
            ' Selecting all columns from the new, still empty table gives a DataTable with the
            ' right schema, so NewRow yields rows in this layout.
            strQuery = "select * from " & strRTableName
            ' Rows added to this table are written back by UpdateDataTable after each account.
            adotargettable = OpenDataTable(strQuery, strRTableName, True)

            ' Reads accounts of base type 4 or 5 whose clear balance plus pending clearing plus
            ' accumulated interest is below zero. Status 9 and Authorised = 1 are excluded. An
            ' account appears once for each rate type 2 row ending after RepDate.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each account carries up to five interest slabs, amount1 to amount5 paired with
                ' rate1 to rate5. NULLs become 0, so the slab tests later always compare numbers.
                strQuery = " select a.actype,a.acno,a.name,a.openingdate as OpenDate," & _
                            "nvl(b.NPACode,0) as NPACode, " & _
                            " nvl(b.clearbalance,0) as rbal, nvl(b.pendingclg,0) as pclg, nvl(b.accumulatedint,0) as IntAccum, " & _
                            " nvl(c.amount1,0) as intAmt1, nvl(c.rate1,0) as intrate1, nvl(c.amount2,0) as intAmt2, nvl(c.rate2,0) as intrate2, " & _
                            " nvl(c.amount3,0) as intAmt3, nvl(c.rate3,0) as intrate3, " & _
                            " nvl(c.amount4,0) as intAmt4, nvl(c.rate4,0) as intrate4, " & _
                            " nvl(c.amount5,0) as intAmt5, nvl(c.rate5,0) as intrate5,at.Alphacode, at.AccountName " & _
                            " from accounts a, accountmaster b, intratemaster c , AccountType at" & _
                            " Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = b.Acno and a.acno = c.acno " & _
                            " and c.ratetype = " & 2 & " And a.Authorised <> 1 " & _
                            " and (nvl(b.clearbalance,0) + nvl(b.pendingclg,0) + nvl(b.accumulatedint,0)) < 0  and a.status <> 9" & _
                            " and a.basetype in (4, " & 5 & ")" & _
                            " and a.acno between " & dblStAcno & " and " & dblEnAcNo & _
                            " and a.actype between " & CStr(intStAcType) & " and " & CStr(intEnAcType) & _
                            " and c.endingdate > '" & GetDateStringForSQL(RepDate, False) & "'" & _
                            " order by a.acno "
            Else
                ' Account type and number are cast to varchar so prefixed investment keys fit the
                ' same columns. For the same reason the detail table uses varchar AcType and AcNo
                ' on SQL Server.
                strQuery = " select cast(a.actype as varchar) as actype, cast(a.acno as varchar) as acno, a.name,a.openingdate as OpenDate," & _
                            "isnull(b.NPACode,0) as NPACode, " & _
                            " isnull(b.clearbalance,0) as rbal, isnull(b.pendingclg,0) as pclg, isnull(b.accumulatedint,0) as IntAccum, " & _
                            " isnull(c.amount1,0) as intAmt1, isnull(c.rate1,0) as intrate1, isnull(c.amount2,0) as intAmt2, isnull(c.rate2,0) as intrate2, " & _
                            " isnull(c.amount3,0) as intAmt3, isnull(c.rate3,0) as intrate3, " & _
                            " isnull(c.amount4,0) as intAmt4, isnull(c.rate4,0) as intrate4, " & _
                            " isnull(c.amount5,0) as intAmt5, isnull(c.rate5,0) as intrate5,at.Alphacode, at.AccountName  " & _
                          " from accounts a, accountmaster b, intratemaster c, AccountType at" & _
                          " Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = b.Acno and a.acno = c.acno " & _
                          " and c.ratetype = " & 2 & " And a.Authorised <> 1 " & _
                          " and (isnull(b.clearbalance,0) + isnull(b.pendingclg,0) + isnull(b.accumulatedint,0)) < 0 " & _
                          " and a.status <> 9 and a.basetype in(4, " & 5 & ")" & _
                          " and a.acno between " & dblStAcno & " and " & dblEnAcNo & _
                            " and a.actype between " & CStr(intStAcType) & " and " & CStr(intEnAcType) & _
                          " and c.endingdate > '" & GetDateStringForSQL(RepDate, False) & "'" & _
                          " order by a.acno "
                ' Investment rows get keys prefixed SEC- or DEP-, so they never match a numeric
                ' account number. Slab 1 carries the whole balance at rate 99.99. That makes
                ' dblPrinciple <= intamt1 true, so rate bucketing places them at the first cut-off
                ' of at least 99.99.
                strInvQuery = "select 'SEC-' + cast(ST.TranId as varchar) as actype, 'SEC-' + cast(P.Docno as varchar) as acno, s.SecurityName as Name," & _
                           "p.Purchasedate as OpenDate, 0 as NPACode," & _
                           "ISNULL(PD.BalAmt,0) as rbal, 0 as pclg, 0 as IntAccum, " & _
                           "isnull(PD.BalAmt,0) as intAmt1, 99.99 as intrate1, 0 as intAmt2, 0 as intrate2,  " & _
                           "0 as intAmt3, 0 as intrate3,  " & _
                           "0 as intAmt4, 0 as intrate4,  " & _
                           "0 as intAmt5, 0 as intrate5, " & _
                           "ST.TypeCode as AlphaCode,ST.TYPENAME as AccountName " & _
                           "from ib_secpurchasedet pd  " & _
                           "INNER join IB_SecPurchase p  on pd.tranid = p.tranid INNER join ib_securitymaster s  " & _
                           "on pd.SecurityCode = s.SecurityCode  inner JOIN IB_SecTypeMaster ST ON ST.TypeCode = pd.sectype " & _
                           "where pd.balamt > 0 " & _
                           " And p.status = 0 and p.Authoind = 1  " & _
                           "and p.purchaseDate <= '" & GetDateStringForSQL(RepDate, False) & "' " & _
                           "and (p.Withdrawaldate is null or p.Withdrawaldate > '" & GetDateStringForSQL(RepDate, False) & "') " & _
                           "Union " & _
                           "select 'DEP-' + cast(b.TranId as varchar) as actype, 'DEP-' + cast(d.Docno as varchar) as acno, d.Series + '-' + d.FDReceiptNo as Name," & _
                           "DepositDate as OpenDate,0 as NPACode," & _
                           "ISNULL(d.Amount,0) as rbal, 0 as pclg, 0 as IntAccum, " & _
                           "ISNULL(d.Amount,0) as intAmt1, 99.99 as intrate1, 0 as intAmt2, 0 as intrate2,  " & _
                           "0 as intAmt3, 0 as intrate3,  " & _
                           "0 as intAmt4, 0 as intrate4,  " & _
                           "0 as intAmt5, 0 as intrate5," & _
                           "b.BankCode as AlphaCode,b.BankName  as AccountName  " & _
                           " from IB_BankDeposit d " & _
                           "  left outer join ib_corrbankmaster b on  " & _
                           "d.CorrBankTranId = b.TranId " & _
                           "  where d.status = 0 and d.Authoind = 1  " & _
                           "and d.DepositDate <= '" & GetDateStringForSQL(RepDate, False) & "' " & _
                           "and (d.WithdrawalDate is null Or d.WithdrawalDate > '" & GetDateStringForSQL(RepDate, False) & "') "

            End If

            ' Loan accounts come back ordered by account number. Investment rows, when requested,
            ' are appended after them and are processed last.
            adosourcetable = OpenDataTable(strQuery, "", True)
            If blnInvestmentData = True Then
                ' Investment holdings are read through OpenDataTableIB rather than OpenDataTable.
                invadosourcetable = OpenDataTableIB(strInvQuery)
                For intCount = 0 To invadosourcetable.Rows.Count - 1
                    ' The empty row is added first so that Rows.Count - 1 points at it while its
                    ' cells are filled.
                    adosourcetable.Rows.Add(adosourcetable.NewRow)
                    For cc = 0 To adosourcetable.Columns.Count - 1
                        ' The copy is positional over the loan query's columns. The investment
                        ' query must return at least that many columns, in the same order and
                        ' meaning, or rows get misplaced or indexing fails.
                        adosourcetable.Rows(adosourcetable.Rows.Count - 1)(cc) = invadosourcetable.Rows(intCount)(cc)
                    Next
                Next
            End If
            With adosourcetable
                ' With no accounts, the method returns Nothing and leaves blndata unchanged.
                ' Finally still runs.
                If .Rows.Count <= 0 Then
                    ' strError carries the reason for the Nothing result.
                    strError = " No Account Found For the ALM Report "
                    Exit Function
                End If

                ' Each source row yields at most one detail row. The three filters below can jump
                ' to NEXT_SELACT and leave it out.
                For Each row As DataRow In adosourcetable.Rows
                    ' Every per-account figure is reset here because an account whose detail
                    ' lookup returns no rows keeps whatever these variables hold. Without the
                    ' reset it would inherit the previous account's instalments, dates and
                    ' overdue.
                    dblOverDue = 0
                    dblPrinciple = 0
                    dblNPABalance = 0
                    lngInstFreq = 0
                    lngColumnIndex = 0
                    rcvPrinciple = 0
                    ' The dates start as the Integer 0, which IsDate rejects, so the later date
                    ' fallbacks treat them as missing.
                    varFirstInstDate = 0
                    varNextInstDate = 0
                    lngNumberofInst = 0
                    intImmediateInst = 0
                    varInstallmentAmount = 0
                    lngPrinciple = 0
                    varMaturityDate = 0
                    ' All thirteen buckets, including overflow slot 12, start at zero for every
                    ' account.
                    For intCount = 0 To 12
                        varColHeadwiseAmount(intCount) = 0
                        lngColHeadwiseCount(intCount) = 0
                    Next intCount
                    ' 12 is the overflow bucket. A completed For 0 To 11 also leaves its counter
                    ' at 12, so every bucketing loop below lands on index 12 when no cut-off
                    ' matches.
                    lngColumnIndex = 12
                    ' The selected balances are negative, so the absolute value makes Balance
                    ' positive.
                    dblPrinciple = System.Math.Abs(row.Item("rbal") + row.Item("pclg") + row.Item("IntAccum"))

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' On Oracle the account number is appended unquoted and matched as a
                        ' number.
                        strQuery = " SELECT nvl(l.InstalmentAmount,0) as installmentamount," & _
                                      " nvl(l.Principle,0) as principle, " & _
                                      " nvl(l.DuePrinciple,0) as DuePrinciple, nvl(l.DueInterest,0) as DueInterest, nvl(l.DueCharges,0) as DueCharges, " & _
                                      " nvl(l.RecPrinciple,0) as RecPrinciple, nvl(l.RecInterest,0) as RecInterest, nvl(l.RecCharges,0) as RecCharges, " & _
                                      " l.FirstInstDate, l.NextInstDate, " & _
                                      " nvl(l.NumberOfInst,0) as NumberOfInst, nvl(l.DueInstalment,0) as DueInst, nvl(l.paidinstalment,0) as PaidInst, " & _
                                      " nvl(l.InstFrequency,0) As InstFreq, l.InstallmentType, l.loanmaturitydate, a.openingdate as OpenDate " & _
                                      " FROM LoanDetails L,accounts a where l.acno = a.acno and L.Acno = " & row.Item("AcNo")
                    Else
                        ' The cast and quotes let one lookup serve both numeric loan accounts and
                        ' prefixed investment keys. A key such as SEC-15 simply matches no
                        ' LoanDetails row.
                        strQuery = " SELECT isnull(l.InstalmentAmount,0) as installmentamount," & _
                                 " isnull(l.Principle,0) as principle, " & _
                                 " isnull(l.DuePrinciple,0) as DuePrinciple, isnull(l.DueInterest,0) as DueInterest, isnull(l.DueCharges,0) as DueCharges, " & _
                                 " isnull(l.RecPrinciple,0) as RecPrinciple, isnull(l.RecInterest,0) as RecInterest, isnull(l.RecCharges,0) as RecCharges, " & _
                                 " l.FirstInstDate, l.NextInstDate, " & _
                                 " isnull(l.NumberOfInst,0) as NumberOfInst, isnull(l.DueInstalment,0) as DueInst, isnull(l.paidinstalment,0) as PaidInst, " & _
                                 " isnull(l.InstFrequency,0) As InstFreq, l.InstallmentType, l.loanmaturitydate, a.openingdate as OpenDate " & _
                                 " FROM LoanDetails L,accounts a where l.acno = a.acno and cast(L.Acno as varchar) = '" & row.Item("AcNo") & "'"
                        ' When no LoanDetails row matches, the limitaccount aggregate is the only
                        ' row. The account then still gets a principle, sanction and renewal
                        ' dates, and a one-instalment schedule.
                        strQuery = strQuery & " union all "
                        ' An aggregate without GROUP BY always returns one row, even when no
                        ' limitaccount row matches. This union therefore never comes back empty;
                        ' that row has zero amounts and NULL dates.
                        strQuery = strQuery & " select 0 as installmentamount," & _
                                                        "ISNULL(sum(l.Amount),0) as principle," & _
                                                        " 0 as DuePrinciple, 0 as DueInterest, 0 as DueCharges,  " & _
                                                        " 0 as RecPrinciple, 0 as RecInterest, 0 as RecCharges,  " & _
                                                        " min(SanctionDate) as FirstInstDate, max(RenewalDate) as NextInstDate,  " & _
                                                        " 1 as NumberOfInst, 0 as DueInst, 1 as PaidInst,  " & _
                                                        " 1 As InstFreq, 1 as InstallmentType, max(RenewalDate)  as loanmaturitydate, min(SanctionDate) as OpenDate  " & _
                                                        " from limitaccount l,accounts a where l.acno = a.acno and a.basetype = 4 and  " & _
                                                        " l.status <> 9 and cast(L.Acno as varchar) = '" & row.Item("AcNo") & "'"
                        ' Per-row investment detail matched on the prefixed key. Principle is the
                        ' balance, the maturity date serves as both next and maturity date, and it
                        ' is one instalment with none due.
                        strInvQuery = "select 0 as installmentamount, PD.BalAmt as principle, 0 as DuePrinciple, 0 as DueInterest, 0 as DueCharges,  " & _
                           "0 as RecPrinciple, 0 as RecInterest, 0 as RecCharges,  " & _
                           "p.Purchasedate as FirstInstDate, s.maturitydate as NextInstDate,  " & _
                           "1 as NumberOfInst, 0 as DueInst, 1 as PaidInst,  " & _
                           "1 As InstFreq, 1 as InstallmentType, s.maturitydate as loanmaturitydate, p.Purchasedate as OpenDate " & _
                           "from ib_secpurchasedet pd  " & _
                           "INNER join IB_SecPurchase p  on pd.tranid = p.tranid INNER join ib_securitymaster s  " & _
                           "on pd.SecurityCode = s.SecurityCode  inner JOIN IB_SecTypeMaster ST ON ST.TypeCode = pd.sectype " & _
                           "where pd.balamt > 0 " & _
                           " And p.status = 0 and p.Authoind = 1  " & _
                           "and p.purchaseDate <= '" & GetDateStringForSQL(RepDate, False) & "' " & _
                           "and (p.Withdrawaldate is null or p.Withdrawaldate > '" & GetDateStringForSQL(RepDate, False) & "') " & _
                           " and 'SEC-' + cast(P.Docno as varchar)='" & row.Item("AcNo") & "' "
                        ' UNION joins the security and deposit lookups and removes duplicate rows.
                        ' A given key carries only one prefix, so at most one side can match it.
                        strInvQuery = strInvQuery & "Union " & _
                           "select 0 as installmentamount,ISNULL(d.Amount,0) as principle, 0 as DuePrinciple, 0 as DueInterest, 0 as DueCharges, " & _
                           " 0 as RecPrinciple, 0 as RecInterest, 0 as RecCharges, " & _
                           " DepositDate as FirstInstDate, MaturityDate as NextInstDate, " & _
                           " 1 as NumberOfInst, 0 as DueInst, 1 as PaidInst, " & _
                           " 1 As InstFreq, 1 as InstallmentType, MaturityDate as loanmaturitydate, DepositDate as OpenDate " & _
                           " from IB_BankDeposit d " & _
                           "  left outer join ib_corrbankmaster b on  " & _
                           "d.CorrBankTranId = b.TranId " & _
                           "  where d.status = 0 and d.Authoind = 1  " & _
                           "and d.DepositDate <= '" & GetDateStringForSQL(RepDate, False) & "' " & _
                           "and (d.WithdrawalDate is null Or d.WithdrawalDate > '" & GetDateStringForSQL(RepDate, False) & "') " & _
                           " and 'DEP-' + cast(d.Docno as varchar)='" & row.Item("AcNo") & "' "
                    End If
                    ' Holds the loan or limit detail rows for the current account.
                    adselact = OpenDataTable(strQuery, "", True)
                    If blnInvestmentData = True Then
                        invadselact = OpenDataTableIB(strInvQuery)
                        For intCount = 0 To invadselact.Rows.Count - 1
                            ' InsertAt places the investment detail rows ahead of any loan rows,
                            ' so Rows(0) below reads the investment row whenever one exists.
                            adselact.Rows.InsertAt(adselact.NewRow, intCount)
                            For ccAct = 0 To adselact.Columns.Count - 1
                                ' Same positional copy: the investment detail query must list its
                                ' columns in the loan detail query's order.
                                adselact.Rows(intCount)(ccAct) = invadselact.Rows(intCount)(ccAct)
                            Next
                        Next
                    End If
                    With adselact
                        ' With no rows, every figure keeps its reset value: no instalments, no
                        ' overdue, no dates and a maturity of 0.
                        If .Rows.Count > 0 Then
                            ' Only the first row feeds the figures below; any further rows are
                            ' ignored.
                            varFirstInstDate = adselact.Rows(0)("FirstInstDate")
                            ' In the loan and limit queries, every numeric column is wrapped in
                            ' isnull or nvl or is a literal, so those fields arrive as numbers.
                            ' Only the date columns may be DBNull, which is why they go into
                            ' Object variables.
                            varNextInstDate = adselact.Rows(0)("NextInstDate")
                            varInstallmentAmount = adselact.Rows(0)("InstallmentAmount")
                            lngNumberofInst = adselact.Rows(0)("NumberOfInst")
                            ' The count of instalments already due. It is the starting point for
                            ' both the maturity extrapolation and the instalment spreading below.
                            intImmediateInst = adselact.Rows(0)("dueinst")
                            lngInstFreq = adselact.Rows(0)("instfreq")
                            lngPaidInst = adselact.Rows(0)("paidinst")
                            ' Due principle, together with due interest and charges, makes up the
                            ' amount fallen due in the overdue sum below.
                            lngDuePrinciple2 = adselact.Rows(0)("DuePrinciple")
                            lngPrinciple = adselact.Rows(0)("Principle")
                            rcvPrinciple = adselact.Rows(0)("RecPrinciple")
                            varDueAmount = adselact.Rows(0)("InstallmentAmount") * adselact.Rows(0)("dueinst")
                            ' Limit rows supply their latest renewal date here and investment rows
                            ' their maturity date. A NULL sends the code into the fallback chain
                            ' below.
                            varMaturityDate = adselact.Rows(0)("LoanMaturitydate")

                            If varDueAmount > adselact.Rows(0)("Principle") Then
                                varDueAmount = adselact.Rows(0)("Principle")
                            End If

                            ' Overdue is what fell due minus what was received. Example: due
                            ' 10,000 + 1,200 + 100, received 8,000 + 1,000 + 0, gives 2,300.
                            ' Negative results are clamped to 0 below.
                            dblOverDue = lngDuePrinciple2 + adselact.Rows(0)("DueInterest") + adselact.Rows(0)("DueCharges") - _
                                        (adselact.Rows(0)("RecPrinciple") + adselact.Rows(0)("RecInterest") + adselact.Rows(0)("RecCharges"))

                            ' Example: 5,000 due against 6,000 received gives -1,000, which
                            ' becomes 0.
                            If dblOverDue <= 0 Then
                                dblOverDue = 0
                            End If

                            ' Once all instalments are due, the whole balance counts as overdue. A
                            ' loan with NumberOfInst 0 and DueInst 0 also meets this test (0 >=
                            ' 0). Rows built by the union and investment queries have DueInst 0
                            ' and NumberOfInst 1, so they never do.
                            If adselact.Rows(0)("dueinst") >= adselact.Rows(0)("NumberOfInst") Then
                                ' Example: with 12 of 12 instalments due, overdue becomes the full
                                ' balance even if most of the dues were received.
                                dblOverDue = dblPrinciple
                            End If
                            ' Overdue never exceeds the account balance.
                            If dblOverDue > dblPrinciple Then
                                ' Example: 12,000 of unpaid dues on a balance of 9,000 gives an
                                ' overdue of 9,000.
                                dblOverDue = dblPrinciple
                            End If
                            ' Fallback chain for a missing maturity date: LoanMaturitydate, then
                            ' NextInstDate, then FirstInstDate, then OpenDate. The remaining
                            ' instalments are then added at InstFreq days each. Example: next date
                            ' 1 Jan, frequency 30, 12 instalments with 4 due gives 8 × 30 = 240
                            ' days later. No days are added when DueInst >= NumberOfInst.
                            If IsDBNull(varMaturityDate) OrElse Not IsDate(varMaturityDate) Then
                                varMaturityDate = varNextInstDate
                                If IsDBNull(varMaturityDate) OrElse Not IsDate(varMaturityDate) Then
                                    varMaturityDate = varFirstInstDate
                                    If IsDBNull(varMaturityDate) OrElse Not IsDate(varMaturityDate) Then
                                        varMaturityDate = adselact.Rows(0)("OpenDate")
                                    End If
                                End If
                                For intCount = intImmediateInst + 1 To lngNumberofInst
                                    ' DateAdd with "d" adds lngInstFreq days for each remaining
                                    ' instalment. With InstFreq 0 the date does not move at all.
                                    varMaturityDate = DateAdd("d", lngInstFreq, varMaturityDate)
                                Next intCount
                            End If
                        End If
                    End With
                    ' Any NPACode other than 0 or 1 marks the whole balance as non-performing.
                    If row.Item("NPACode") <> 1 And row.Item("NPACode") <> 0 Then
                        ' NPA is all or nothing. Example: NPACode 3 makes NPABalance equal to the
                        ' balance, while code 0 or 1 leaves it at 0.
                        dblNPABalance = dblPrinciple
                    End If

                    ' The three flags act independently. An account that is both overdue and NPA
                    ' is dropped when either intOverDue or intNPA is 0. intNormal = 0 drops
                    ' accounts with neither.
                    If intNormal = 0 And dblOverDue = 0 _
                                     And dblNPABalance = 0 Then
                        ' Jumping to the label just before Next skips writing this account's row
                        ' entirely.
                        GoTo NEXT_SELACT
                    End If

                    If intOverDue = 0 And dblOverDue <> 0 Then
                        GoTo NEXT_SELACT
                    End If
                    If intNPA = 0 And dblNPABalance <> 0 Then
                        GoTo NEXT_SELACT
                    End If
                    ' Types 1, 2 and 7 pick the row by rate. A slab qualifies when its amount
                    ' covers the balance, and the row is the first ArrRow cut-off at or above any
                    ' qualifying slab's rate. Example: slabs 50,000 @ 12 and 200,000 @ 14 with
                    ' balance 80,000 qualify only slab 2, so the row is the first ArrRow >= 14.
                    ' Slabs whose amount is 0 qualify only for a zero balance.
                    If intReportType = 1 Or intReportType = 2 Or intReportType = 7 Then
                        For intCount = 0 To 11
                            ' The five slab tests are joined with OrElse, so the first cut-off
                            ' that satisfies any covering slab wins. Slab order does not matter
                            ' here, unlike in the DrIntRate assignments below.
                            If (dblPrinciple <= row.Item("intamt1") AndAlso ArrRow(intCount) >= row.Item("intrate1")) OrElse (dblPrinciple <= row.Item("intamt2") AndAlso ArrRow(intCount) >= row.Item("intrate2")) OrElse (dblPrinciple <= row.Item("intamt3") AndAlso ArrRow(intCount) >= row.Item("intrate3")) OrElse (dblPrinciple <= row.Item("intamt4") AndAlso ArrRow(intCount) >= row.Item("intrate4")) OrElse (dblPrinciple <= row.Item("intamt5") AndAlso ArrRow(intCount) >= row.Item("intrate5")) Then
                                Exit For
                            End If
                        Next intCount
                        ' Despite its name, lngColumnIndex holds the row bucket. It is written to
                        ' RowValue, which the summary later groups on.
                        lngColumnIndex = intCount
                    End If

                    ' Types 3 and 4 pick the row by balance: the first ArrRow at or above it.
                    ' Example: cut-offs 10,000, 50,000 and balance 30,000 give row 1.
                    If intReportType = 3 Or intReportType = 4 Then
                        For intCount = 0 To 11
                            ' The cut-offs act as inclusive upper limits. A balance exactly equal
                            ' to a cut-off lands in that cut-off's row.
                            If ArrRow(intCount) >= dblPrinciple Then
                                Exit For
                            End If
                        Next intCount
                        lngColumnIndex = intCount
                    End If

                    ' Types 5 and 6 pick the row by maturity: the first period cut-off on or after
                    ' the maturity date.
                    If intReportType = 5 Or intReportType = 6 Then
                        ' A DBNull maturity, or the Integer 0 left from the reset when no detail
                        ' row existed, fails IsDate, so the account's opening date is used
                        ' instead.
                        If Not IsDate(varMaturityDate) Then varMaturityDate = row.Item("OpenDate")

                        For intCount = 0 To 11
                            ' Example: cut-offs at RepDate + 30 days and RepDate + 90 days with
                            ' maturity at RepDate + 45 days give row 1. A maturity after all
                            ' twelve cut-offs gives row 12.
                            If CDate(varDate(intCount)) >= CDate(varMaturityDate) Then
                                Exit For
                            End If
                        Next intCount
                        lngColumnIndex = intCount
                    End If

                    ' The new row takes the detail table's schema. It joins the table only after
                    ' every field is filled.
                    adoselcommand = adotargettable.NewRow
                    adoselcommand.Item("AcType") = row.Item("AcType")
                    adoselcommand.Item("AcNo") = row.Item("AcNo")
                    ' Appending "" turns a DBNull name into an empty string, which Left then cuts
                    ' to the 40-character column width.
                    adoselcommand.Item("PartyName") = Left((row.Item("Name") & ""), 40)
                    ' Alpha code and type name are truncated to the 50-character columns of the
                    ' detail table.
                    adoselcommand.Item("AlphaCode") = Left((row.Item("AlphaCode") & ""), 50)
                    adoselcommand.Item("AccountName") = Left((row.Item("AccountName") & ""), 50)
                    ' Slabs are tested from 5 down to 1, so the lowest-numbered covering slab is
                    ' written last and wins. Example: balance 80,000 with slab 1 at 50,000, slab 2
                    ' at 200,000 and slab 3 at 500,000 ends with rate2.
                    If dblPrinciple <= row.Item("intamt5") Then
                        adoselcommand.Item("DRIntRate") = row.Item("intrate5")
                    End If
                    If dblPrinciple <= row.Item("intamt4") Then
                        adoselcommand.Item("DRIntRate") = row.Item("intrate4")
                    End If
                    If dblPrinciple <= row.Item("intamt3") Then
                        adoselcommand.Item("DRIntRate") = row.Item("intrate3")
                    End If
                    If dblPrinciple <= row.Item("intamt2") Then
                        adoselcommand.Item("DRIntRate") = row.Item("intrate2")
                    End If
                    If dblPrinciple <= row.Item("intamt1") Then
                        ' If no slab amount covers the balance, none of the five assignments runs
                        ' and DrIntRate is not set here.
                        adoselcommand.Item("DRIntRate") = row.Item("intrate1")
                    End If
                    ' Balance is the positive outstanding amount. OverDue is capped at it, and
                    ' NPABalance is either equal to it or 0.
                    adoselcommand.Item("Balance") = dblPrinciple
                    adoselcommand.Item("OverDue") = dblOverDue
                    adoselcommand.Item("NPABalance") = dblNPABalance
                    ' Every row this method writes sets RepIndex to 0.
                    adoselcommand.Item("RepIndex") = 0
                    adoselcommand.Item("RowValue") = lngColumnIndex
                    ' OpenDate comes from the account source row, not from the detail lookup.
                    adoselcommand.Item("OpenDate") = row.Item("OpenDate")
                    ' The instalment amount here is the step size later used to spread the balance
                    ' over period columns.
                    adoselcommand.Item("InstAmt") = varInstallmentAmount
                    ' Principle comes from the detail lookup (loan principle, limit total or
                    ' investment balance) and can differ from Balance, which is the current
                    ' outstanding amount.
                    adoselcommand.Item("Principle") = lngPrinciple
                    adoselcommand.Item("NOOFINST") = lngNumberofInst
                    adoselcommand.Item("dueinst") = intImmediateInst
                    adoselcommand.Item("paidinst") = lngPaidInst
                    adoselcommand.Item("instfreq") = lngInstFreq

                    ' The detail fields may still hold DBNull or the 0 set at the top of the loop,
                    ' so only real dates are stored.
                    If IsDate(varFirstInstDate) Then
                        adoselcommand.Item("FIDate") = varFirstInstDate
                    End If
                    If IsDate(varNextInstDate) Then
                        adoselcommand.Item("NIDate") = varNextInstDate
                    End If


                    ' Types 1, 3 and 7 spread the balance over the period columns. Column 0 starts
                    ' with the overdue amount, and each later instalment lands in the first
                    ' cut-off on or after its due date. Example: balance 10,000, overdue 1,000,
                    ' instalment 2,000, DueInst 2, NumberOfInst 8 gives col0 = 1,000, then four
                    ' 2,000 steps and a capped 1,000 step, totalling 10,000.
                    If intReportType = 1 Or intReportType = 3 Or intReportType = 7 Then
                        ' The running total starts at the overdue amount, so money already overdue
                        ' counts toward the balance before any future instalment is placed.
                        dblTmpPrin = dblOverDue
                        lngAmtColumnindex = 0
                        lngAmtColHeadIndex = 0
                        dblAmount = dblTmpPrin
                        ' Overdue goes into column 0. lngAmtColHeadIndex is 0, so if the loop ends
                        ' at once its end check does not add to column 0 again.
                        varColHeadwiseAmount(lngAmtColHeadIndex) = dblTmpPrin
                        ' The date each step advances from, starting at the next instalment date.
                        varCalDueDate = varNextInstDate
                        ' Spreading starts after the instalments already due. Example: with
                        ' DueInst 3 of 10, at most seven steps run before the count check ends the
                        ' loop.
                        lngAmtColumnindex = intImmediateInst
                        ' The step length in days. With frequency 0 every step lands on the same
                        ' date, so all instalments go into one column.
                        lngFreqDays = lngInstFreq
                        grp = 0
                        ' If the next instalment date is missing, the first instalment date is
                        ' used, then the opening date. The second fallback tests only IsDate.
                        If IsDBNull(varCalDueDate) OrElse Not IsDate(varCalDueDate) Then
                            varCalDueDate = varFirstInstDate
                            If Not IsDate(varCalDueDate) Then varCalDueDate = row.Item("OpenDate")

                        End If
                        ' With intMatDate = 1, the whole balance goes into the single period
                        ' column holding the maturity date. If that column is 0, it replaces the
                        ' overdue amount already placed there.
                        If intMatDate = 1 Then
                            If IsDBNull(varMaturityDate) OrElse Not IsDate(varMaturityDate) Then
                                varMaturityDate = varCalDueDate
                                ' When maturity is NULL, column 0 is cleared and the maturity date
                                ' is rebuilt from the due date by adding the remaining
                                ' instalments.
                                varColHeadwiseAmount(0) = 0
                                For intCount = intImmediateInst + 1 To lngNumberofInst
                                    varMaturityDate = DateAdd("d", lngFreqDays, varMaturityDate)
                                Next intCount
                            End If
                            adoselcommand.Item("NIDate") = varMaturityDate
                            ' Finds the first period cut-off not earlier than the maturity date. A
                            ' maturity after all twelve leaves the index at 12, the overflow
                            ' column.
                            For lngAmtColHeadIndex = 0 To 11
                                If varMaturityDate <= varDate(lngAmtColHeadIndex) Then
                                    Exit For
                                End If
                            Next lngAmtColHeadIndex
                            varColHeadwiseAmount(lngAmtColHeadIndex) = dblPrinciple
                            ' Flags the account once, in the column holding its maturity.
                            lngColHeadwiseCount(lngAmtColHeadIndex) = lngColHeadwiseCount(lngAmtColHeadIndex) + 1
                        Else
                            ' The exit test runs before any step. When every instalment is due,
                            ' overdue already equals the balance, so the first pass exits and
                            ' column 0 holds the whole balance.
                            Do
2780:                           If lngAmtColumnindex = lngNumberofInst Or dblTmpPrin >= dblPrinciple Then
                                    ' dblAmount was zeroed after the last step, so this adds
                                    ' nothing. lngColHeadwiseCount marks the column where the
                                    ' account's schedule ended.
                                    If lngAmtColHeadIndex <> 0 Then
                                        varColHeadwiseAmount(lngAmtColHeadIndex) = varColHeadwiseAmount(lngAmtColHeadIndex) + dblAmount
                                    End If
                                    ' The flag goes to the column of the last placed instalment,
                                    ' or to column 0 when nothing was spread.
                                    lngColHeadwiseCount(lngAmtColHeadIndex) = lngColHeadwiseCount(lngAmtColHeadIndex) + 1
                                    Exit Do
                                End If
                                ' Each step moves the due date forward by InstFreq days before
                                ' bucketing it. The first amount therefore falls one frequency
                                ' after varCalDueDate, not on it.
                                lngNextInstDate = DateAdd("d", lngFreqDays, varCalDueDate)
                                ' An instalment due after the twelfth cut-off leaves the index at
                                ' 12 and is added to the overflow column.
                                For lngAmtColHeadIndex = 0 To 11

                                    ' CDate turns the stored cut-off text back into a date for the
                                    ' comparison.
                                    If lngNextInstDate <= CDate(varDate(lngAmtColHeadIndex)) Then Exit For
                                Next
                                ' dblAmount is zeroed after every step, so each step starts from
                                ' the full instalment before the caps below.
                                dblAmount = varInstallmentAmount
                                ' Caps the step so the running total never exceeds the balance.
                                ' Example: total 9,000, instalment 2,000, balance 10,000 gives
                                ' 1,000.
                                If dblTmpPrin + dblAmount >= dblPrinciple Then
                                    dblAmount = dblPrinciple - dblTmpPrin
                                End If
                                ' The final instalment takes whatever is left. Example: total
                                ' 8,500, instalment 1,000, balance 10,000 on the last count gives
                                ' 1,500.
                                If lngAmtColumnindex + 1 = lngNumberofInst Then
                                    If dblTmpPrin + dblAmount < dblPrinciple Then
                                        dblAmount = dblPrinciple - dblTmpPrin
                                    End If
                                End If

                                ' Instalments that fall before the same cut-off add up in one
                                ' column. Example: due date at RepDate, 30-day frequency and
                                ' cut-offs at 30 and 90 days send the steps at 30, 60 and 90 days
                                ' to columns 0, 1 and 1.
                                varColHeadwiseAmount(lngAmtColHeadIndex) = varColHeadwiseAmount(lngAmtColHeadIndex) + dblAmount
                                ' The running total drives both the cap above and the exit test at
                                ' the top of the loop.
                                dblTmpPrin = dblTmpPrin + dblAmount
                                dblAmount = 0
                                lngAmtColumnindex = lngAmtColumnindex + 1
                                ' The placed date becomes the base for the next step, so dates
                                ' advance by InstFreq days per pass.
                                varCalDueDate = lngNextInstDate
                            Loop
                        End If
                    Else
                        ' Types 2 and 6 put the whole balance into the first ArrCol band at or
                        ' above it.
                        If intReportType = 2 Or intReportType = 6 Then
                            ' The bands are inclusive upper limits on the balance. Example: bands
                            ' of 100,000 and 500,000 with a balance of 250,000 give column 1, and
                            ' a balance above all twelve bands gives column 12.
                            For intCount = 0 To 11
                                If ArrCol(intCount) >= dblPrinciple Then
                                    Exit For
                                End If
                            Next intCount
                            ' Assigned rather than added, because an account fills only one column
                            ' on this path.
                            varColHeadwiseAmount(intCount) = dblPrinciple
                            lngColHeadwiseCount(intCount) = lngColHeadwiseCount(intCount) + 1
                        End If
                        If intReportType = 4 Or intReportType = 5 Then
                            For intCount = 0 To 11
                                ' Same slab test as the rate rows, but checked against ArrCol, so
                                ' the covering slab's rate picks the column.
                                If (dblPrinciple <= row.Item("intamt1") AndAlso ArrCol(intCount) >= row.Item("intrate1")) OrElse (dblPrinciple <= row.Item("intamt2") AndAlso ArrCol(intCount) >= row.Item("intrate2")) OrElse (dblPrinciple <= row.Item("intamt3") AndAlso ArrCol(intCount) >= row.Item("intrate3")) OrElse (dblPrinciple <= row.Item("intamt4") AndAlso ArrCol(intCount) >= row.Item("intrate4")) OrElse (dblPrinciple <= row.Item("intamt5") AndAlso ArrCol(intCount) >= row.Item("intrate5")) Then
                                    Exit For
                                End If
                            Next intCount
                            varColHeadwiseAmount(intCount) = dblPrinciple
                            lngColHeadwiseCount(intCount) = lngColHeadwiseCount(intCount) + 1
                        End If
                    End If
                    ' The thirteen buckets become Col0 to Col12, which the summary sums per row
                    ' bucket.
                    adoselcommand.Item("COL0") = varColHeadwiseAmount(0)
                    adoselcommand.Item("COL1") = varColHeadwiseAmount(1)
                    adoselcommand.Item("COL2") = varColHeadwiseAmount(2)
                    adoselcommand.Item("COL3") = varColHeadwiseAmount(3)
                    adoselcommand.Item("col4") = varColHeadwiseAmount(4)
                    adoselcommand.Item("col5") = varColHeadwiseAmount(5)
                    adoselcommand.Item("col6") = varColHeadwiseAmount(6)
                    adoselcommand.Item("col7") = varColHeadwiseAmount(7)
                    adoselcommand.Item("col8") = varColHeadwiseAmount(8)
                    adoselcommand.Item("col9") = varColHeadwiseAmount(9)
                    adoselcommand.Item("col10") = varColHeadwiseAmount(10)
                    adoselcommand.Item("col11") = varColHeadwiseAmount(11)
                    adoselcommand.Item("col12") = varColHeadwiseAmount(12)
                    ' The Sum columns hold the flags set above, so their totals count accounts per
                    ' column.
                    adoselcommand.Item("sum0") = lngColHeadwiseCount(0)
                    adoselcommand.Item("sum1") = lngColHeadwiseCount(1)
                    adoselcommand.Item("sum2") = lngColHeadwiseCount(2)
                    adoselcommand.Item("sum3") = lngColHeadwiseCount(3)
                    adoselcommand.Item("sum4") = lngColHeadwiseCount(4)
                    adoselcommand.Item("sum5") = lngColHeadwiseCount(5)
                    adoselcommand.Item("sum6") = lngColHeadwiseCount(6)
                    adoselcommand.Item("sum7") = lngColHeadwiseCount(7)
                    adoselcommand.Item("sum8") = lngColHeadwiseCount(8)
                    adoselcommand.Item("sum9") = lngColHeadwiseCount(9)
                    adoselcommand.Item("sum10") = lngColHeadwiseCount(10)
                    adoselcommand.Item("sum11") = lngColHeadwiseCount(11)
                    adoselcommand.Item("sum12") = lngColHeadwiseCount(12)
                    adotargettable.Rows.Add(adoselcommand)
                    ' Each account is saved as it is built. On failure the method returns Nothing,
                    ' and Finally drops both working tables.
                    If UpdateDataTable(adotargettable) = False Then
                        Exit Function
                    End If
NEXT_SELACT:
                Next
            End With


            ' The detail rows are now read back from the database by SQL rather than through this
            ' DataTable.
            adotargettable = Nothing
            ' Str() puts a leading space before positive numbers; Trim removes it so the name has
            ' no blank.
            strTableName = "ALMLoan" & Trim(Str(intTerminalId))

            ' The fixed columns come first in both dialects, so the ordinal-based copies and sums
            ' reach the same slots for every report type.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "CREATE TABLE " & strTableName & "( " _
                                                            & "RepOpt varchar2 (2)Default '', " _
                                                            & "AcType number(5) Default 0, " _
                                                            & "AlphaCode varchar2 (10)Default '', " _
                                                            & "AccountName varchar2 (50)Default '', " _
                                                            & "RowValue number(5) default 0, " _
                                                            & "RowHead varchar2 (50)Default '', " _
                                                            & "OverDue number(17,2) Default 0, " _
                                                            & "NPABalance number(17,2) Default 0, " _
                                                            & "Col0 number(17,2) Default 0, " _
                                                            & "Col1 number(17,2) Default 0, " _
                                                            & "Col2 number(17,2) Default 0, " _
                                                            & "Col3 number(17,2) Default 0, " _
                                                            & "Col4 number(17,2) Default 0, " _
                                                            & "Col5 number(17,2) Default 0, " _
                                                            & "Col6 number(17,2) Default 0, " _
                                                            & "Col7 number(17,2) Default 0, " _
                                                            & "Col8 number(17,2) Default 0, " _
                                                            & "Col9 number(17,2) Default 0, " _
                                                            & "Col10 number(17,2) Default 0, " _
                                                            & "Col11 number(17,2) Default 0, " _
                                                            & "Col12 number(17,2) Default 0, " _
                                                            & "Sum0 number(5) Default 0, " _
                                                            & "Sum1 number(5) Default 0, " _
                                                            & "Sum2 number(5) Default 0, " _
                                                            & "Sum3 number(5) Default 0, " _
                                                            & "Sum4 number(5) Default 0, " _
                                                            & "Sum5 number(5) Default 0, " _
                                                            & "Sum6 number(5) Default 0, " _
                                                            & "Sum7 number(5) Default 0, " _
                                                            & "Sum8 number(5) Default 0, " _
                                                            & "Sum9 number(5) Default 0, " _
                                                            & "Sum10 number(5) Default 0, " _
                                                            & "Sum11 number(5) Default 0, " _
                                                            & "Sum12 number(5) Default 0"


                ' Only type 7 needs the per-account columns, because only its report lists
                ' individual accounts.
                If intReportType = 7 Then
                    ' Type 7 appends the account columns after Sum12, so the ordinals of the fixed
                    ' columns before them stay the same.
                    strQuery = strQuery & ", AcNo number(17,2) , " _
                                        & "PartyName varchar2 (40)Default '', " _
                                        & "Balance number(17,2) Default 0, " _
                                        & "DrIntRate number(17,2) Default 0, " _
                                        & "OpenDate date , " _
                                        & "InstAmt number(17,2) default 0, " _
                                        & "Principle number(17,2) default 0, " _
                                        & "NoOfInst number(5) default 0, " _
                                        & "DueInst number(5) default 0, " _
                                        & "PaidInst number(5) default 0, " _
                                        & "InstFreq  number(5) default 0, " _
                                        & "FIDate date , " _
                                        & "NIDate date , " _
                                        & "RepIndex number(5) Default 0"

                End If
            Else
                strQuery = "CREATE TABLE " & strTableName _
                           & "([RepOpt][varchar](2)Default ''," _
                           & " AcType varchar(10) Default ''," _
                           & "[AlphaCode][varchar](50)Default ''," _
                           & "[AccountName][varchar](50)Default ''," _
                           & "[RowValue][smallint]default 0," _
                           & "[RowHead][varchar](50)Default ''," _
                           & "[OverDue][Money]Default 0," _
                           & "[NPABalance][Money]Default 0," _
                           & "[Col0][Money]Default 0," _
                           & "[Col1][Money]Default 0," _
                           & "[Col2][Money]Default 0," _
                           & "[Col3][Money]Default 0," _
                           & "[Col4][Money]Default 0," _
                           & "[Col5][Money]Default 0," _
                           & "[Col6][Money]Default 0," _
                           & "[Col7][Money]Default 0," _
                           & "[Col8][Money]Default 0," _
                           & "[Col9][Money]Default 0," _
                           & "[Col10][Money]Default 0," _
                           & "[Col11][Money]Default 0," _
                           & "[Col12][Money]Default 0," _
                           & "[Sum0][smallint]Default 0," _
                           & "[Sum1][smallint]Default 0," _
                           & "[Sum2][smallint]Default 0," _
                           & "[Sum3][smallint]Default 0," _
                           & "[Sum4][smallint]Default 0," _
                           & "[Sum5][smallint]Default 0," _
                           & "[Sum6][smallint]Default 0," _
                           & "[Sum7][smallint]Default 0," _
                           & "[Sum8][smallint]Default 0," _
                           & "[Sum9][smallint]Default 0," _
                           & "[Sum10][smallint]Default 0," _
                           & "[Sum11][smallint]Default 0," _
                           & "[Sum12][smallint]Default 0"

                If intReportType = 7 Then
                    strQuery = strQuery & ",AcNo Varchar(15)," _
                                        & "[PartyName][varchar](40)Default ''," _
                                        & "[Balance][Money]Default 0," _
                                        & "[DrIntRate][Money]Default 0," _
                                        & "[OpenDate][DateTime]," _
                                        & "[InstAmt][money]default 0," _
                                        & "[Principle][money]default 0," _
                                        & "[NoOfInst][SmallInt]default 0," _
                                        & "[DueInst][SmallInt]default 0," _
                                        & "[PaidInst][SmallInt]default 0," _
                                        & "[InstFreq][smallint]default 0," _
                                        & "[FIDate][DateTime]," _
                                        & "[NIDate][DateTime]," _
                                        & "[RepIndex][smallint]Default 0"
                End If

            End If
            ' Closes the column list for either database and either report shape.
            strQuery = strQuery & " )"
            CreateDummyTableBySQLString(strTableName, strQuery)
            strQuery = " select * from " & strTableName
            ' Opened while still empty, like the detail table, to give NewRow the summary schema.
            adotargettable = OpenDataTable(strQuery, strTableName, True)
            ' Type 7 copies each account row unchanged and tags it "IN" instead of summing.
            If (intReportType = 7) Then
                ' The query has no ORDER BY, so the rows come back in whatever order the database
                ' returns them.
                strQuery = "select l.* From " & strRTableName & " l "
                adselrep = OpenDataTable(strQuery, "", True)
                With adselrep
                    If .Rows.Count > 0 Then
                        For Each repdetrow As DataRow In adselrep.Rows
                            adoselcommand = adotargettable.NewRow
                            ' "IN" marks type 7 rows. The six summary codes appear in the legend
                            ' after the summary branch.
                            adoselcommand.Item("RepOpt") = "IN"
                            ' Appending "" turns a DBNull type into an empty string.
                            adoselcommand.Item("AcType") = repdetrow.Item("AcType") & ""
                            adoselcommand.Item("AlphaCode") = Left((repdetrow.Item("AlphaCode") & ""), 50)
                            adoselcommand.Item("AccountName") = Left((repdetrow.Item("AccountName") & ""), 50)
                            ' Every type 7 row gets row 0 and a blank heading. The rate bucket
                            ' computed earlier stays only in the detail table.
                            adoselcommand.Item("RowValue") = 0
                            adoselcommand.Item("RowHead") = " "
                            adoselcommand.Item("OverDue") = repdetrow.Item("OverDue")
                            adoselcommand.Item("NPABalance") = repdetrow.Item("NPABalance")

                            For intCount = 0 To 12
                                ' Copies are by position. In the detail table Col0..Col12 sit at
                                ' ordinals 16..28 and Sum0..Sum12 at 31..43. In the summary table
                                ' they sit at 8..20 and 21..33. Reordering either CREATE TABLE
                                ' breaks this copy.
                                adoselcommand.Item(intCount + 8) = IIf(IsDBNull(repdetrow.Item(intCount + 16)), 0, repdetrow.Item(intCount + 16))
                                adoselcommand.Item(intCount + 21) = IIf(IsDBNull(repdetrow.Item(intCount + 31)), 0, repdetrow.Item(intCount + 31))
                            Next intCount
                            ' These account columns exist only because the type 7 layout added
                            ' them above.
                            adoselcommand.Item("AcNo") = repdetrow.Item("AcNo")
                            adoselcommand.Item("PartyName") = repdetrow.Item("PartyName")
                            adoselcommand.Item("Balance") = repdetrow.Item("Balance")
                            adoselcommand.Item("DRIntRate") = repdetrow.Item("DRIntRate")
                            adoselcommand.Item("OpenDate") = repdetrow.Item("OpenDate")
                            adoselcommand.Item("InstAmt") = repdetrow.Item("InstAmt")
                            adoselcommand.Item("Principle") = repdetrow.Item("Principle")
                            adoselcommand.Item("NOOFINST") = repdetrow.Item("NOOFINST")
                            adoselcommand.Item("dueinst") = repdetrow.Item("dueinst")
                            adoselcommand.Item("paidinst") = repdetrow.Item("paidinst")
                            adoselcommand.Item("instfreq") = repdetrow.Item("instfreq")
                            adoselcommand.Item("FIDate") = repdetrow.Item("FIDate")
                            adoselcommand.Item("NIDate") = repdetrow.Item("NIDate")
                            adoselcommand.Item("RepIndex") = 0
                            adotargettable.Rows.Add(adoselcommand)
                            ' A failed save ends the method with Nothing, as with the detail rows.
                            If UpdateDataTable(adotargettable) = False Then
                                Exit Function
                            End If
                        Next
                    End If
                End With
            Else
                ' Summary types build one block per account type. Each block has a row for every
                ' RowHead index up to the first blank RowCondition, written even when no account
                ' fell into it, so every row heading prints.
                strQuery = "select distinct actype, alphacode, accountname from " & strRTableName & " order by actype"
                ' One row per distinct type and name pair. On SQL Server AcType is varchar, so the
                ' order is textual and "10" sorts before "9". On Oracle the order is numeric.
                adoSelectAlphaCode = OpenDataTable(strQuery, "", True)
                ' A type that appears with two different alpha codes or names yields two blocks,
                ' and each block sums every row of that type.
                For Each acrow As DataRow In adoSelectAlphaCode.Rows
                    With adotargettable
                        ' The type is quoted for both layouts. This count only confirms that the
                        ' type matches rows under this string comparison.
                        strQuery = "select count(actype) From " & strRTableName & " where actype = '" & acrow.Item("actype") & "'" _
                        & " group by actype "
                        adselrep = OpenDataTable(strQuery, "", True)
                        If adselrep.Rows.Count > 0 Then
                            ' Up to thirteen rows, 0 to 12, so the overflow row is written too
                            ' when RowCondition(12) is not blank.
                            For lngRowIndex = 0 To 12
                                If Trim(RowCondition(lngRowIndex)) = "" Then
                                    Exit For
                                End If
                                Dim adorow As DataRow
                                adorow = adotargettable.NewRow
                                ' Types 1 to 6 map to RP, RA, AP, AR, PR and PA. Type 7 never
                                ' reaches this branch.
                                If intReportType = 1 Then
                                    adorow.Item("RepOpt") = "RP"
                                End If
                                If intReportType = 2 Then
                                    adorow.Item("RepOpt") = "RA"
                                End If
                                If intReportType = 3 Then
                                    adorow.Item("RepOpt") = "AP"
                                End If
                                If intReportType = 4 Then
                                    adorow.Item("RepOpt") = "AR"
                                End If
                                If intReportType = 5 Then
                                    adorow.Item("RepOpt") = "PR"
                                End If
                                If intReportType = 6 Then
                                    adorow.Item("RepOpt") = "PA"
                                End If
                                adorow.Item("AcType") = acrow.Item("AcType")
                                adorow.Item("AlphaCode") = Left((acrow.Item("AlphaCode") & ""), 50)
                                adorow.Item("AccountName") = Left((acrow.Item("AccountName") & ""), 50)
                                ' The loop index is also the RowValue stored for each account,
                                ' which lets the aggregate below select that bucket.
                                adorow.Item("RowValue") = lngRowIndex
                                adorow.Item("RowHead") = RowHead(lngRowIndex)
                                adorow.Item("OverDue") = 0
                                adorow.Item("NPABalance") = 0

                                ' Zeros are set first, so a row with no accounts still prints with
                                ' zero amounts.
                                For intCount = 0 To 12
                                    adorow.Item(intCount + 8) = 0
                                    adorow.Item(intCount + 21) = 0
                                Next intCount
                                ' Sums one type's detail rows in this row bucket. GROUP BY returns
                                ' no row when none match, which leaves the zeros in place.
                                strQuery = "select sum(overdue), sum(npabalance), sum(col0), sum(col1), sum(col2), sum(col3), sum(col4), sum(col5), sum(col6), sum(col7), sum(col8), sum(col9), sum(col10), sum(col11), sum(col12), " _
                                         & " sum(sum0), sum(sum1), sum(sum2), sum(sum3), sum(sum4), sum(sum5), sum(sum6), sum(sum7), sum(sum8), sum(sum9), sum(sum10), sum(sum11), sum(sum12) " _
                                         & " From " & strRTableName & " where rowvalue = " & CStr(lngRowIndex) _
                                         & " and actype = '" & acrow.Item("AcType") & "' " _
                                        & " group by actype, rowvalue "
                                adselrep = OpenDataTable(strQuery, "", True)
                                If adselrep.Rows.Count > 0 Then

                                    adorow.Item("OverDue") = adselrep.Rows(0).Item(0)
                                    adorow.Item("NPABalance") = adselrep.Rows(0).Item(1)
                                    For intCount = 0 To 12
                                        ' Result columns 2 to 14 are the Col totals and 15 to 27
                                        ' the Sum totals. They go to ordinals 8 to 20 and 21 to
                                        ' 33.
                                        adorow.Item(intCount + 8) = IIf(IsDBNull(adselrep.Rows(0).Item(intCount + 2)), 0, adselrep.Rows(0).Item(intCount + 2))
                                        adorow.Item(intCount + 21) = IIf(IsDBNull(adselrep.Rows(0).Item(intCount + 15)), 0, adselrep.Rows(0).Item(intCount + 15))
                                    Next intCount
                                End If
                                adotargettable.Rows.Add(adorow)
                                If UpdateDataTable(adotargettable) = False Then
                                    Exit Function
                                End If
                            Next lngRowIndex
                        End If
                    End With
                Next
                '    RepOpt  Varchar(2)                      RP=Rate vs Period       RA=Rate against Available Balance
                '                                            AP=Amount vs Period     AR=Amount vs Rate
                '                                            PA=Period vs Available  PR=Period vs Rate
            End If

            If intReportType = 7 Then
                ' Type 7 and the summary types load different layouts by id. SetDataSource runs
                ' only when GetReport reports success.
                If objCallReport.GetReport(9053, Enums.EnumClass.RptFileTypeEnum.crptRPT, True) Then
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(adotargettable)
                End If
            Else
                If objCallReport.GetReport(9054, Enums.EnumClass.RptFileTypeEnum.crptRPT, True) Then
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(adotargettable)
                End If
            End If

            With objCallReport.m_Report
                ' ColHead needs 13 entries, one for each of Title0 to Title12.
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title0"), TextObject).Text = ColHead(0)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title1"), TextObject).Text = ColHead(1)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title2"), TextObject).Text = ColHead(2)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title3"), TextObject).Text = ColHead(3)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title4"), TextObject).Text = ColHead(4)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title5"), TextObject).Text = ColHead(5)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title6"), TextObject).Text = ColHead(6)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title7"), TextObject).Text = ColHead(7)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title8"), TextObject).Text = ColHead(8)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title9"), TextObject).Text = ColHead(9)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title10"), TextObject).Text = ColHead(10)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title11"), TextObject).Text = ColHead(11)
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Title12"), TextObject).Text = ColHead(12)

                ' Text10 gets bank, branch and city, Text11 the current date and time converted to
                ' text, and Text15 the user id and terminal joined by a slash, such as U1/3.
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text10"), TextObject).Text = pblBankName & " " & pblBranchName & "  " & gBranchCity
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text11"), TextObject).Text = Now
                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text15"), TextObject).Text = pblUserID & "/" & intTerminalId
            End With

            ' Each type sets the axis captions and the main title. The report date uses
            ' SQLDATEFORMAT(False), and overduetitle is appended as passed.
            Select Case intReportType
                Case 1
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Periods -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Rates"
                    ' Type 1 shows periods across and rates down, matching its rate rows and
                    ' period columns built above.
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Rate / Period wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 2
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Balances -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Rates"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Rate / Balance wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 3
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Periods -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Balances"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Balance / Period wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 4
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Rates -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Balances"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Balance / Rate wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 5
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Rates -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Periods"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Period / Rate wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 6
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Balances -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Periods"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Period / Balance wise Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
                Case 7
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Periods -->"
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("VerTitle"), TextObject).Text = "A/c Nos."
                    ' Type 7 lists account numbers down the side because each of its rows is one
                    ' account.
                    CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text16"), TextObject).Text = "ALM Loan Account No. / Peiord wise Individual Report for the date : " & RepDate.ToString(SQLDATEFORMAT(False)) & " -- " & overduetitle
            End Select


            ' Both subreports read the same summary table; type 7 has no rate-wise totals
            ' subreport.
            If intReportType <> 7 Then
                ' Item finds subreports by file name, so these names must match the subreports in
                ' the loaded layout.
                objCallReport.m_Report.Subreports.Item("ALMLoanIndTotRptWiseA4.rpt").Database.Tables(0).SetDataSource(adotargettable)
            End If
            objCallReport.m_Report.Subreports.Item("ALMLoanIndTotACTypeA4.rpt").Database.Tables(0).SetDataSource(adotargettable)
            ' blndata becomes True only on this path.
            blndata = True
            Return objCallReport.m_Report

        Catch ex As Exception
            ' Any failure is wrapped with SOURCE and the module name and thrown again; nothing is
            ' returned.
            Throw basGen.LANVOVEXError(ex, SOURCE, gModuleName, True)
        Finally
            ' Runs on every exit, including errors and early returns. SetDataSource received the
            ' DataTable itself, so the report keeps its rows after these tables are dropped.
            DelTmpTable(strRTableName)
            DelTmpTable(strTableName)

            adotargettable = Nothing
            adosourcetable = Nothing
            adselact = Nothing
            adselrep = Nothing
            adoSelectAlphaCode = Nothing
        End Try
    End Function

End Class
