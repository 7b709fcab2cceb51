' Builds two Crystal Reports documents from the account tables: a rate-wise balance and
' interest-product statement for a chosen list of account types, and a deposit or loan position
' summary with one row per account type. Both methods follow the same path. Each picks SQL text by
' DBType (SQL Server or Oracle), loads rows through OpenDataTable and signals an empty result
' through the ByRef blndata flag. It then loads a report by id through clsCallReport, binds the
' table to the report's first database table and sets its title text objects. The rate-wise report
' passes its account-type list through ToCodeList before that list is pasted into any query, and
' both methods rethrow errors through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Functions.UserFunctions
Imports System.Security.Cryptography
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsSociety
    Inherits clsCommon


#Region "Class Level Variables"

#End Region

#Region "Report Functions"

    ''' <summary>
    ''' Returns a report of one row per account, with its type code and name, the absolute interest
    ''' rate (IntRateDr), a balance (RBal) and rate times balance (Product), for the comma-separated
    ''' type codes in mactype. There are three data paths. Open accounts as of a past date and
    ''' deposits as of a past date each rebuild the balance at mtrndate. When mtrndate equals
    ''' mWorkingDate, current balances are read directly. blndata comes back False with a Nothing
    ''' result when no rows match.
    ''' </summary>
    Public Function getDcbAlrorenRateWiseProduct(ByRef blndata As Boolean, ByVal mtrndate As Date, ByVal mactype As String, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mnontd As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim tStrSql As String
        Dim tDataTable As New DataTable
        Dim dtDuplicate As New DataTable
        Dim StrRepHead As String
        Dim objRpt As New clsCallReport
        Dim tmpStr As String = ""
        Dim tmpcode As String

        StrRepHead = ""
        tmpcode = ""
        Try

            ' mactype is replaced by its normalized numeric form before any query string is built,
            ' so every later "in (...)" clause receives only the comma-joined integers that
            ' ToCodeList produced.
            mactype = ToCodeList(mactype)

            ' The choice depends only on whether the two dates are equal. Any date other than the
            ' working date, earlier or later, takes the historical path that reconstructs balances
            ' as of mtrndate.
            If mtrndate <> mWorkingDate Then
                'Backdate

                If mnontd = True Then
                    'Open A/c
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        ' The opening balance per account falls through three sources. The first
                        ' is the closingbalance of the latest balances row dated on or before
                        ' mtrndate. The second is an openingbalance from dailytransactions with
                        ' type below 27. The third is the live
                        ' clearbalance+pendingclg+AccumulatedInt. Only accounts opened on or
                        ' before mtrndate are included. IntRateDr is the absolute rate, but
                        ' Product keeps the sign: a rate of -12 on a balance of 1000 gives
                        ' IntRateDr 12 and Product -12000.
                        tStrSql = " Select distinct T.Code, T.AccountName as Account, " & _
                                  "IntRateDr=abs(c.InterestIndCr), " & _
                                  "RBal=tmp.openingbalance," & _
                                  "Product=(c.InterestIndCr*tmp.openingbalance)  " & _
                                  " from (  " & _
                                  "select am.acno," & _
                                  "" & GetIsNullForSQL() & "((SELECT TOP 1 closingbalance FROM balances m2  WHERE m2.Acno=am.Acno" & _
                                  " AND m2.trndate<='" & GetDateStringForSQL(mtrndate, False) & "'" & _
                                  " order by m2.trndate desc)," & _
                                  " " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance FROM dailytransactions d WHERE  d.acno=am.acno and d.type<27),clearbalance+pendingclg+AccumulatedInt)) as openingbalance  " & _
                                  " from Accounts c ,accountmaster am where am.Acno=c.Acno" & _
                                  " and  c.openingdate<= '" & GetDateStringForSQL(mtrndate, False) & "' )tmp " & _
                                  ",AccountType T,AccountMaster c,accounts ac " & _
                                  " Where(t.code = ac.AcType And c.acno = tmp.acno And c.acno = ac.acno) and T.Code in (" & mactype & ")"


                    ElseIf DBType = DataBaseTypeEnum.Oracle Then

                        ' Oracle has no TOP, so the latest balances row is taken by ordering in an
                        ' inner select and keeping rownum = 1 outside it. rownum is applied before
                        ' ORDER BY in the same query block, so the nesting is what makes the row
                        ' the latest one. The fallbacks and filters match the SQL Server text.
                        tStrSql = "  Select distinct T.Code, T.AccountName as Account, " & _
                                  "abs(c.InterestIndCr) as IntRateDr, " & _
                                  " tmp.openingbalance as RBal," & _
                                  "(c.InterestIndCr*tmp.openingbalance) as Product  " & _
                                  "  from (  " & _
                                  " select am.acno, NVL ((select * from (SELECT closingbalance FROM balances m2  " & _
                                  " WHERE m2.Acno=am.Acno  " & _
                                  " AND m2.trndate<='" & GetDateStringForSQL(mtrndate, False) & "'  " & _
                                  " order by m2.trndate desc) " & _
                                  " where rownum = 1), " & _
                                  "  NVL ((SELECT openingbalance FROM dailytransactions d WHERE  " & _
                                  " d.acno=am.acno and d.type<27 and rownum = 1),clearbalance+pendingclg+AccumulatedInt)) as openingbalance   " & _
                                  " from Accounts c ,accountmaster am where am.Acno=c.Acno " & _
                                  " and  c.openingdate <= '" & GetDateStringForSQL(mtrndate, False) & "' " & _
                                  " )tmp  " & _
                                  " ,AccountType T,AccountMaster c,accounts ac  " & _
                                  " Where(t.code = ac.AcType And c.acno = tmp.acno And c.acno = ac.acno) " & _
                                  " and T.Code in (" & mactype & ") "

                    End If

                    ' DISTINCT in the query means rows identical in all five output columns
                    ' collapse into one row of this table.
                    tDataTable = OpenDataTable(tStrSql, "", True)
                Else
                    ' Deposit accounts as of mtrndate: deposits dated on or before mtrndate in
                    ' ledgers 0 to 99 and in the selected schemes. Rows with Status 9 are kept
                    ' only when their Closingdate falls after mtrndate.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        ' NetDeposit nets each component against its part-withdrawal counterpart.
                        ' With deposit 10000, part withdrawal 2000, interest 800 less 100 due,
                        ' interest paid 300 less 50, and tax 80 less 10, it is 8000+700-250-70 =
                        ' 8380. odue and odueint are non-zero only when OverdueDate is set, and
                        ' both add ExcessInterest. Each Master* column is the ClearBalance of the
                        ' AccountMaster row whose acno is the type's GL account plus 10000000, or
                        ' 0 when no row exists. MasterInt and MasterOdInt are 0 when their account
                        ' equals the main one, so a shared account's balance is not counted twice.
                        tStrSql = " select distinct am.acno,ac.Name,(depositamount-PartWithdrawal)+(InterestAmount-PartwithdrawalDue)" & _
                                  " -(Interestpaid - PartwithdrawalPaid) - (CummulativeTax - PartwithdrawalTax) " & _
                                  " as NetDeposit,(InterestAmount-PartwithdrawalDue)- (Interestpaid-PartwithdrawalPaid)" & _
                                  " +ExcessInterest as NetInterest,(CummulativeTax-PartwithdrawalTax) as NetTax," & _
                                  " odue=case when OverdueDate is not null then (depositamount-PartWithdrawal)" & _
                                  " +(InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)- " & _
                                  " (CummulativeTax-PartwithdrawalTax)+ExcessInterest else 0 end,odueint=case " & _
                                  " when OverdueDate is not null then (InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)+ExcessInterest else 0 end," & _
                                  "at.AccountName, at.AlphaCode,am.Scheme,DepositNumber,'A' as orders," & _
                                  " MasterBal=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x where " & _
                                  "  x.acno = (at.GLAccountNumber+10000000)),0)," & _
                                  " MasterInt=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x where " & _
                                  " at.GLAccountNumber<>at.interestpayableAccount and x.acno = " & _
                                  " (at.interestpayableAccount+10000000)),0)," & _
                                  " MasterTax=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where x.acno = (at.tdspayableGlAccount+10000000)),0)," & _
                                  " MasterOdue=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where x.acno = (at.OverdueGLAccount+10000000)),0)," & _
                                  " MasterOdInt=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where at.OverdueGLAccount<>at.OverdueIntGLAccount and " & _
                                  "  x.acno = (at.OverdueIntGLAccount+10000000)),0),ast.descr, ac.ledger,at.basetype," & _
                                  "am.ReceiptNumber,am.overduedate From DepositMaster am left outer join AccountType at on at.code=am.scheme " & _
                                  " left outer join AccountStatus ast on ast.code=am.Status inner join accounts ac on am.Acno=ac.Acno" & _
                                  " Where am.scheme<>0  and am.Scheme in(" & mactype & ")" & _
                                  " and ac.Ledger between 0 and 99 and Depositdate <='" & GetDateStringForSQL(mtrndate, False) & "'" & _
                                  "and (am.status<>9 or (am.Status=9  and am.Closingdate >'" & GetDateStringForSQL(mtrndate, False) & "'))"

                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        ' Same deposit selection as the SQL Server text, written with NVL and
                        ' trailing "as" aliases instead of the IsNull wrapper and "name=" aliases.
                        tStrSql = "  select distinct am.acno,ac.Name,(depositamount-PartWithdrawal)+(InterestAmount-PartwithdrawalDue) " & _
                            " -(Interestpaid - PartwithdrawalPaid) - (CummulativeTax - PartwithdrawalTax)  " & _
                            " as NetDeposit,(InterestAmount-PartwithdrawalDue)- (Interestpaid-PartwithdrawalPaid) " & _
                            " +ExcessInterest as NetInterest,(CummulativeTax-PartwithdrawalTax) as NetTax, " & _
                            " case when OverdueDate is not null then (depositamount-PartWithdrawal) " & _
                            " +(InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)-  " & _
                            " (CummulativeTax-PartwithdrawalTax)+ExcessInterest else 0 end as odue, " & _
                            " case  when OverdueDate is not null then (InterestAmount-PartwithdrawalDue)- " & _
                            "(Interestpaid-PartwithdrawalPaid)+ExcessInterest else 0 end as odueint,at.AccountName, " & _
                            " at.AlphaCode,am.Scheme,DepositNumber,'A' as orders, " & _
                            " NVL ((select x.ClearBalance from AccountMaster x where  " & _
                            "  x.acno = (at.GLAccountNumber+10000000)),0) as MasterBal, " & _
                            " NVL ((select x.ClearBalance from AccountMaster x where  " & _
                            " at.GLAccountNumber<>at.interestpayableAccount and x.acno =  " & _
                            " (at.interestpayableAccount+10000000)),0) as MasterInt, " & _
                            " NVL ((select x.ClearBalance from AccountMaster x  " & _
                            " where x.acno = (at.tdspayableGlAccount+10000000)),0) as MasterTax, " & _
                            " NVL ((select x.ClearBalance from AccountMaster x  " & _
                            " where x.acno = (at.OverdueGLAccount+10000000)),0) as MasterOdue, " & _
                            " NVL ((select x.ClearBalance from AccountMaster x  " & _
                            " where at.OverdueGLAccount<>at.OverdueIntGLAccount and  " & _
                            "  x.acno = (at.OverdueIntGLAccount+10000000)),0) as MasterOdInt,ast.descr, " & _
                            " ac.ledger,at.basetype,am.ReceiptNumber,am.overduedate " & _
                            " From DepositMaster am left outer join AccountType at on at.code=am.scheme  " & _
                            " left outer join AccountStatus ast on ast.code=am.Status " & _
                            " inner join accounts ac on am.Acno=ac.Acno " & _
                            " Where am.scheme<>0   " & _
                            " and am.Scheme in (" & mactype & ") " & _
                            " and ac.Ledger between 0 and 99 and Depositdate <='" & GetDateStringForSQL(mtrndate, False) & "' " & _
                            "and (am.status<>9 or (am.Status=9  and am.Closingdate >'" & GetDateStringForSQL(mtrndate, False) & "')) "

                    End If
                    ' The deposit rows are passed to PrepareDataForBackDateBalBook together with
                    ' the as-of date, the normalized type list, the working date and the branch,
                    ' before the rate-wise query below replaces tDataTable.
                    tDataTable = OpenDataTable(tStrSql, "", True)
                    PrepareDataForBackDateBalBook(tDataTable, mtrndate, mactype, mWorkingDate, mBranchId)

                End If

                ' The past-date deposit path continues here. The open-account path skips this
                ' block and keeps the table loaded above.
                If mnontd = False Then
                    If DBType = DataBaseTypeEnum.SQLSERVER Then

                        ' The inner query repeats the deposit selection above. The outer query
                        ' reports each deposit's NetDeposit as RBal and InterestRate times
                        ' NetDeposit as Product, matched to its type through Depositmaster's
                        ' scheme.
                        tStrSql = " Select distinct T.Code, T.AccountName as Account,IntRateDr=abs(c.InterestRate), " & _
                                  " RBal=tmp.NetDeposit, Product = (c.InterestRate * tmp.NetDeposit) " & _
                                  " From( select am.acno,ac.Name,(depositamount-PartWithdrawal)+(InterestAmount-PartwithdrawalDue)" & _
                                  " -(Interestpaid - PartwithdrawalPaid) - (CummulativeTax - PartwithdrawalTax) " & _
                                  " as NetDeposit,(InterestAmount-PartwithdrawalDue)- (Interestpaid-PartwithdrawalPaid)" & _
                                  " +ExcessInterest as NetInterest,(CummulativeTax-PartwithdrawalTax) as NetTax," & _
                                  " odue=case when OverdueDate is not null then (depositamount-PartWithdrawal)" & _
                                  " +(InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)- " & _
                                  " (CummulativeTax-PartwithdrawalTax)+ExcessInterest else 0 end,odueint=case " & _
                                  " when OverdueDate is not null then (InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)+ExcessInterest else 0 end," & _
                                  "at.AccountName, at.AlphaCode,am.Scheme,DepositNumber,'A' as orders," & _
                                  " MasterBal=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x where " & _
                                  "  x.acno = (at.GLAccountNumber+10000000)),0)," & _
                                  " MasterInt=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x where " & _
                                  " at.GLAccountNumber<>at.interestpayableAccount and x.acno = " & _
                                  " (at.interestpayableAccount+10000000)),0)," & _
                                  " MasterTax=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where x.acno = (at.tdspayableGlAccount+10000000)),0)," & _
                                  " MasterOdue=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where x.acno = (at.OverdueGLAccount+10000000)),0)," & _
                                  " MasterOdInt=" & GetIsNullForSQL() & "((select x.ClearBalance from AccountMaster x " & _
                                  " where at.OverdueGLAccount<>at.OverdueIntGLAccount and " & _
                                  "  x.acno = (at.OverdueIntGLAccount+10000000)),0),ast.descr, ac.ledger,at.basetype," & _
                                  "am.ReceiptNumber,am.overduedate From DepositMaster am left outer join AccountType at on at.code=am.scheme " & _
                                  " left outer join AccountStatus ast on ast.code=am.Status inner join accounts ac on am.Acno=ac.Acno" & _
                                  " Where am.scheme<>0  and am.Scheme in(" & mactype & ")" & _
                                  " and ac.Ledger between 0 and 99 and Depositdate <='" & GetDateStringForSQL(mtrndate, False) & "'" & _
                                  "and (am.status<>9 or" & _
                                  " (am.Status=9  and am.Closingdate >'" & GetDateStringForSQL(mtrndate, False) & "')))tmp," & _
                                  "AccountType T,Depositmaster c,OpenBal2 b  " & _
                                  " Where t.code = c.scheme and c.acno=tmp.acno " & _
                                  " and T.Code in (" & mactype & ") "


                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle form of the same rate-wise deposit query, with NVL and trailing
                        ' aliases.
                        tStrSql = "  Select distinct T.Code, T.AccountName as Account,abs(c.InterestRate) as IntRateDr,  " & _
                                  " tmp.NetDeposit as RBal,  (c.InterestRate * tmp.NetDeposit) as Product  " & _
                                  " From( " & _
                                  " select am.acno,ac.Name,(depositamount-PartWithdrawal)+(InterestAmount-PartwithdrawalDue) " & _
                                  " -(Interestpaid - PartwithdrawalPaid) - (CummulativeTax - PartwithdrawalTax)  " & _
                                  " as NetDeposit,(InterestAmount-PartwithdrawalDue)- (Interestpaid-PartwithdrawalPaid) " & _
                                  " +ExcessInterest as NetInterest,(CummulativeTax-PartwithdrawalTax) as NetTax, " & _
                                  " case when OverdueDate is not null then (depositamount-PartWithdrawal) " & _
                                  " +(InterestAmount-PartwithdrawalDue)-(Interestpaid-PartwithdrawalPaid)-  " & _
                                  " (CummulativeTax-PartwithdrawalTax)+ExcessInterest else 0 end as odue, " & _
                                  " case  when OverdueDate is not null then (InterestAmount-PartwithdrawalDue)- " & _
                                  "(Interestpaid-PartwithdrawalPaid)+ExcessInterest else 0 end as odueint,at.AccountName, " & _
                                  " at.AlphaCode,am.Scheme,DepositNumber,'A' as orders, " & _
                                  " NVL ((select x.ClearBalance from AccountMaster x where  " & _
                                  "  x.acno = (at.GLAccountNumber+10000000)),0) as MasterBal, " & _
                                  " NVL ((select x.ClearBalance from AccountMaster x where  " & _
                                  " at.GLAccountNumber<>at.interestpayableAccount and x.acno =  " & _
                                  " (at.interestpayableAccount+10000000)),0) as MasterInt, " & _
                                  " NVL ((select x.ClearBalance from AccountMaster x  " & _
                                  " where x.acno = (at.tdspayableGlAccount+10000000)),0) as MasterTax, " & _
                                  " NVL ((select x.ClearBalance from AccountMaster x  " & _
                                  " where x.acno = (at.OverdueGLAccount+10000000)),0) as MasterOdue, " & _
                                  " NVL ((select x.ClearBalance from AccountMaster x  " & _
                                  " where at.OverdueGLAccount<>at.OverdueIntGLAccount and  " & _
                                  "  x.acno = (at.OverdueIntGLAccount+10000000)),0) as MasterOdInt,ast.descr, " & _
                                  " ac.ledger,at.basetype,am.ReceiptNumber,am.overduedate " & _
                                  " From DepositMaster am left outer join AccountType at on at.code=am.scheme  " & _
                                  " left outer join AccountStatus ast on ast.code=am.Status " & _
                                  " inner join accounts ac on am.Acno=ac.Acno " & _
                                  " Where am.scheme<>0   " & _
                                  " and am.Scheme in (" & mactype & ") " & _
                                  " and ac.Ledger between 0 and 99 and Depositdate <='" & GetDateStringForSQL(mtrndate, False) & "' " & _
                                  "and (am.status<>9 or (am.Status=9  and am.Closingdate >'" & GetDateStringForSQL(mtrndate, False) & "')))tmp " & _
                                  ",AccountType T,Depositmaster c,OpenBal2 b   " & _
                                  " Where t.code = c.scheme and c.acno=tmp.acno   " & _
                                  " and T.Code in (" & mactype & ") "

                    End If
                    tDataTable = OpenDataTable(tStrSql, "", True)
                End If
            Else
                ' For the working date, balances come straight from the current tables. UNION ALL
                ' joins open accounts from AccountMaster with deposits from Depositmaster whose
                ' status is not 9. A code present in both sources contributes rows from each, and
                ' no DISTINCT is applied here.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ' For open accounts, RBal is clearbalance+pendingclg+AccumulatedInt when that
                    ' sum is positive and 0 otherwise, while Product uses the unclamped sum. A sum
                    ' of -500 therefore shows RBal 0 but a Product of rate times -500. For
                    ' deposits, RBal is DepositAmount minus Partwithdrawal, shown as 0 if that is
                    ' null.
                    tStrSql = " Select T.Code, T.AccountName as Account,IntRateDr=abs(c.InterestIndCr), " & _
                                             "  RBal=case when (clearbalance+pendingclg+AccumulatedInt)>0 then (clearbalance+pendingclg+AccumulatedInt) else 0 end, " & _
                                             "  Product = (c.InterestIndCr * (clearbalance + pendingclg + AccumulatedInt)) " & _
                                             "From AccountType T,AccountMaster c ,Accounts ac " & _
                                             " Where(t.code = ac.AcType And c.Acno = ac.acno)" & _
                                             " and T.Code in ( " & mactype & ")" & _
                                             "   Union All " & _
                                             " Select T.Code, T.AccountName as Account,IntRateDr=abs(c.InterestRate), " & _
                                             " RBal=" & GetIsNullForSQL() & "((c.DepositAmount-c.Partwithdrawal),0), " & _
                                             "  Product = (c.InterestRate * (c.DepositAmount - c.Partwithdrawal))  " & _
                                             "From AccountType T,Depositmaster c " & _
                                             " Where t.code = c.scheme and c.status<>9 and " & _
                                             " T.Code in ( " & mactype & ")"
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle form of the working-date union, with NVL in place of the IsNull
                    ' wrapper.
                    tStrSql = "  Select T.Code, T.AccountName as Account,abs(c.InterestIndCr) as IntRateDr,   " & _
                              " case when (clearbalance+pendingclg+AccumulatedInt)>0 then (clearbalance+pendingclg+AccumulatedInt) else 0 end as RBal,   " & _
                              "  (c.InterestIndCr * (clearbalance + pendingclg + AccumulatedInt)) as Product " & _
                              " From AccountType T,AccountMaster c ,Accounts ac  " & _
                              " Where(t.code = ac.AcType And c.Acno = ac.acno) " & _
                              " and T.Code in (" & mactype & ")   " & _
                              " Union All  " & _
                              " Select T.Code, T.AccountName as Account,abs(c.InterestRate) as IntRateDr,  " & _
                              " NVL ((c.DepositAmount-c.Partwithdrawal),0) as RBal,   " & _
                              " (c.InterestRate * (c.DepositAmount - c.Partwithdrawal)) as Product  " & _
                              " From AccountType T,Depositmaster c  " & _
                              " Where t.code = c.scheme and c.status<>9  " & _
                              " and  T.Code in (" & mactype & ") "
                End If
                tDataTable = OpenDataTable(tStrSql, "", True)

            End If

            ' An empty result leaves the function's return value as Nothing. Callers must test
            ' blndata before using the returned document.
            If tDataTable.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If


            ' The title text objects are set only when GetReport returns True. Otherwise blndata
            ' is still set True below and objRpt.m_Report is returned as it stands.
            If objRpt.GetReport(11124, RptFileTypeEnum.Detail_Report, True) Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(tDataTable)
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Statement Of Ratewise Loan/Deposit  ALL Types"
                ' The as-on date is printed with the same formatter used inside the SQL and is
                ' wrapped in single quotes.
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle1"), TextObject).Text = "As on Date :" & "'" & GetDateStringForSQL(mtrndate, False) & "'"
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = Me.gStrRepHeader
                ' Prints the user id and terminal joined by a slash, e.g. user u1 on terminal 3
                ' gives "User ID : u1/3".
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & VB.Trim(mTerminalId)
            End If

            blndata = True

            getDcbAlrorenRateWiseProduct = objRpt.m_Report

            ' Only the local reference to clsCallReport is dropped. The report document already
            ' assigned as the return value stays with the caller.
            objRpt = Nothing

        Catch ex As Exception
            ' Every failure, including a bad account type list, is rethrown through LANVOVEXError
            ' with this method's name and g_modName.
            Throw LANVOVEXError(ex, "getDcbAlrorenRateWiseProduct", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Normalizes a comma-separated list of account-type codes into plain integers joined by
    ''' commas. For example " '12', 7 ,+05" becomes "12,7,5". A part that is empty or non-numeric,
    ''' or too large for a Long, raises ArgumentException. An empty or Nothing input also fails,
    ''' because it yields one empty part. Duplicate codes are kept in their original order.
    ''' </summary>
    Private Shared Function ToCodeList(ByVal codes As String) As String
        Dim parts As New System.Collections.Generic.List(Of String)
        ' If() turns a Nothing argument into an empty string, so Split never runs on Nothing.
        For Each item As String In If(codes, "").Split(","c)
            Dim code As String = item.Trim()
            ' A part wrapped in single quotes has them removed and is trimmed again, so "' 12 '"
            ' becomes "12". A lone quote is too short to strip and then fails the parse.
            If code.Length >= 2 AndAlso code.StartsWith("'") AndAlso code.EndsWith("'") Then
                code = code.Substring(1, code.Length - 2).Trim()
            End If
            Dim value As Long
            ' Only a leading sign is allowed, with invariant culture. Inner spaces, decimals and
            ' thousands separators all fail, while "-3" and "+3" parse.
            If Not Long.TryParse(code, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid account type list.", "codes")
            End If
            ' Each part is written back from the parsed number, so "'07'" contributes "7" and no
            ' text from the input reaches the result unchanged.
            parts.Add(value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts.ToArray())
    End Function

    ''' <summary>
    ''' Returns a deposit or loan position report with one row per matching account type, chosen by
    ''' msaving. Each row's figures come from six GetValues calls for the date mdate. blndata is
    ''' False and the result is Nothing when no account type matches.
    ''' </summary>
    Public Function getDcbDepositLoanPosition(ByRef blndata As Boolean, ByVal mdate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal msaving As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tmpStr As String
        Dim tRow As DataRow
        Dim dtDuplicate As New DataTable
        Dim dtTable, dtTable1 As DataTable
        Dim objRpt As New clsCallReport
        Dim lngRow As Long
        Dim i As Integer
        Dim stHead As String

        dtTable1 = New DataTable
        dtTable = New DataTable
        Try

            ' True selects account types with basetype 2, 3 or 6 and the deposit heading; False
            ' selects basetype 4 or 5 and the loan heading.
            If msaving = True Then

                tmpStr = "select Code,Alphacode,BaseType,Accountname from Accounttype where basetype in (2,3,6) order by code"
                stHead = "Deposit Position As On : "
                ' intSelect is class-level state, set to 1 for the deposit choice and 2 for the
                ' loan choice before any GetValues call in the loop below runs.
                intSelect = 1
            Else
                tmpStr = "select Code,Alphacode,BaseType,Accountname from Accounttype where basetype in (4,5) order by code"
                stHead = "Loan Position As On : "
                intSelect = 2
            End If

            dtDuplicate = OpenDataTable(tmpStr, "", True)
            lngRow = dtDuplicate.Rows.Count
            ' The column names and types define the table bound to the report's first database
            ' table, so they must match the fields that report expects.
            dtTable1.Columns.Add(New DataColumn("AcCode", GetType(Long)))
            dtTable1.Columns.Add(New DataColumn("AcType", GetType(String)))
            dtTable1.Columns.Add(New DataColumn("PrevOpBal", GetType(Double)))
            dtTable1.Columns.Add(New DataColumn("PrevOpAcs", GetType(Integer)))
            dtTable1.Columns.Add(New DataColumn("NoOFAcOPenTd", GetType(Integer)))
            dtTable1.Columns.Add(New DataColumn("CrBalToday", GetType(Double)))
            dtTable1.Columns.Add(New DataColumn("DrBalToday", GetType(Double)))
            dtTable1.Columns.Add(New DataColumn("NoOFAcCloseTD", GetType(Integer)))
            dtTable1.Columns.Add(New DataColumn("ClosingBalance", GetType(Double)))

            ' Types are processed in code order, as returned by the query, and each type adds
            ' exactly one row.
            If dtDuplicate.Rows.Count > 0 Then
                For i = 0 To dtDuplicate.Rows.Count - 1

                    tRow = dtTable1.NewRow()
                    ' intbasetype is class-level state overwritten for each type before that
                    ' type's GetValues calls, so each call sees the current row's basetype.
                    intbasetype = dtDuplicate.Rows(i).Item("BaseTyPe")
                    tRow.Item("Actype") = dtDuplicate.Rows(i).Item("Accountname")
                    ' Each figure comes from GetValues with a repType selector plus the row's
                    ' basetype, type code and mdate. The six calls differ only in the selector.
                    tRow.Item("PrevOpBal") = GetValues(repType.PrevOpBal, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    tRow.Item("PrevOpAcs") = GetValues(repType.PrevNoOfAc, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    tRow.Item("CrBalToday") = GetValues(repType.TodayCrBal, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    tRow.Item("NoOFAcOPenTd") = GetValues(repType.TodayNoOfAcOpen, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    tRow.Item("DrBalToday") = GetValues(repType.TodayDrBal, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    tRow.Item("NoOFAcCloseTD") = GetValues(repType.TodayNoOFAcClose, intbasetype, dtDuplicate.Rows(i).Item("code"), mdate)
                    dtTable1.Rows.Add(tRow)
                Next i
            End If

            ' dtTable1 has a row for every account type read, so this is empty only when no
            ' account type of the chosen basetypes exists.
            If dtTable1.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If


            If objRpt.GetReport(11125, RptFileTypeEnum.Detail_Report, True) Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(dtTable1)
                ' Here the date is appended using its default string conversion, unlike the
                ' rate-wise report, which uses GetDateStringForSQL for its title date.
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = stHead & " " & mdate
                CType(objRpt.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            End If

            ' As in the rate-wise report, blndata becomes True even when GetReport returned False
            ' and no titles were set.
            blndata = True

            getDcbDepositLoanPosition = objRpt.m_Report

            objRpt = Nothing

        Catch ex As Exception
            ' Errors are wrapped the same way as in getDcbAlrorenRateWiseProduct.
            Throw LANVOVEXError(ex, "getDcbDepositLoanPosition", g_modName, True)
        End Try
    End Function


#End Region

End Class
