' Builds a profile of one customer's accounts and transactions over a date range and returns the
' parts through ByRef DataTables. It first reads the customer name and lists the live accounts
' with opening and closing balances. It then picks the transaction table for the range and sums
' authorised credits and debits per currency, with each type's share of the total. Last, it stages
' transfer vouchers in a temporary table to find up to five counterparty accounts for each
' direction. SQL is branched on DBType between Oracle and the other engine. Outputs are filled in
' order, and an early True return leaves the later ByRef tables untouched.
Option Explicit On

Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions


Partial Public Class dAML
    Inherits DataCommon
    ''' <summary>
    ''' Module name that LANVOVEXError receives together with the method name when an exception is
    ''' wrapped.
    ''' </summary>
    Const gModuleName As String = "iCBSData.dAML"

    ''' <summary>
    ''' Returns False only for an unknown customer or when the account query gives Nothing, and True
    ''' on every other normal exit. Unexpected errors are rethrown wrapped. The customer number and
    ''' dates are concatenated straight into the SQL text.
    ''' </summary>
    Public Function GetCustomerAcTransInfo(ByVal pCustID As Long, ByVal pWorkingDate As Date, ByVal pTransStDate As Date, ByVal pTransEndDate As Date, _
                                 ByRef poutdtAcInfo As DataTable, ByRef poutdtCrInfo As DataTable, ByRef poutdtDrInfo As DataTable, ByRef poutdtDrTrfInfo As DataTable, _
                                 ByRef poutdtCrDrTrfInfo As DataTable, ByRef poutCustName As String, ByRef poutErrMsg As String) As Boolean
        Dim dtCustAccounts As DataTable
        Dim drCustAccounts As DataRow
        Dim dtBalances As DataTable
        Dim drBalances() As DataRow
        Dim sSql, sFilter As String
        ' An empty value means no transaction table has been chosen yet; each selection step below
        ' tests for it before overriding.
        Dim sMonTransTable As String = ""
        Dim lsLastTrnDate As Date
        Dim dtTemp As DataTable
        Dim dtTrans As DataTable
        Dim drTrans() As DataRow
        Dim lcCtr As Short
        Dim drRes As DataRow
        Dim dtRes As DataTable
        Dim dcRes As DataColumn
        Dim lsCurrency As String
        Dim lblnGot As Boolean
        ' Serves first as the row index in the summary loop and later holds the count returned by
        ' the staging query.
        Dim lirectrans As Integer
        Dim lsTransType As String
        ' Running per-currency totals for the summary; they are reset when a new currency starts.
        Dim ldecTotAmt As Decimal
        Dim liTotVchr As Integer

        Const gMethodName As String = "GetCustomerAcTransInfo"

        Try
            '-----GET CUSTOMER NAME
            sSql = "select name from customer where code=" & pCustID
            dtCustAccounts = OpenDataTable(sSql, "customer", True)
            ' A missing customer row stops the method before any account or transaction work.
            If dtCustAccounts Is Nothing OrElse dtCustAccounts.Rows.Count = 0 Then
                poutErrMsg = "Invalid customer number"
                GetCustomerAcTransInfo = False
                Exit Function
            End If
            poutCustName = Trim(dtCustAccounts.Rows(0)("name").ToString)

            'get all accounts of customer
            sSql = "select a.acno,a.openingbalance,a.currencycode,a.customernumber,am.clearbalance from accounts a,accountmaster am where a.customernumber=" & pCustID & " and a.acno=am.acno and  " & GetIsNullForSQL() & "(a.status,0)<>9 "
            ' The second branch of the UNION ALL covers deposit accounts. Their balance is derived
            ' as deposits plus interest minus interest paid minus part withdrawals, for example
            ' 10000 + 500 - 200 - 1000 = 9300. Status 9 rows are excluded on both the account and
            ' the deposit master.
            sSql = sSql & " UNION ALL select a.acno,a.openingbalance,a.currencycode,a.customernumber,sum(" & GetIsNullForSQL() & "(am.depositamount,0))+sum(" & GetIsNullForSQL() & "(am.interestamount,0))-sum(" & GetIsNullForSQL() & "(am.interestpaid,0))-sum(" & GetIsNullForSQL() & "(am.partwithdrawal,0)) as clearbalance from accounts a,depositmaster am where a.customernumber=" & pCustID & " and a.acno=am.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(am.status,0)<>9 group by a.acno,a.openingbalance,a.currencycode,a.customernumber "

            ' The Oracle branch orders by the bare result column names of the UNION, while the
            ' other branch keeps the table alias.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = sSql & "  order by currencycode,acno "
            Else
                sSql = sSql & "  order by a.currencycode,a.acno "
            End If
            dtCustAccounts = OpenDataTable(sSql, "CustAccounts", True)
            ' Only Nothing counts as failure; an empty table passes through and yields an empty
            ' account result.
            If dtCustAccounts Is Nothing Then
                poutErrMsg = "Account(s) not found for the specified customer"
                GetCustomerAcTransInfo = False
                Exit Function
            End If
            ' When the whole range is the working day itself, the current day's table is used and
            ' the bank parameter lookup is skipped.
            If pWorkingDate = pTransEndDate And pWorkingDate = pTransStDate Then
                sMonTransTable = "DailyTransactions"
            End If
            'get temp month trans table from bankparameters if trans end date is within its last trn date
            If sMonTransTable = "" Then
                sSql = "select workingdate,firstmthtrntablename,firstmthtrnlasttrndate from bankparameters"
                'PURPOSE:INSTEAD OF MONTHLY FIRSTTRNDATE USE BANK PARAMETER FIRSTMTHTRNTABLENAME AND FIRSTMTHTRNLASTTRNDATE
                dtTemp = OpenDataTable(sSql, "TempTable", True)
                ' Uses the first bankparameters row; a null last-transaction date leaves the
                ' choice to the monthly rule below.
                If dtTemp.Rows.Count <> 0 Then
                    If IsDBNull(dtTemp.Rows(0)("firstmthtrnlasttrndate")) = False Then
                        lsLastTrnDate = dtTemp.Rows(0)("firstmthtrnlasttrndate")
                        ' The configured table is used only if the range ends on or before its
                        ' last transaction date. A null table name leaves the choice empty, so the
                        ' monthly rule still applies.
                        If pTransEndDate <= lsLastTrnDate Then
                            sMonTransTable = IIf(IsDBNull(dtTemp.Rows(0)("firstmthtrntablename")), "", dtTemp.Rows(0)("firstmthtrntablename"))
                        End If
                    End If
                End If
                If sMonTransTable = "" Then
                    sMonTransTable = "MonthlyTransactions"
                    ' A range inside one calendar month reads the per-month table named "Trn" plus
                    ' the month name and year. A range crossing months keeps MonthlyTransactions.
                    If pTransStDate.Month = pTransEndDate.Month And pTransStDate.Year = pTransEndDate.Year Then
                        sMonTransTable = "Trn" & GetMonthName(pTransStDate.Month, True) & pTransStDate.Year
                    End If
                End If
            End If
            'get balances
            If pWorkingDate <> pTransStDate Then
                ' Balance rows are fetched only when the range does not start on the working date,
                ' ordered by account and date so per-account slices come out in date order.
                ' Otherwise dtBalances stays Nothing and later balance lookups are skipped.
                sSql = "select b.* from balances b,accounts a where a.acno=b.acno and b.branchcode=a.branchcode " & " and b.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) & "' and '" _
                & Me.GetDateStringForSQL(pTransEndDate, False) & "' and a.customernumber=" & pCustID & " and " & GetIsNullForSQL() & "(a.status,0)<>9 order by a.acno,b.trndate"
                dtBalances = OpenDataTable(sSql, "BalancesDetails", True)
            End If

            '-----CREATE RESULT TABLE
            dtRes = New DataTable
            ' Account result columns: account number, currency, opening balance and closing
            ' balance.
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.String")
            dcRes.Caption = "A/c No"
            dcRes.ColumnName = "Acno"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.String")
            dcRes.Caption = "Currency"
            dcRes.ColumnName = "Currency"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.Decimal")
            dcRes.Caption = "Opening Balance"
            dcRes.ColumnName = "OpBal"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.Decimal")
            dcRes.Caption = "Closing Balance"
            dcRes.ColumnName = "ClBal"
            dtRes.Columns.Add(dcRes)

            '-----GET balances
            For Each drCustAccounts In dtCustAccounts.Rows
                drRes = dtRes.NewRow
                ' The account number is put into the filter unquoted, so it is compared as a
                ' number.
                sFilter = "acno=" & drCustAccounts("acno")
                If pWorkingDate <> pTransStDate Then
                    ' Sorting by trndate makes the first matching row the earliest day and the
                    ' last row the latest day in the range.
                    drBalances = dtBalances.Select(sFilter, "trndate")
                End If
                drRes("Acno") = drCustAccounts("Acno")
                drRes("Currency") = drCustAccounts("CurrencyCode")
                ' With no balance rows in the range, the first balance row after the range end is
                ' sought. Its opening balance is the balance carried into that later date, so it
                ' is used for both figures.
                If drBalances Is Nothing OrElse drBalances.Length = 0 Then
                    dtTemp = Nothing
                    '-----IF ENDDT>WORKING
                    If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        If pWorkingDate <> pTransStDate Then
                            sSql = "select top 1 openingbalance from balances where acno=" & drCustAccounts("Acno") & " and trndate>'" & pTransEndDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate"
                            dtTemp = OpenDataTable(sSql, "BalInfo", True)
                        End If
                    Else
                        If pWorkingDate <> pTransStDate Then
                            sSql = "select openingbalance From " _
                                & "(select openingbalance from balances where acno=" & drCustAccounts("Acno") & " and trndate>'" & Me.GetDateStringForSQL(pTransEndDate, False) & "' order by trndate) where rownum < 2"
                            dtTemp = OpenDataTable(sSql, "BalInfo", True)
                        End If

                    End If
                    ' Without a later balance row, or in the same-day case, the account's stored
                    ' opening balance and current clear balance are used.
                    If dtTemp Is Nothing OrElse dtTemp.Rows.Count = 0 Then
                        drRes("OpBal") = drCustAccounts("OpeningBalance")
                        drRes("ClBal") = drCustAccounts("ClearBalance")
                    Else
                        drRes("OpBal") = dtTemp.Rows(0)("OpeningBalance")
                        drRes("ClBal") = dtTemp.Rows(0)("OpeningBalance")
                    End If
                Else
                    ' For example, rows whose first opening balance is 5000 and last closing
                    ' balance is 7200 give OpBal 5000 and ClBal 7200.
                    drRes("OpBal") = drBalances(0)("OpeningBalance")
                    drRes("ClBal") = drBalances(drBalances.Length - 1)("ClosingBalance")
                End If
                dtRes.Rows.Add(drRes)
            Next


            ' The account table is published before any further work, so it survives the early
            ' returns below.
            poutdtAcInfo = dtRes
            If dtBalances Is Nothing OrElse dtBalances.Rows.Count = 0 Then
                ' If there were no balance rows and the range ended before the working date, only
                ' account information is returned. The credit, debit and transfer outputs stay as
                ' passed in.
                If pTransEndDate < pWorkingDate Then
                    GetCustomerAcTransInfo = True
                    Exit Function
                End If
            End If
            '----GET TOTAL CASH CREDITS 
            dtRes = New DataTable
            ' Summary columns, shared by the credit pass and the debit pass of the loop below.
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.String")
            dcRes.Caption = "Currency"
            dcRes.ColumnName = "Currency"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.String")
            dcRes.Caption = "Trans Type"
            dcRes.ColumnName = "Type"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.Int32")
            dcRes.Caption = "Total Vouchers"
            dcRes.ColumnName = "TotVchr"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.Decimal")
            dcRes.Caption = "Total Amount"
            dcRes.ColumnName = "TotAmt"
            dtRes.Columns.Add(dcRes)
            dcRes = New DataColumn()
            dcRes.DataType = Type.GetType("System.Decimal")
            dcRes.Caption = "Percentage(%)"
            dcRes.ColumnName = "PctAge"
            dtRes.Columns.Add(dcRes)
            ' Groups this customer's authorised, status-0 entries on live accounts by crdr and
            ' currency. Codes 1 to 3 are treated as credits and 4 to 6 as debits below.
            sSql = "select m.crdr,m.currencycode," & GetIsNullForSQL() & "(sum(m.amount),0) as totamt," & GetIsNullForSQL() & "(count(*),0) as totvchr " _
            & " from accounts a," & sMonTransTable & " m where a.acno=m.acno and a.customernumber = " & pCustID & " and " & GetIsNullForSQL() & "(a.status,0)<>9 and m.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) _
            & "' and '" & Me.GetDateStringForSQL(pTransEndDate, False) & "' and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 " _
            & " group by m.crdr,m.currencycode order by m.currencycode,m.crdr"
            dtTrans = OpenDataTable(sSql, "TransInfo", True)
            ' No transactions in the range returns True with only account information filled.
            If dtTrans Is Nothing OrElse dtTrans.Rows.Count = 0 Then
                GetCustomerAcTransInfo = True
                Exit Function
            End If
            lsCurrency = ""
            lblnGot = False
            ' Pass 1 handles credit codes and pass 2 debit codes; both add rows to the same dtRes.
            For lcCtr = 1 To 2
                lblnGot = False
                If lcCtr = 1 Then
                    'get Cash Cr
                    sFilter = "crdr<4"
                    drTrans = dtTrans.Select(sFilter, "currencycode")
                Else
                    'get Dr
                    sFilter = "crdr>3"
                    drTrans = dtTrans.Select(sFilter, "currencycode")
                End If
                lsCurrency = ""
                For lirectrans = 0 To drTrans.Length - 1
                    drRes = dtRes.NewRow
                    ' On a currency change, a Total row is written for the previous currency and
                    ' the flag is cleared, so the new currency's total is computed next.
                    If lsCurrency <> "" And lsCurrency <> drTrans(lirectrans)("Currencycode") Then
                        drRes("Currency") = lsCurrency
                        drRes("Type") = "Total"
                        drRes("totvchr") = liTotVchr
                        drRes("totamt") = ldecTotAmt
                        drRes("pctage") = 100   'total pct
                        dtRes.Rows.Add(drRes)
                        drRes = dtRes.NewRow
                        lblnGot = False
                    End If
                    lsCurrency = drTrans(lirectrans)("Currencycode")
                    If lblnGot = False Then
                        liTotVchr = 0
                        ' The currency total is summed from dtTrans with the same direction
                        ' filter, so the shares within one currency and direction add up to about
                        ' 100. For example, Cash 600 and Transfer 400 give a total of 1000, shares
                        ' of 60.00 and 40.00, and a Total row of 1000 at 100.
                        ldecTotAmt = dtTrans.Compute("sum(totamt)", "" & sFilter & " and currencycode='" & lsCurrency & "'")
                        lblnGot = True
                    End If
                    drRes("Currency") = drTrans(lirectrans)("Currencycode")
                    Select Case drTrans(lirectrans)("CrDr")
                        Case 1, 2, 3
                            ' Choose maps codes 1, 2 and 3 to Cash, O/w Clearing and Transfer.
                            ' Debit codes are shifted down by 3, so 4, 5 and 6 become Cash, I/w
                            ' Clearing and Transfer.
                            drRes("Type") = Choose(drTrans(lirectrans)("CrDr"), "Cash", "O/w Clearing", "Transfer")
                        Case 4, 5, 6
                            drRes("Type") = Choose(drTrans(lirectrans)("CrDr") - 3, "Cash", "I/w Clearing", "Transfer")
                    End Select
                    drRes("totvchr") = drTrans(lirectrans)("totvchr")
                    drRes("totamt") = drTrans(lirectrans)("totamt")
                    ' The share is the row amount as a percentage of the currency total, rounded
                    ' to two decimals.
                    drRes("pctage") = System.Math.Round(((drTrans(lirectrans)("totamt") * 100) / ldecTotAmt), 2) 'pct
                    liTotVchr = liTotVchr + drRes("totvchr")
                    dtRes.Rows.Add(drRes)
                    ' After the last row of a pass, a closing Total row is added for the final
                    ' currency.
                    If lirectrans = drTrans.Length - 1 Then
                        drRes = dtRes.NewRow
                        drRes("Currency") = lsCurrency  ''added newly for  total need for 2 locations ,as crdr 1/2 should come here another for crdr 4/5
                        drRes("Type") = "Total"
                        drRes("totvchr") = liTotVchr
                        drRes("totamt") = ldecTotAmt
                        drRes("pctage") = 100   'total pct
                        dtRes.Rows.Add(drRes)
                    End If
                Next
                If lcCtr = 1 Then
                    ' GetChanges returns only rows added since the last AcceptChanges. Accepting
                    ' after the credit pass makes the debit pass's GetChanges return debit rows
                    ' alone. A pass with no rows yields Nothing.
                    poutdtCrInfo = dtRes.GetChanges
                    dtRes.AcceptChanges()
                End If
                If lcCtr = 2 Then poutdtDrInfo = dtRes.GetChanges
            Next
            '-----get transfer info
            lsTransType = "#tmpAML"
            ' Temporary table name with a random suffix from 0 to 99. On SQL Server the leading #
            ' makes it a session-local temp table.
            lsTransType = lsTransType & Int(Rnd(100) * 100)
            ' Oracle creates the staging table with CREATE TABLE AS SELECT; the other engine uses
            ' SELECT INTO.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The inner query finds the vouchers, by scrollid and date, in which the
                ' customer's accounts had transfer entries (crdr 3 or 6, type below 26). The outer
                ' query copies every authorised, status-0 entry of those vouchers with actype
                ' above 2 and type below 26. This gives both sides of each transfer.
                sSql = "Create Table " & lsTransType & " AS select m.branchcode,m.trndate,m.auto,m.acno, m.crdr,m.amount,m.type,m.scrollid, m.tdbatchnumber, m.currencycode, m.currencyamount, m.currencyrate from " & sMonTransTable & " m," _
                     & "( select distinct(m.scrollid),m.trndate from " & sMonTransTable & " m,accounts a " _
                     & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) _
                     & "' and '" & Me.GetDateStringForSQL(pTransEndDate, False) & "' and m.authorised=1 and NVL(m.status,0)=0 " _
                    & " and (m.crdr=3 or m.crdr=6) " _
                    & " and m.type<26 " _
                     & " )m99 " _
                     & " where m.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) _
                     & "' and '" & Me.GetDateStringForSQL(pTransEndDate, False) _
                     & "' and m.actype>2 and m.trndate=m99.trndate and m.scrollid=m99.scrollid " _
                     & " and m.authorised=1 and NVL(m.status,0)=0 and m.type<26"


            Else
                sSql = "select m.branchcode,m.trndate,m.auto,m.acno, m.crdr,m.amount,m.type,m.scrollid, m.tdbatchnumber, m.currencycode, m.currencyamount, m.currencyrate into " & lsTransType & " from " & sMonTransTable & " m," _
                     & "( select distinct(m.scrollid),m.trndate from " & sMonTransTable & " m,accounts a " _
                     & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.trndate between '" & pTransStDate.ToString(SQLDATEFORMAT(False)) _
                     & "' and '" & pTransEndDate.ToString(SQLDATEFORMAT(False)) & "' and m.authorised=1 and IsNull(m.status,0)=0 " _
                    & " and (m.crdr=3 or m.crdr=6) " _
                    & " and m.type<26 " _
                     & " )m99 " _
                     & " where m.trndate between '" & pTransStDate.ToString(SQLDATEFORMAT(False)) _
                     & "' and '" & pTransEndDate.ToString(SQLDATEFORMAT(False)) _
                     & "' and m.actype>2 and m.trndate=m99.trndate and m.scrollid=m99.scrollid " _
                     & " and m.authorised=1 and IsNull(m.status,0)=0 and m.type<26"

            End If
            ' Runs the staging statement with a timeout argument of 300. The counterparty queries
            ' run only when it returns a positive count.
            lirectrans = ExecuteQuery(sSql, False, 300)
            If lirectrans > 0 Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Takes transfer-debit entries (crdr 6) in vouchers that also hold a transfer
                    ' credit, on accounts of other customers, and groups them per account and
                    ' currency. A group is kept when its sum is at least a tenth of m1.totamt
                    ' summed over the same joined rows. For example, 6000 against a customer
                    ' credit total of 50000 passes the 5000 threshold. Results are ordered largest
                    ' first, and rownum < 6 keeps five.
                    sSql = "Select * From " _
                        & "(select  " & lsTransType & ".acno,a.name," & lsTransType & ".currencycode,sum(amount) as totamt from " & lsTransType & ",( " _
                                & " select distinct scrollid,acno,currencycode from " & lsTransType _
                                & " where crdr=3 " _
                    & " )a1, ( " _
                               & " select m.currencycode,m.crdr,sum(amount) as totamt " _
                                & " from " & sMonTransTable & " m,accounts a " _
                                & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.authorised=1 and NVL(m.status,0)=0 " _
                                & " and m.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) _
                                & "' and '" & Me.GetDateStringForSQL(pTransEndDate, False) _
                                & "' and (m.crdr=3 or m.crdr=6) " _
                                & " group by m.currencycode,m.crdr " _
                                & " )m1,accounts a " _
                                & " where " & lsTransType & ".acno = a.acno And " & lsTransType & ".scrollid = a1.scrollid " _
                                & " and m1.currencycode=" & lsTransType & ".currencycode " _
                                & " and " & lsTransType & ".crdr=6 and m1.crdr=3 " _
                                & " and a.customernumber<>" & pCustID _
                                & " group by " & lsTransType & ".acno," & lsTransType & ".currencycode,a.name  having sum(amount) >= ((sum(m1.totamt) * 10) / 100) order by totamt desc) Where RowNum < 6 "

                Else
                    ' Same selection as the Oracle branch, with TOP 5 limiting the ordered result
                    ' directly.
                    sSql = "select top 5 " & lsTransType & ".acno,a.name," & lsTransType & ".currencycode,sum(amount) as totamt from " & lsTransType & ",( " _
                            & " select distinct scrollid,acno,currencycode from " & lsTransType _
                            & " where crdr=3 " _
                            & " )a1, ( " _
                                & " select m.currencycode,m.crdr,sum(amount) as totamt " _
                                & " from " & sMonTransTable & " m,accounts a " _
                                & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.authorised=1 and IsNull(m.status,0)=0 " _
                                & " and m.trndate between '" & pTransStDate.ToString(SQLDATEFORMAT(False)) _
                                 & "' and '" & pTransEndDate.ToString(SQLDATEFORMAT(False)) _
                                & "' and (m.crdr=3 or m.crdr=6) " _
                                & " group by m.currencycode,m.crdr " _
                                & " )m1,accounts a " _
                                & " where " & lsTransType & ".acno = a.acno And " & lsTransType & ".scrollid = a1.scrollid " _
                                & " and m1.currencycode=" & lsTransType & ".currencycode " _
                                & " and " & lsTransType & ".crdr=6 and m1.crdr=3 " _
                                & " and a.customernumber<>" & pCustID _
                            & " group by " & lsTransType & ".acno," & lsTransType & ".currencycode,a.name  having sum(amount) >= ((sum(m1.totamt) * 10) / 100) order by totamt desc"
                End If
                ' Counterparties debited in vouchers that credited the customer's accounts.
                poutdtDrTrfInfo = Me.OpenDataTable(sSql, "DrTransferForCr", False)

                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Takes staged entries in vouchers that contain a transfer debit and compares
                    ' them against the customer's transfer-debit total (m1.crdr=6). There is no
                    ' filter on the staged entry's crdr or on the customer number. Up to five
                    ' groups are kept, largest first.
                    sSql = "SElect * From " _
                        & "(select " & lsTransType & ".acno,a.name," & lsTransType & ".currencycode,sum(amount) as totamt from " & lsTransType & ",( " _
                            & " select distinct scrollid,acno,currencycode from " & lsTransType _
                            & " where crdr=6 " _
                    & " )a1, ( " _
                               & " select m.currencycode,m.crdr,sum(amount) as totamt " _
                                & " from " & sMonTransTable & " m,accounts a " _
                                & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.authorised=1 and NVL(m.status,0)=0 " _
                                & " and m.trndate between '" & Me.GetDateStringForSQL(pTransStDate, False) _
                                & "' and '" & Me.GetDateStringForSQL(pTransEndDate, False) _
                                & "' and (m.crdr=3 or m.crdr=6) " _
                                & " group by m.currencycode,m.crdr " _
                                & " )m1,accounts a " _
                                & " where " & lsTransType & ".acno = a.acno And " & lsTransType & ".scrollid = a1.scrollid " _
                                & " and m1.currencycode=" & lsTransType & ".currencycode " _
                                & " and m1.crdr=6 " _
                                & " group by " & lsTransType & ".acno," & lsTransType & ".currencycode,a.name  having sum(amount) >= ((sum(m1.totamt) * 10) / 100) order by totamt desc) Where RowNum < 6"


                Else
                    sSql = "select top 5 " & lsTransType & ".acno,a.name," & lsTransType & ".currencycode,sum(amount) as totamt from " & lsTransType & ",( " _
                           & " select distinct scrollid,acno,currencycode from " & lsTransType _
                           & " where crdr=6 " _
                           & " )a1, ( " _
                                & " select m.currencycode,m.crdr,sum(amount) as totamt " _
                                & " from " & sMonTransTable & " m,accounts a " _
                                & " where m.acno = a.acno And a.customernumber = " & pCustID & " and m.authorised=1 and IsNull(m.status,0)=0 " _
                                & " and m.trndate between '" & pTransStDate.ToString(SQLDATEFORMAT(False)) _
                                 & "' and '" & pTransEndDate.ToString(SQLDATEFORMAT(False)) _
                                & "' and (m.crdr=3 or m.crdr=6) " _
                                & " group by m.currencycode,m.crdr " _
                                & " )m1,accounts a " _
                                & " where " & lsTransType & ".acno = a.acno And " & lsTransType & ".scrollid = a1.scrollid " _
                                & " and m1.currencycode=" & lsTransType & ".currencycode " _
                                & " and m1.crdr=6 " _
                                & " group by " & lsTransType & ".acno," & lsTransType & ".currencycode,a.name  having sum(amount) >= ((sum(m1.totamt) * 10) / 100) order by totamt desc"
                End If
                ' Result for the voucher set that holds a transfer debit.
                poutdtCrDrTrfInfo = Me.OpenDataTable(sSql, "DrTransferForCr", True)

            End If
            ' Reached after all outputs are filled, or when staging copied nothing and the
            ' transfer outputs stay as passed in.
            GetCustomerAcTransInfo = True
        Catch ex As Exception
            ' Any failure is wrapped with method and module names and rethrown, so callers see an
            ' exception rather than a False return.
            Throw LANVOVEXError(ex, gMethodName, gModuleName, True)
        Finally
            ' Drops the account table references on every exit path, including the early returns.
            dtCustAccounts = Nothing
            drCustAccounts = Nothing
        End Try
    End Function


End Class
