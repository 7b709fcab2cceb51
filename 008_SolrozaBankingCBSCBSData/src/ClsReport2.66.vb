REM =================================================================================================================================
REM Partial Class Name                   : ClsReport2.vb
REM Functionality                        : This module contains functions in respect of report Generation.
REM =================================================================================================================================
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Builds a branch-wise deposit register for a date range and returns it as a Crystal report
    ''' bound to the query result. The range's transactions are first copied into an indexed scratch
    ''' table from dailytransactions, the table named by GetTrnMonthTableName, monthlytransactions,
    ''' or a union of these. Two more scratch tables are built, one of branch/account-type/currency
    ''' combinations and one of GL balances from the start date on. One large query then joins these
    ''' with account and currency data to give, per branch and account type, counts of opened,
    ''' closed and existing accounts, credit and debit totals, opening and closing balances and
    ''' exchange rates. blndata tells whether any row came back, and the three scratch tables are
    ''' dropped both before they are built and in Finally.
    ''' </summary>
    Public Function GetDepositBranchWiseReg(ByRef blndata As Boolean, ByVal mBranchCode As Integer, ByVal fromDate As Date, ByVal toDate As Date, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mBrWiseSummary As Boolean, Optional ByVal depSelection As Int16 = 0, Optional ByVal pConsolidate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Const ProcName As String = "GetDepositBranchWiseReg"
        Dim rsRepDetail As DataTable
        Dim mReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sMySql As New System.Text.StringBuilder
        Dim mFields As String = ""
        Dim rptReg As clsCallReport = New clsCallReport
        Dim sBrcond As String = ""
        Dim sTrncond As String = ""
        Dim sType_Shift As String = ""
        Dim sDate As String = ""
        Dim sToDateCondition As String = ""
        Dim sFrDateCondition As String = ""
        Dim tmpDepBrWise As String = String.Empty
        Dim BalanceTemp As String = String.Empty
        Dim tmpQTable As String = String.Empty
        Dim sqlString As String = String.Empty


        Try

            ' Shared filter for every transaction source: status 0, authorised, type 1 to 25 and
            ' trndate within the range. It is appended to each source select below, so the
            ' snapshot already holds only the rows the report counts.
            sToDateCondition = " Where status=0 and authorised=1 and type is not null and type > 0 and type<26 and trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "
            ' Picks the transaction source from where the range falls against the working date.
            ' For example, with working date 20 Mar: 20 Mar to 20 Mar reads only
            ' dailytransactions; 1 Mar to 15 Mar reads only the month table; 1 Mar to 20 Mar
            ' unions the month table with dailytransactions; 25 Feb to 20 Mar unions
            ' monthlytransactions with dailytransactions; 25 Feb to 10 Mar reads
            ' monthlytransactions alone.
            If fromDate = workingdate AndAlso toDate = workingdate Then
                sTrncond = "(select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & sToDateCondition & ")"
            ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate <> workingdate Then
                ' The table name comes from fromDate, which in this branch is in the same month
                ' and year as toDate.
                sTrncond = GetTrnMonthTableName(fromDate, True)
                sTrncond = "(select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & sTrncond & sToDateCondition & ")"
            ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = workingdate Then
                sTrncond = GetTrnMonthTableName(fromDate, True)
                sTrncond = "(select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & sTrncond & sToDateCondition
                ' The parenthesis opened on the previous line closes only after the union, so both
                ' selects form a single derived table for the snapshot.
                sTrncond &= " union all select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions " & sToDateCondition & ")"
            Else
                If (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = workingdate Then
                    ' Ranges spanning months read monthlytransactions, with today's rows added
                    ' from dailytransactions when the range ends on the working date.
                    sTrncond = "(select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions " & sToDateCondition
                    sTrncond &= " union all select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & sToDateCondition & ")"
                Else
                    sTrncond = "(select transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions" & sToDateCondition & ") "
                End If
            End If

            ' Scratch table names join a prefix, the current time as hhmmss, a random number from
            ' 0 to 999 and the terminal id, so concurrent runs from different terminals get
            ' different names. On SQL Server the leading # makes them session-local temporary
            ' tables; on Oracle they are ordinary tables, so they must be dropped explicitly.
            If DBType = DataBaseTypeEnum.ORACLE Then
                tmpDepBrWise = "tmpDepBrWise" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                BalanceTemp = "tmpBalance" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                tmpQTable = "tmpQTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            Else
                tmpDepBrWise = "#tmpDepBrWise" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                BalanceTemp = "#tmpBalance" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                tmpQTable = "#tmpQTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid


            End If

            ' mFields holds the database's null-substitution function name, written as
            ' mFields(expr,0). This lets the same query text run on both Oracle and SQL Server.
            mFields = GetIsNullForSQL()

            sFrDateCondition = GetDateStringForSQL(fromDate, False)
            sDate = GetDateStringForSQL(toDate, False)
            ' Dropping first clears any table left under the same name, so the create statements
            ' below do not fail.
            DropTableExist(tmpDepBrWise, True)
            DropTableExist(BalanceTemp, True)
            DropTableExist(tmpQTable, True)

            ' One row per distinct branch, base type, account type and currency that has at least
            ' one account, with the account type's name, GL account number and SubTypeInd. This
            ' drives the outer query, so a branch/type pair with no accounts never appears.
            sqlString = "select bm.code,bm.name as BranchName,a.basetype,a.actype,AC.Accountname ,AC.CurrencyCode,ac.glaccountnumber,ac.SubTypeInd " _
                                        & " from branchmaster bm inner join accounts a on bm.code = a.branchcode  " _
                                        & " inner join Accounttype Ac on a.actype = ac.code and a.currencycode = ac.currencycode " _
                                        & " group by bm.code,bm.name,a.basetype,a.actype,AC.Accountname ,AC.CurrencyCode,ac.glaccountnumber,ac.SubTypeInd "

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle builds the snapshot with CREATE TABLE AS SELECT. The index columns match
                ' the filters and grouping used by the credit and debit subqueries below.
                ExecuteQuery("Create table " & tmpDepBrWise & " as Select ab.* From " & sTrncond & " ab ", True, 180)
                ExecuteQuery("Create index ix_" & tmpDepBrWise & " on " & tmpDepBrWise & " (crdr,status,Type,authorised,trndate,transactioncode,BranchCode)", True, 180)
                ExecuteQuery("Create Table " & tmpQTable & " as Select ab.* From (" & sqlString & ") ab ", True, 180)
                ' Balance rows are limited to dates on or after fromDate and to the GL accounts of
                ' the report's account types. The later opening and closing lookups only search
                ' this smaller table.
                ExecuteQuery("Create Table " & BalanceTemp & " as select * from balances where trndate >= '" & sFrDateCondition & "' and acno in (select glaccountnumber from " & tmpQTable & ") ", True, 180)
            Else
                ' The SQL Server equivalents use SELECT INTO. The index also includes actype and
                ' amount, so the credit and debit sums can be served from the index.
                ExecuteQuery("Select ab.* into " & tmpDepBrWise & " From " & sTrncond & " ab ", False, 180)
                ExecuteQuery("Create index ix_" & tmpDepBrWise & " on " & tmpDepBrWise & " (crdr,status,Type,authorised,trndate,transactioncode,BranchCode) include(actype,amount)", False, 180)
                ExecuteQuery("Select * into " & tmpQTable & " From (" & sqlString & " ) ab ", False, 180)
                ExecuteQuery("Select * into " & BalanceTemp & " from balances where trndate >= '" & sFrDateCondition & "' and acno in (select glaccountnumber from " & tmpQTable & ") ", False, 180)
            End If

            ' From here sTrncond names the indexed snapshot, so the credit and debit subqueries
            ' read it instead of re-running the unions over the transaction tables. This
            ' assignment must come after the snapshot is created.
            sTrncond = tmpDepBrWise


            ' Filters the report rows on base type. Any other value, including the default 0, adds
            ' no base-type filter.
            Select Case depSelection
                Case 1 'DEPOSIT
                    sType_Shift = "  temp.basetype in (2,3,6)"
                Case 2
                    sType_Shift = "  temp.basetype in (4,5)"
                Case 3
                    sType_Shift = "  temp.basetype<>1 "
            End Select
            ' Rows with a non-zero SubTypeInd are always excluded. For depSelection 2 the text
            ' becomes "temp.basetype in (4,5) and <isnull>(temp.SubTypeInd ,0)=0"; for 0 it is
            ' only the SubTypeInd test, with no leading "and".
            sType_Shift &= If(sType_Shift = "", "", " and ") & GetIsNullForSQL() & " (temp.SubTypeInd ,0)=0"

            sMySql.Append(" select temp.branchname,temp.SubTypeInd,temp.code,temp.basetype,temp.actype,temp.Accountname , " & mFields & "(OA.OpenedAc,0) OpenedAc," & mFields & "(CA.ClosedAc,0) ClosedAc, ")
            sMySql.Append(" temp.CurrencyCode," & mFields & "(OAT.OpenigAcTotal,0) OpenigAcTotal ,cr.crTotal,dr.drTotal, ")
            Select Case mBranchCode

                Case 0 'For All Branch
                    ' The opening balance for a branch and GL account is the summed openingbalance
                    ' on the earliest trndate at or after fromDate held for that acno, with branch
                    ' 9999 excluded. If no such row exists, the subquery yields null and the
                    ' branchglpl opening sum is used instead. For example, with rows on 3 Mar and
                    ' 7 Mar and fromDate 1 Mar, the 3 Mar opening balance is taken. The
                    ' min(trndate) is found per acno across all branches, not per branch.
                    sMySql.Append(mFields & "((select sum(a1.openingbalance) from " & BalanceTemp & " a1 where a1.branchcode=temp.code and a1.branchcode <> 9999  and a1.trndate=(select min(trndate) from " & BalanceTemp & " where acno=a1.Acno and trndate>='" & sFrDateCondition & "') and a1.acno=temp.glaccountnumber ),(select " & mFields & "(sum(Openingbalance),0) from branchglpl a1 where a1.acno=temp.glaccountnumber  and branchcode = temp.code and branchcode <> 9999 )) opBal, ")
                    ' The closing balance mirrors the opening lookup, using closingbalance on the
                    ' latest trndate at or before toDate, with the same branchglpl fallback.
                    sMySql.Append(mFields & "((select sum(a1.closingbalance) from " & BalanceTemp & " a1 where a1.branchcode=temp.code and a1.branchcode <> 9999 and a1.trndate=(select max(trndate) from " & BalanceTemp & " where acno=a1.Acno and trndate<='" & sDate & "') and a1.acno=temp.glaccountnumber ),(select " & mFields & "(sum(closingbalance),0) from branchglpl a1 where a1.acno=temp.glaccountnumber  and branchcode = temp.code and branchcode <> 9999  )) closingBal, ")
                    ' For a past toDate, both opening and closing rates come from currencyhistory
                    ' on the range's start and end dates, with the USD rate fetched beside each
                    ' row's own currency rate. The null substitution only replaces a null NotRate
                    ' in a found row; a date with no history row still yields null.
                    If toDate <> workingdate Then
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code=C.Code) as notrateOP , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code='USD') USDnotrateOP ,")
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(toDate, False) & "' and  code=C.Code) as notrate , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(toDate, False) & "' and  code='USD') USDnotrate ")
                    Else
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code=C.Code) as notrateOP , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code='USD') USDnotrateOP ,")
                        ' When the range ends on the working date, the closing rates come from the
                        ' current currency table instead of history.
                        sMySql.Append(" c.notrate , (select notrate from currency where code = 'USD') USDnotrate ")

                    End If

                    ' The outer query starts from the account-type combinations and left-joins
                    ' every other source, so a combination with no openings, closings or
                    ' transactions still appears with nulls or zeros. The inner join on currency
                    ' drops combinations whose currency code has no row in currency.
                    sMySql.Append(" from (select * from " & tmpQTable & ") temp ")
                    sMySql.Append(" inner join currency c on temp.currencycode = c.code ")
                    ' Counts the accounts opened within the range, per branch, account type and
                    ' currency.
                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as OpenedAc,currencycode  ")
                    sMySql.Append(" from Accounts a where openingdate between '" & sFrDateCondition & "' and '" & sDate & "' ")
                    sMySql.Append(" Group by branchcode,actype,currencycode ")
                    sMySql.Append(") OA on OA.Branchcode = temp.code and OA.ACtype = temp.actype and temp.Currencycode = OA.Currencycode   ")
                    ' Counts the accounts whose closing date falls within the range.
                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as ClosedAc,currencycode from Accounts a  ")

                    sMySql.Append(" where closingdate between '" & sFrDateCondition & "' and '" & sDate & "' Group by branchcode,actype,currencycode")
                    sMySql.Append(" ) CA on CA.branchcode=temp.code and CA.ACtype = temp.actype and temp.Currencycode = CA.Currencycode  ")
                    ' Accounts existing at the start of the range: opened before fromDate and
                    ' either not status 9, or status 9 with a closing date on or after fromDate.
                    ' For example, an account opened in January with status 9 and closingdate 5
                    ' Mar is still counted for a range starting 1 Mar.
                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as OpenigAcTotal,currencycode from Accounts a  ")
                    sMySql.Append(" where openingdate < '" & sFrDateCondition & "' and (" & mFields & "(Status,0) <> 9 or (" + mFields + "(Status,0)=9 and closingdate >='" & sFrDateCondition & "')) Group by branchcode,actype,currencycode ")

                    sMySql.Append(" ) OAT on OAT.branchcode = temp.code and temp.actype = OAT.ACtype  and temp.Currencycode = OAT.Currencycode ")
                    ' The credit total per branch and account type sums the amounts with crdr 1, 2
                    ' or 3 in the range. This join matches on branch and account type but not on
                    ' currency, so rows of one account type in different currencies receive the
                    ' same total.
                    sMySql.Append(" left outer join (select  d.BranchCode,d.actype," + mFields + "(sum(d.amount),0) crTotal ")
                    sMySql.Append(" from " & sTrncond & " d where  ")
                    sMySql.Append(" d.crdr in (1,2,3) and " & mFields & "(d.status,0)=0  and d.Type > 0 And d.Type < 26 ")
                    sMySql.Append(" and d.authorised=1 and d.trndate between '" & sFrDateCondition & "' and '" & sDate & "' group by d.BranchCode,d.actype) cr on cr.BranchCode = temp.code and temp.actype = cr.actype ")

                    ' The debit total is the same aggregation over crdr 4, 5 or 6.
                    sMySql.Append(" left outer join ( select  d.BranchCode,d.actype," + mFields + "(sum(d.amount),0) drTotal ")
                    sMySql.Append(" from " & sTrncond & " d where ")
                    sMySql.Append(" d.crdr in (4,5,6) and " & mFields & "(d.status,0)=0  and d.Type > 0 And d.Type < 26 ")
                    sMySql.Append(" and d.authorised=1 and d.trndate between '" & sFrDateCondition & "' and '" & sDate & "' group by d.BranchCode,d.actype) dr on dr.BranchCode=temp.code and temp.actype = dr.actype ")
                    sMySql.Append(" where " & sType_Shift)
                    sMySql.Append(" order by temp.code,temp.CurrencyCode,temp.actype ")

                Case Else
                    ' Single-branch version: every balance lookup and subquery is also restricted
                    ' to mBranchCode, and the balance is read as one row's value rather than a
                    ' sum. Branch 9999 is not excluded here.
                    sMySql.Append(mFields & "((select a1.openingbalance from " & BalanceTemp & " a1 where a1.branchcode=temp.code and a1.trndate=(select min(trndate) from " & BalanceTemp & " where acno=a1.Acno and trndate>='" & sFrDateCondition & "') and a1.branchcode = " & mBranchCode & " and a1.acno=temp.glaccountnumber ),(select " & mFields & "(sum(Openingbalance),0) from branchglpl a1 where a1.acno=temp.glaccountnumber  and a1.branchcode = " & mBranchCode & " and branchcode = temp.code )) opBal, ")
                    sMySql.Append(mFields & "((select a1.closingbalance from " & BalanceTemp & " a1 where a1.branchcode=temp.code and a1.trndate=(select max(trndate) from " & BalanceTemp & " where acno=a1.Acno and trndate<='" & sDate & "') and a1.branchcode = " & mBranchCode & " and a1.acno=temp.glaccountnumber ),(select " & mFields & "(sum(closingbalance),0) from branchglpl a1 where a1.acno=temp.glaccountnumber  and a1.branchcode = " & mBranchCode & " and branchcode = temp.code )) closingBal, ")

                    If toDate <> workingdate Then
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code=C.Code) as notrateOP , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code='USD') USDnotrateOP ,")
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(toDate, False) & "' and  code=C.Code) as notrate , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(toDate, False) & "' and  code='USD') USDnotrate ")
                    Else
                        sMySql.Append(" (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code=C.Code) as notrateOP , (select " & GetIsNullForSQL() & "(NotRate,1) from currencyhistory where applcableratedate ='" & GetDateStringForSQL(fromDate, False) & "' and  code='USD') USDnotrateOP ,")
                        sMySql.Append(" c.notrate , (select notrate from currency where code = 'USD') USDnotrate ")
                    End If

                    ' The combination table is not filtered by branch, so rows for other branches
                    ' still come back. Their balances fall back to 0, and their counts and totals
                    ' stay empty, because every joined subquery keeps only mBranchCode.
                    sMySql.Append(" from (select * from " & tmpQTable & ") temp ")
                    sMySql.Append(" inner join currency c on temp.currencycode = c.code ")
                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as OpenedAc,currencycode  ")
                    sMySql.Append(" from Accounts a where openingdate between '" & sFrDateCondition & "' and '" & sDate & "' and a.branchcode = " & mBranchCode)
                    sMySql.Append(" Group by branchcode,actype,currencycode ")
                    sMySql.Append(" ) OA on OA.Branchcode = temp.code and OA.ACtype = temp.actype and temp.Currencycode = OA.Currencycode   ")
                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as ClosedAc,currencycode from Accounts a  ")

                    sMySql.Append(" where closingdate between '" & sFrDateCondition & "' and '" & sDate & "'  and a.branchcode = " & mBranchCode & " Group by branchcode,actype,currencycode")
                    sMySql.Append(") CA on CA.branchcode=temp.code and CA.ACtype = temp.actype and temp.Currencycode = CA.Currencycode  ")

                    sMySql.Append(" left outer join (Select branchcode,actype," + mFields + "(count(acno),0) as OpenigAcTotal,currencycode from Accounts a  ")
                    sMySql.Append(" where openingdate < '" & sFrDateCondition & "' and (" & mFields & "(Status,0) <> 9 or (" + mFields + "(Status,0)=9 and closingdate >='" & sFrDateCondition & "')) and a.branchcode = " & mBranchCode & " Group by branchcode,actype,currencycode ")
                    sMySql.Append(" ) OAT on OAT.branchcode = temp.code and temp.actype = OAT.ACtype  and temp.Currencycode = OAT.Currencycode  ")
                    sMySql.Append(" left outer join (select  d.BranchCode,d.actype," + mFields + "(sum(d.amount),0) crTotal ")
                    sMySql.Append(" from " & sTrncond & " d where ")
                    sMySql.Append(" d.crdr in (1,2,3) and " & mFields & "(d.status,0)=0  and d.Type > 0 And d.Type < 26 ")
                    sMySql.Append(" and d.authorised=1 and d.trndate between '" & sFrDateCondition & "' and '" & sDate & "' and d.BranchCode = " & mBranchCode & " group by d.BranchCode,d.actype) cr on cr.BranchCode = temp.code and temp.actype = cr.actype ")
                    sMySql.Append(" left outer join ( select  d.BranchCode,d.actype," + mFields + "(sum(d.amount),0) drTotal ")

                    sMySql.Append(" from " & sTrncond & " d where ")
                    sMySql.Append(" d.crdr in (4,5,6) and " & mFields & "(d.status,0)=0  and d.Type > 0 And d.Type < 26 ")
                    sMySql.Append(" and d.authorised=1 and d.trndate between '" & sFrDateCondition & "' and '" & sDate & "' and d.BranchCode = " & mBranchCode & " group by d.BranchCode,d.actype) dr on dr.BranchCode=temp.code and temp.actype = dr.actype ")
                    sMySql.Append(" where " & sType_Shift)
                    sMySql.Append(" order by temp.code,temp.CurrencyCode,temp.actype ")
            End Select
            rsRepDetail = OpenDataTable(sMySql.ToString, "", True)
            ' With no rows, blndata is False and the method returns mReport, which is never
            ' assigned and so is Nothing. The Finally block still drops the scratch tables.
            If rsRepDetail.Rows.Count = 0 Then
                blndata = False
                Return mReport
            End If
            'to set report formula
            If rptReg.GetReport(13457, RptFileTypeEnum.CrystalReport, True) = True Then
                ' GetReport loads layout 13457 into rptReg.m_Report, and the query result becomes
                ' the data source of its first table. Header text objects are then looked up by
                ' name, so renaming them in the layout breaks these lines.
                With rptReg.m_Report.ReportDefinition
                    rptReg.m_Report.Database.Tables(0).SetDataSource(rsRepDetail)
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title shows HOBRANCHCODE when mBranchCode is 0, otherwise the requested
                    ' branch.
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Branch Wise Report For TrnDate between " & fromDate.ToString("dd-MMM-yyyy", usCulture) & " and " & toDate.ToString("dd-MMM-yyyy", usCulture) & " BranchCode : " & IIf(mBranchCode = 0, HOBRANCHCODE, mBranchCode)
                    ' The printed system date and time come from the machine clock, not from
                    ' workingdate.
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date: " & Today.ToString("dd-MMM-yyyy", usCulture) & " Time " & TimeOfDay.ToString("HH:mm")
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    ' FromDate and ToDate receive the SQL-formatted date strings used in the
                    ' query, not the dd-MMM-yyyy display form used in the title.
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("FromDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sFrDateCondition
                    CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("ToDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sDate

                    ' The consolidated layout applies only to all branches with pConsolidate set.
                    ' It replaces the title, suppresses the detail area and groups 1 and 3, and
                    ' shows group 2's footer and group 4's header and footer.
                    If mBranchCode = 0 And pConsolidate = True Then
                        CType(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ("Deposit All Branch Consolidated Report For TrnDate between " & fromDate.ToString("dd-MMM-yyyy", usCulture) & " and " & toDate.ToString("dd-MMM-yyyy", usCulture))

                        .Areas.Item("DetailArea1").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupHeaderArea1").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupFooterArea1").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupHeaderArea2").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupFooterArea2").AreaFormat.EnableSuppress = False
                        .Areas.Item("GroupHeaderArea3").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupFooterArea3").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupHeaderArea4").AreaFormat.EnableSuppress = False
                        .Areas.Item("GroupFooterArea4").AreaFormat.EnableSuppress = False
                    Else
                        ' Otherwise the two consolidation formulas are blanked, and both header
                        ' and footer of groups 2 and 4 are hidden.
                        rptReg.m_Report.DataDefinition.FormulaFields("fAcTypeName").Text = ""
                        rptReg.m_Report.DataDefinition.FormulaFields("ConsolidateBaseType").Text = ""
                        .Areas.Item("GroupHeaderArea4").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupFooterArea4").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupHeaderArea2").AreaFormat.EnableSuppress = True
                        .Areas.Item("GroupFooterArea2").AreaFormat.EnableSuppress = True
                    End If

                End With

            End If
            ' Reached only when the query returned at least one row.
            blndata = True
            Return rptReg.m_Report
        Catch ex As Exception
            ' Any failure in SQL execution or report setup is wrapped by LANVOVEXError with the
            ' procedure and module names and rethrown.
            Throw LANVOVEXError(ex, ProcName, g_modName, True)
        Finally
            ' Runs after every return path and after exceptions, so the scratch tables are dropped
            ' in every case. On Oracle they are ordinary tables and would otherwise remain.
            DropTableExist(tmpDepBrWise, True)
            DropTableExist(BalanceTemp, True)
            DropTableExist(tmpQTable, True)
        End Try
    End Function

End Class
