' Builds the data for a fixed deposit supplementary report covering one transaction date. It
' returns three tables: the main detail table as the result, a sub-report table through dtsub, and
' the active joint holders through dtjoint. Each of the two report tables comes from one SQL
' string assembled in a StringBuilder and run through OpenDataTable. Each string is a UNION ALL of
' transaction rows joined to depositmaster and AccountType, per-agent collection totals, and
' VoucherTakenFrom 201 entries. The working date fetched first decides which transaction table is
' read and is the reference date in every interest CASE expression. When getBankNature() returns
' 10, a separate SQL Server-style set with a fourth excess-interest part is used; otherwise each
' part is written in Oracle or SQL Server form according to DBType.
Imports System.Transactions

Imports System.Data.OracleClient
Imports System.data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Data

Partial Public Class ClsReport1
    Inherits clsCommon


    '------------------------------------------------
    ' Fixed Deposit Suppliment Report
    '------------------------------------------------


    ''' <summary>
    ''' Fixed deposit supplementary report
    ''' 1> Supplimentary Report by passing - Debit = 1, Credit = 2
    ''' 2> Both sides, also used for day end printing = 3
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetFDSuppleBothSide(ByRef dtsub As DataTable,
                                             pDate As Date,
                                             pCrDr As eSupplimentryOpt,
                                             PgBrk As Short,
                                             Optional ByVal pBrCode As Object = Nothing,
                                             Optional pCurrencyCode As String = "",
                                             Optional ByVal mFromType As Integer = 0,
                                             Optional ByVal mTotype As Integer = 0,
                                             Optional ByVal mSelAcType As String = "",
                                             Optional ByRef dtjoint As DataTable = Nothing,
                                             Optional ByVal pForDayBegin As Boolean = False) As DataTable

        ' Debit/credit filter fragment spliced between mSelFilters and the next condition. Every
        ' value it is given ends in "and", so the text appended after it must begin with a bare
        ' condition and not with its own "and".
        Dim pCrDr_String As String
        ' Holds the main report rows until they are handed back as the function result.
        Dim TrnTableBothSide As DataTable
        ' Working date of the given branch, or of GetWorkingDate(9999) when none is given. It
        ' picks the transaction table and is written into every CASE that compares deposit,
        ' renewal, maturity or overdue dates.
        Dim mOpenDate As Date
        ' Main report query text. It is emptied with Length = 0 right after it runs and again in
        ' the Finally block.
        Dim mQry = New Text.StringBuilder()
        ' Sub-report query text. After that query runs, the same builder is cleared and reused for
        ' the joint-names query.
        Dim mSubQry = New Text.StringBuilder()

        ' Branch filter fragment. When empty, every query covers all branches; otherwise it starts
        ' with " and" so it can follow any complete condition.
        Dim mSelFilters As String

        ' Any failure inside, such as a pBrCode value that CLng cannot convert or an exception
        ' raised while running a query, goes to the Catch block and is rethrown through
        ' LANVOVEXError.
        Try
            ' Replaces the caller's dtsub at once, so a table from an earlier call is not left in
            ' place if an exception occurs before the sub-report query is run.
            dtsub = New DataTable
            ' With a branch code, that branch's own working date is used. Without one, the 9999
            ' argument is passed instead and the branch filters further down are left out.
            If Not IsNothing(pBrCode) Then
                mOpenDate = GetWorkingDate(pBrCode)
            Else
                mOpenDate = GetWorkingDate(9999)
            End If
            If IsDBNull(mOpenDate) Then Exit Function

            ' With pBrCode = 12 the fragment becomes " and d.BranchCode = 12". The same text is
            ' also appended inside the agent subqueries, where d is depositmaster joined on
            ' branchcode to the transaction alias t, so the effect is the same branch limit.
            If IsNothing(pBrCode) Then
                mSelFilters = ""
            Else
                mSelFilters = " and d.BranchCode = " & CLng(pBrCode)
            End If

            ' Name of the transaction table read by every part of every query, including the
            ' correlated NewInterest subqueries, so all parts see the same day's data.
            Dim strTable As String
            ' The live DailyTransactions table is read only when pDate equals the working date.
            ' For example, with a working date of the 15th, pDate of the 15th reads
            ' DailyTransactions, while pDate of the 10th reads the table named by
            ' GetTrnMonthTableName(pDate, True).
            If pDate <> mOpenDate Then
                strTable = GetTrnMonthTableName(pDate, True)
            Else
                strTable = "DailyTransactions"
            End If

            ' The fragment lands between mSelFilters and the next condition. With Debit and branch
            ' 12 the WHERE text reads "... d.authorised=1 and d.BranchCode = 12 and d.crdr between
            ' 4 and 6 and d.Amount <> dm.excessinterest ...". It is used in the first, fourth and
            ' agent parts but not in the VoucherTakenFrom 201 part.
            If pCrDr = eSupplimentryOpt.Debit Then
                ' Debit keeps crdr 4 to 6, the values that the DCash, DClg and DTrn columns split
                ' into cash, clearing and transfer amounts.
                pCrDr_String = " and d.crdr between 4 and 6 and"
            ElseIf pCrDr = eSupplimentryOpt.Credit Then
                ' Credit keeps crdr 1 to 3, the values split by CCash, CClg and CTrn. This
                ' fragment names crdr without the d. prefix used in the Debit one.
                pCrDr_String = " and crdr between 1 and 3 and"
            ElseIf pCrDr = eSupplimentryOpt.Both Then
                ' Both adds only " and ", so no crdr limit applies while the following condition
                ' still joins the WHERE clause correctly.
                pCrDr_String = " and "
            End If

            '21-08-2010-->change for Prematureclosings of amount-module, some cases problem occured due to joining.
            '5-Sep-2010-->ProvisionBalance handled separately
            If getBankNature() = 10 Then
                ' First part of the main query: authorised, status 0, non-zero transactions of the
                ' selected types on pDate, left-joined to their deposit. mSelAcType is pasted
                ' straight after "in", so it must be a parenthesised list such as "(3,4)".
                ' EnticipatedInterest takes the first WHEN that matches. For example, deposit
                ' 10000, interest 800, interest paid 300, closing 11000, anticipated 0, indicator
                ' 2 and no date equal to the working date reach the fifth WHEN: 11000 - (10000 +
                ' 800 - 300) = 500, and ExcessInterest 50 leaves 450.
                mQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                            " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                                            " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                            " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                                            " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                            " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 then dm.closingamount - (dm.depositamount + dm.interestamount-dm.interestpaid) " &
                                            " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                            " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or datediff(d,maturitydate,closingdate)>=1) then 0 " &
                                            " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                            " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount - dm.depositamount " &
                                            " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount and enticipatedinterest <> 0 and interestindicator = 2 then 0 " &
                                            " when dm.overduedate is not null and maturitydate <> overduedate and  dm.overduedate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0  " &
                                            " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                                            " case when overduedate is not null then 0 else dm.excessinterest end  as excessinterest ,dm.AccumulateInterest,dm.InterestIndicator,d.auto,d.acno,d.acno as acn,d.AcType as AccountType," &
                                            CInt(PgBrk) & " as newpage , " &
                                            "Name = (select name from Accounts A Where A.acno = d.acno), " &
                                            "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " &
                                            "case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                                            " dm.DepositAmount,dm.InterestRate,dm.DepositDate,dm.MaturityDate as MaturityDate,dm.Status,dm.YearlyTax,isnull(dm.PeriodMonth,0) as PeriodMonth , isnull(dm.PeriodDays,0) as PeriodDays, " &
                                            " T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber, " &
                                            "(select alphacode from users where code = d.operator) as Opr, " &
                                            "(select alphacode from users where code = d.supervisor) as SPR, " &
                                            "DCash=case when crdr=4 then amount else 0 end, " &
                                            "DClg=case when crdr=5 then amount else 0 end,DTrn=case when crdr=6 then amount else 0 end, " &
                                            "CCash=case when crdr=1 then amount else 0 end,CClg=case when crdr=2 then amount else 0 end, " &
                                            "CTrn=case when crdr=3 then amount else 0 end,d.depositnumber,t.basetype,d.vouchertakenfrom,dm.overduedate, " &
                                            "case when ((interestindicator = 1 and dm.prematureamount <> 0) or (depositdate = provisiondate and interestindicator=2 and dm.status=9 and prematureamount <> 0)) then " &
                                            "(Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 ) " &
                                            " else 0 end as newinterest  From " & strTable & " D " &
                                            " left outer join depositmaster dm on dm.acno = d.acno And dm.depositnumber = d.depositnumber " &
                                            " left outer join AccountType T on d.AcType=t.code Where d.amount<>0 " &
                                            " and d.AcType in " & mSelAcType & " and d.Status=0  AND ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                                            " and d.authorised=1 " & mSelFilters & pCrDr_String &
                                            " d.Amount <> dm.excessinterest and d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                            " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type < 21 " &
                                            " and (d.vouchertype <> " & 1 & " or (d.crdr = 1 and d.vouchertype = " & 1 & " ))  ")

                ' The agent collection part is added only for Both or Credit, because it yields
                ' credit rows only: its source rows have CrDr < 4 and it reports them as crdr 3.
                If (pCrDr = eSupplimentryOpt.Both) Or (pCrDr = eSupplimentryOpt.Credit) Then
                    ' Sums vouchertype 91 credits on pDate per branch and agent into one row. The
                    ' row is booked to the agent's collectionaccount from dailyagent, takes its
                    ' name from accounts, and carries the total in both Amount and CTrn; Auto is
                    ' the group's largest auto. For example, three credits of 200, 300 and 500
                    ' give one row of 1000. The first part drops vouchertype 91 credits, so each
                    ' such credit appears once, here.
                    mQry.Append("Union All select 0.00 as EnticipatedInterest ,0.00 as ExcessInterest, 0.00 as AccumulateInterest, 0 as InterestIndicator ," &
                            " a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                            "(select top 1 code from accounttype where schemenature = 'D') as AcType, " & CInt(PgBrk) & " as newpage," &
                            "s.name as Name, '' as receiptnumber, " &
                            " 0 as InterestAmount,0 as DepositAmount,0 as InterestRate,0 as status , '' as DepositDate,'' as MaturityDate,0 as YearlyTax,0 as PeriodMonth,0 as PeriodDays," &
                            " (select top 1 alphacode from accounttype where schemenature = 'D') as alphacode, (select top 1 AccountName from accounttype where schemenature = 'D') as accountName, 3 as Crdr, " &
                            " a.amount, 0 as Chequenumber, '' as opr, '' as SPR, 0 as dcash, 0 as dclg, 0 as drtn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber," &
                            " (select top 1 basetype from accounttype where schemenature = 'D') as basetype, 0 as vouchertakenfrom,null as Overduedate, 0 as newinterest From (" &
                            " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                            " count(*) as tvch from " & strTable & " t, depositmaster d where " &
                            " t.branchcode = d.branchcode and t.acno = d.acno and t.depositnumber = d.depositnumber and" &
                            " t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                            " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                            " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'and t.actype in (select code from accounttype where schemenature = 'D') group by d.branchcode, d.agent" &
                            " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")

                End If
                ' The union part after the common query accommodates CD changes created
                ' through interest transfer as fixed deposit (Fixdeposit Suppl)
                mQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                            " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0  " &
                            " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount  " &
                            " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                            " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount and dm.enticipatedinterest =  0 then dm.closingamount - dm.depositamount " &
                            " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount and dm.enticipatedinterest =  0 then dm.closingamount - dm.depositamount " &
                            " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount and interestindicator = 2 then dm.closingamount  " &
                            " else dm.EnticipatedInterest end   )  as EnticipatedInterest ,0.00 as ExcessInterest, dm.AccumulateInterest, dm.InterestIndicator ," &
                            " d.auto, d.Acno,d.Acno as acn, d.actype as AcType, 0 as newpage,Name = (select name from Accounts A Where A.acno = d.acno)," &
                            " case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber," &
                            " case when closingdate < Maturitydate and prematureamount >accumulateinterest  then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                            " dm.DepositAmount,dm.InterestRate,dm.DepositDate, " &
                            " dm.MaturityDate as MaturityDate,11 as status ,dm.YearlyTax,isnull(dm.PeriodMonth,0) as PeriodMonth , isnull(dm.PeriodDays,0) as PeriodDays, " &
                            " T.alphacode,T.accountname,d.crdr,")

                ' For day-begin runs, the Amount of these VoucherTakenFrom 201 rows is kept only
                ' when the deposit's interestindicator is 1 and shown as 0 otherwise. The CCash to
                ' CTrn columns appended next are not affected by this flag.
                If pForDayBegin Then
                    mQry.Append(" case when dm.interestindicator = 1 then  d.Amount else 0 end as Amount,")
                Else
                    mQry.Append(" d.amount,")
                End If

                ' The third part selects crdr 3 entries with VoucherTakenFrom 201 whose operator
                ' and supervisor are the same user. It ignores pCrDr, so these rows also appear in
                ' a Debit report. It has no type range or vouchertype filter, reports status as 11
                ' in place of the deposit's status, sets newpage to 0, and its ExcessInterest is
                ' always 0.
                mQry.Append(" d.ChequeNumber, " &
                            " (select alphacode from users where code = d.operator) as Opr, " &
                            " (select alphacode from users where code = d.supervisor) as SPR, " &
                            " DCash=case when crdr=4 then amount else 0 end, " &
                            " DClg=case when crdr=5 then amount else 0 end, " &
                            " DTrn=case when crdr=6 then amount else 0 end, " &
                            " CCash=case when crdr=1 then amount else 0 end, " &
                            " CClg=case when crdr=2 then amount else 0 end," &
                            " CTrn=case when crdr=3 then amount else 0 end," &
                            " d.depositnumber, t.basetype, d.vouchertakenfrom,dm.overduedate, 0 as newinterest " &
                            " From  " & strTable & " D " &
                            " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                            " left outer join AccountType T on d.AcType=t.code" &
                            " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                            " and d.Status=0  " &
                            " and d.authorised=1 " & mSelFilters &
                            "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                            "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")

                ' Ignore deposits made on the same day as a premature closure back entry
                If pForDayBegin Then
                    ' Because this test reads dm, it also drops VoucherTakenFrom 201 rows that
                    ' have no depositmaster match: a NULL interestindicator satisfies neither
                    ' alternative.
                    mQry.Append(" and (dm.interestindicator = 1  or (dm.interestindicator = 2   and  dm.status <> 9)) ")
                End If

                ' Fourth part, built only for bank nature 10. It selects debit type 26 entries
                ' from VoucherTakenFrom 71 whose amount equals the deposit's excessinterest, on
                ' deposits closed on pDate but not on their maturity date and having an
                ' overduedate. These rows show Amount 0 and EnticipatedInterest 0 but the real
                ' excessinterest. The first part shows ExcessInterest as 0 whenever overduedate is
                ' set, so for such deposits the excess figure reaches the report through this
                ' part.
                mQry.Append("Union All Select Distinct 0 as  EnticipatedInterest ,  dm.excessinterest ,dm.AccumulateInterest," &
                            "dm.InterestIndicator,d.auto,d.acno,d.acno as acn,d.AcType as AccountType," & CInt(PgBrk) & " as newpage , " &
                            "Name = (select name from Accounts A Where A.acno = d.acno), " &
                            "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " &
                            "case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                            " dm.DepositAmount,dm.InterestRate,dm.DepositDate,dm.MaturityDate as MaturityDate,dm.Status,dm.YearlyTax,isnull(dm.PeriodMonth,0) as PeriodMonth , isnull(dm.PeriodDays,0) as PeriodDays, " &
                            "T.alphacode,T.accountname,d.crdr,0 as Amount,d.ChequeNumber, " &
                            "(select alphacode from users where code = d.operator) as Opr, " &
                            "(select alphacode from users where code = d.supervisor) as SPR, " &
                            "DCash=case when crdr=4 then amount else 0 end, " &
                            "DClg=case when crdr=5 then amount else 0 end,DTrn=case when crdr=6 then amount else 0 end, " &
                            "CCash=case when crdr=1 then amount else 0 end,CClg=case when crdr=2 then amount else 0 end, " &
                            "CTrn=case when crdr=3 then amount else 0 end,d.depositnumber,t.basetype,d.vouchertakenfrom,dm.overduedate, 0 as newinterest " &
                            "From " & strTable & " D " &
                            " left outer join depositmaster dm on dm.acno = d.acno And dm.depositnumber = d.depositnumber" &
                            " left outer join AccountType T on d.AcType=t.code Where d.amount<>0 " &
                            " and d.AcType in " & mSelAcType & " and d.Status=0  AND ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                            " and d.authorised=1 " & mSelFilters & pCrDr_String &
                            " d.Amount = dm.excessinterest and d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                            " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type = 26 and d.vouchertakenfrom = 71 and d.crdr >3 " &
                            " and dm.maturitydate <> dm.closingdate and  dm.closingdate =d.trndate " &
                            " and overduedate is not null ")


                ' One ORDER BY after the last part sorts the whole UNION ALL result, so rows of
                ' one scheme and account stay together whichever part produced them. Parts are
                ' matched by position and take their column names from the first part, so any
                ' column added must go in the same position in every part. receiptnumber is filled
                ' only for basetype 6 and is blank otherwise.
                mQry.Append(" order by t.basetype,d.AcType,d.acno,receiptnumber")
                ' The result includes the first part's newinterest: the sum of status 0, type 26,
                ' crdr 3 rows in strTable for the same deposit, computed only for the premature
                ' cases tested there. When the deposit has no such rows the SUM yields NULL, not
                ' 0.
                TrnTableBothSide = OpenDataTable(mQry.ToString, "", True)
                mQry.Length = 0

                'SubReport query

                mSubQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "' " &
                               " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                               " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                               " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                               " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                               " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 then dm.closingamount - (dm.depositamount + dm.interestamount-dm.interestpaid) " &
                               " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                               " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or datediff(d,maturitydate,closingdate)>=1) then 0 " &
                               " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                               " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount and overduedate is not null then dm.closingamount  " &
                               " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount and enticipatedinterest <> 0 and interestindicator = 2 then 0 " &
                               " when dm.overduedate is not null and maturitydate <> overduedate and  dm.overduedate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0  " &
                               " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                               " d.auto,d.acno,d.acno as acn,d.AcType as AccountType," &
                               " case when overduedate is not null then 0 else dm.excessinterest end  as excessinterest ,dm.InterestAmount," &
                               " dm.status,T.alphacode,T.accountname,d.crdr,d.Amount,DCash=case when crdr=4 then amount else 0 end," &
                               " DClg=case when crdr=5 then amount else 0 end, DTrn=case when crdr=6 then amount else 0 end," &
                               "  CCash=case when crdr=1 then amount else 0 end," &
                               " CClg=case when crdr=2 then amount else 0 end," &
                               " CTrn=case when crdr=3 then amount else 0 end," &
                               " d.depositnumber,dm.overduedate, " &
                               " case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                               " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                               " else 0 end as NewInterest " &
                               " From " & strTable & " D " &
                               " left outer join depositmaster dm on dm.acno = d.acno And dm.depositnumber = d.depositnumber" &
                               " left outer join AccountType T on d.AcType=t.code" &
                               " Where d.amount<>0 and d.AcType in " & mSelAcType & " and d.Status=0  AND ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                               " and d.authorised=1 " & mSelFilters & pCrDr_String &
                               " d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                               " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type<21  " &
                               " and (d.vouchertype <> " & 1 & " or (d.crdr < 4 and d.vouchertype = " & 1 & " )) " &
                               " ")

                ' The sub-report's first part, built just above, returns fewer columns than the
                ' main first part: no name, receipt, dates, rates or user codes. It keeps
                ' vouchertype 1 rows for any crdr from 1 to 3, where the main query keeps only
                ' crdr 1. It has no d.Amount <> dm.excessinterest test, and it fills NewInterest
                ' only for interestindicator 2 with a non-zero premature amount.
                If (pCrDr = eSupplimentryOpt.Both) Or (pCrDr = eSupplimentryOpt.Credit) Then
                    ' Same per-agent aggregation as in the main query, laid out in the
                    ' sub-report's column order: EnticipatedInterest, auto, Acno, acn,
                    ' AccountType, ExcessInterest, InterestAmount, status and then the amount
                    ' columns.
                    mSubQry.Append(" Union All  select 0.00 as EnticipatedInterest, a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                                   " (select top 1 code from accounttype where schemenature = 'D') as AccountType," &
                                   "0 as ExcessInterest," &
                                   " 0 as InterestAmount,0 as status , (select top 1 alphacode from accounttype where schemenature = 'D') as alphacode, " &
                                   " (select top 1 AccountName from accounttype where schemenature = 'D') as accountName, 3 as Crdr, a.amount, " &
                                   " 0 as dcash, 0 as dclg, 0 as dtrn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber,null as Overduedate, 0 as NewInterest From (" &
                                   " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                                   " count(*) as tvch" &
                                   " from " & strTable & " t, depositmaster d" & " Where" &
                                   " t.branchcode = d.branchcode And t.acno = d.acno And t.depositnumber = d.depositnumber " &
                                   " And t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                                   " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                                   " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "' and t.actype in (select code from accounttype where schemenature = 'D')" &
                                   " group by d.branchcode, d.agent" &
                                   " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")

                End If


                ' Sub-report form of the VoucherTakenFrom 201 part. Its CASE gives 0 for a deposit
                ' made or renewed on the working date, otherwise any non-zero premature amount,
                ' otherwise EnticipatedInterest. It has no pForDayBegin handling. Unlike the main
                ' third part, it computes NewInterest for interestindicator 2 deposits that have a
                ' premature amount.
                mSubQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "' " &
                               " then  0  when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then  0  " &
                               " when isnull(dm.Prematureamount,0) <>0 then dm.prematureamount else dm.EnticipatedInterest end ) as EnticipatedInterest ," &
                               "d.auto, d.Acno,d.Acno as acn, d.actype as AccountType,  0.00 as ExcessInterest, " &
                               " case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount,11 as status , " &
                               " T.alphacode,T.accountname,d.crdr,d.Amount, " &
                               " DCash=case when crdr=4 then amount else 0 end, " &
                               " DClg=case when crdr=5 then amount else 0 end, " &
                               " DTrn=case when crdr=6 then amount else 0 end, " &
                               " CCash=case when crdr=1 then amount else 0 end, " &
                               " CClg=case when crdr=2 then amount else 0 end, " &
                               " CTrn=case when crdr=3 then amount else 0 end, " &
                               " d.depositnumber,dm.overduedate, case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                               " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                               " else 0 end as NewInterest " &
                               " From  " & strTable & " D " &
                               " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                               " left outer join AccountType T on d.AcType=t.code" &
                               " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                               "  and d.Status=0  " &
                               " and d.authorised=1 " & mSelFilters &
                               "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                               "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")

                ' Sub-report copy of the fourth part. It selects the same excess-interest debits
                ' as the main query, with Amount 0 and dm.excessinterest carried in the
                ' ExcessInterest position.
                mSubQry.Append(" union all Select Distinct 0 as EnticipatedInterest ,   d.auto,d.acno,d.acno as acn,d.AcType as AccountType, " &
                               " dm.excessinterest,dm.InterestAmount, dm.status,T.alphacode,T.accountname,d.crdr,0 as Amount," &
                               " DCash=case when crdr=4 then amount else 0 end, " &
                               " DClg=case when crdr=5 then amount else 0 end," &
                               "  DTrn=case when crdr=6 then amount else 0 end," &
                               " CCash=case when crdr=1 then amount else 0 end," &
                               " CClg=case when crdr=2 then amount else 0 end," &
                               " CTrn=case when crdr=3 then amount else 0 end," &
                               " d.depositnumber,dm.overduedate, " &
                               " 0 as NewInterest From " & strTable & " D " &
                               " left outer join depositmaster dm on dm.acno = d.acno And dm.depositnumber = d.depositnumber" &
                               " left outer join AccountType T on d.AcType=t.code Where d.amount<>0 and d.AcType in " & mSelAcType &
                               " and d.Status=0  AND ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                               " and d.authorised=1 " & mSelFilters & pCrDr_String &
                               " d.Amount = dm.excessinterest and d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                               " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type = 26 and d.vouchertakenfrom = 71 and d.crdr >3 " &
                               "  and dm.maturitydate <> dm.closingdate and  dm.closingdate =d.trndate and overduedate is not null  ")

                dtsub = New DataTable

                ' Sorts the sub-report by account type, account and voucher auto, so each
                ' deposit's vouchers appear in auto order within its account.
                mSubQry.Append(" order by d.AcType,d.acno,d.auto")

                ' The sub-report table reaches the caller through the ByRef dtsub argument.
                dtsub = OpenDataTable(mSubQry.ToString, "", True)
                ' The builder must be emptied here; otherwise the joint-names query would be
                ' appended to the sub-report SQL.
                mSubQry.Length = 0

                ' Lists joint holders whose status is not 9 (a NULL status counts as 0 and is
                ' kept), limited to pBrCode when one is given. The list is not narrowed to the
                ' accounts in the report, and it reaches the caller through the ByRef dtjoint.
                mSubQry.Append(" Select AcNo,Name,CustNo,BirthDate from JointNames where isnull(status,0)<>9" & If(IsNothing(pBrCode), "", " and BranchCode = " & CLng(pBrCode)))
                dtjoint = OpenDataTable(mSubQry.ToString, "", True)

                ' Assigning through the function name keeps the result intact when the Finally
                ' block later sets TrnTableBothSide to Nothing.
                GetFDSuppleBothSide = TrnTableBothSide

            Else

                ' For every other bank nature the report is built without the fourth
                ' excess-interest part. Each fragment is written in two dialects chosen by DBType:
                ' Oracle uses nvl, date subtraction for day counts, ROWNUM and "expr as alias";
                ' SQL Server uses isnull, datediff, TOP 1 and "alias = expr".
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' In the Oracle first part, the CASE has no WHEN that subtracts InterestPaid,
                    ' and ExcessInterest is reported unchanged even when overduedate is set. With
                    ' the earlier figures (deposit 10000, interest 800, paid 300, closing 11000,
                    ' anticipated 0, indicator 2), the fifth WHEN here is the indicator 2 test, so
                    ' the result is 11000 - 10000 = 1000, then 950 after excess interest 50. An
                    ' empty receipt number is NULL.
                    mQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                                " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                " when interestindicator = 1 and nvl(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                                " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                " when interestindicator = 2 and nvl(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or closingdate - maturitydate >=1) then 0 " &
                                " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and nvl(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and NVL(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount - dm.depositamount  " &
                                " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                                " dm.excessinterest ,dm.AccumulateInterest,dm.InterestIndicator,d.auto,d.acno,d.acno as acn,d.AcType as AccountType," &
                                CInt(PgBrk) & " as newpage , (select name from Accounts A Where A.acno = d.acno) as Name , " &
                                "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else NULL end as receiptnumber, " &
                                "case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                                " dm.DepositAmount,dm.InterestRate,dm.DepositDate,dm.MaturityDate as MaturityDate,dm.Status,dm.YearlyTax,nvl(dm.PeriodMonth,0) as PeriodMonth , nvl(dm.PeriodDays,0) as PeriodDays, " &
                                " T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber, " &
                                "(select alphacode from users where code = d.operator) as Opr, " &
                                "(select alphacode from users where code = d.supervisor) as SPR, " &
                                "case when crdr=4 then amount else 0 end as DCash, " &
                                "case when crdr=5 then amount else 0 end as DClg,case when crdr=6 then amount else 0 end as DTrn, " &
                                "case when crdr=1 then amount else 0 end as CCash,case when crdr=2 then amount else 0 end as CClg, " &
                                "case when crdr=3 then amount else 0 end as CTrn,d.depositnumber,t.basetype,d.vouchertakenfrom,dm.overduedate, " &
                                "case when ((interestindicator = 1 and dm.prematureamount <> 0) or (depositdate = provisiondate and interestindicator=2 and dm.status=9 and prematureamount <> 0)) then " &
                                "(Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 ) " &
                                " else 0 end as newinterest  From " & strTable & " D " &
                                " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber " &
                                " left outer join AccountType T on d.AcType=t.code Where d.amount<>0 " &
                                " and d.AcType in " & mSelAcType & " and d.Status=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                                " and d.authorised=1 " & mSelFilters & pCrDr_String &
                                " d.Amount <> dm.excessinterest and d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type < 21 " &
                                " and (d.vouchertype <> " & 1 & " or (d.crdr = 1 and d.vouchertype = " & 1 & " )) ")
                Else
                    ' The SQL Server first part matches the bank-10 first part up to the
                    ' maturity-day WHEN and then falls to the ELSE; it also returns ExcessInterest
                    ' unchanged. The earlier figures still reach the InterestPaid WHEN here,
                    ' giving 500 before excess interest.
                    mQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                                " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                                " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 then dm.closingamount - (dm.depositamount + dm.interestamount-dm.interestpaid) " &
                                " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or datediff(d,maturitydate,closingdate)>=1) then 0 " &
                                " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount - dm.depositamount " &
                                " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                                " dm.excessinterest ,dm.AccumulateInterest,dm.InterestIndicator,d.auto,d.acno,d.acno as acn,d.AcType as AccountType," &
                                CInt(PgBrk) & " as newpage , " &
                                "Name = (select name from Accounts A Where A.acno = d.acno), " &
                                "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " &
                                "case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                                " dm.DepositAmount,dm.InterestRate,dm.DepositDate,dm.MaturityDate as MaturityDate,dm.Status,dm.YearlyTax,isnull(dm.PeriodMonth,0) as PeriodMonth , isnull(dm.PeriodDays,0) as PeriodDays, " &
                                " T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber, " &
                                "(select alphacode from users where code = d.operator) as Opr, " &
                                "(select alphacode from users where code = d.supervisor) as SPR, " &
                                "DCash=case when crdr=4 then amount else 0 end, " &
                                "DClg=case when crdr=5 then amount else 0 end,DTrn=case when crdr=6 then amount else 0 end, " &
                                "CCash=case when crdr=1 then amount else 0 end,CClg=case when crdr=2 then amount else 0 end, " &
                                "CTrn=case when crdr=3 then amount else 0 end,d.depositnumber,t.basetype,d.vouchertakenfrom,dm.overduedate, " &
                                "case when ((interestindicator = 1 and dm.prematureamount <> 0) or (depositdate = provisiondate and interestindicator=2 and dm.status=9 and prematureamount <> 0)) then " &
                                "(Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 ) " &
                                " else 0 end as newinterest  From " & strTable & " D " &
                                " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber " &
                                " left outer join AccountType T on d.AcType=t.code Where d.amount<>0 " &
                                " and d.AcType in " & mSelAcType & " and d.Status=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                                " and d.authorised=1 " & mSelFilters & pCrDr_String &
                                " d.Amount <> dm.excessinterest and d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type < 21 " &
                                " and (d.vouchertype <> " & 1 & " or (d.crdr = 1 and d.vouchertype = " & 1 & " ))  ")
                End If

                ' Agent totals are added only for Both or Credit, written in the dialect of the
                ' current database.
                If (pCrDr = eSupplimentryOpt.Both) Or (pCrDr = eSupplimentryOpt.Credit) Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' The Oracle version fetches the schemenature 'D' account type columns
                        ' through ROWNUM <= 1 subqueries. It uses NULL for the receipt, date, user
                        ' and status columns, where the SQL Server version uses '' or 0.
                        mQry.Append(" Union All select 0.00 as EnticipatedInterest ,0.00 as ExcessInterest, 0.00 as AccumulateInterest, 0 as InterestIndicator ," &
                                " a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                                " (Select * From (select code from accounttype where schemenature = 'D') a where RowNum <=1) as AcType, " & CInt(PgBrk) & " as newpage," &
                                "s.name as Name, NULL as receiptnumber, " &
                                " 0 as InterestAmount,0 as DepositAmount,0 as InterestRate, NULL as DepositDate,NULL as MaturityDate,NULL as status ,0 as YearlyTax,0 as PeriodMonth,0 as PeriodDays," &
                                " (Select * From (select alphacode from accounttype where schemenature = 'D') a where Rownum <=1) as alphacode, " &
                                " (Select * From (select AccountName from accounttype where schemenature = 'D') a where rownum <=1) as accountName, 3 as Crdr, " &
                                " a.amount, 0 as Chequenumber, NULL as opr, NULL as SPR, 0 as dcash, 0 as dclg, 0 as drtn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber," &
                                " (Select * From (select basetype from accounttype where schemenature = 'D') a where Rownum <=1) as basetype, 0 as vouchertakenfrom,null as Overduedate, 0 as newinterest " &
                                " From (" &
                                " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                                " count(*) as tvch from " & strTable & " t, depositmaster d where " &
                                " t.branchcode = d.branchcode and t.acno = d.acno and t.depositnumber = d.depositnumber and" &
                                " t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                                " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                                " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'and t.actype in (select code from accounttype where schemenature = 'D') group by d.branchcode, d.agent" &
                                " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")
                    Else
                        ' Placeholder columns keep the first part's column count: zeros for
                        ' amounts, rates and the cash and clearing columns, with the whole agent
                        ' total in the CTrn position.
                        mQry.Append("Union All select 0.00 as EnticipatedInterest ,0.00 as ExcessInterest, 0.00 as AccumulateInterest, 0 as InterestIndicator ," &
                                " a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                                "(select top 1 code from accounttype where schemenature = 'D') as AcType, " & CInt(PgBrk) & " as newpage," &
                                "s.name as Name, '' as receiptnumber, " &
                                " 0 as InterestAmount,0 as DepositAmount,0 as InterestRate, '' as DepositDate,'' as MaturityDate,0 as status ,0 as YearlyTax,0 as PeriodMonth,0 as PeriodDays," &
                                " (select top 1 alphacode from accounttype where schemenature = 'D') as alphacode, (select top 1 AccountName from accounttype where schemenature = 'D') as accountName, 3 as Crdr, " &
                                " a.amount, 0 as Chequenumber, '' as opr, '' as SPR, 0 as dcash, 0 as dclg, 0 as drtn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber," &
                                " (select top 1 basetype from accounttype where schemenature = 'D') as basetype, 0 as vouchertakenfrom,null as Overduedate, 0 as newinterest " &
                                " From (" &
                                " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                                " count(*) as tvch from " & strTable & " t, depositmaster d where " &
                                " t.branchcode = d.branchcode and t.acno = d.acno and t.depositnumber = d.depositnumber and" &
                                " t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                                " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                                " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'and t.actype in (select code from accounttype where schemenature = 'D') group by d.branchcode, d.agent" &
                                " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")
                    End If
                End If

                ' In both dialects of this third part, the RenewalDate WHEN comes after the
                ' premature and closing-amount WHENs. For example, a deposit renewed on the
                ' working date with interestindicator 1 and a premature amount of 250 gets 250
                ' here, where the first part would give 0.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0  " &
                                " when interestindicator = 1 and nvl(dm.Prematureamount,0) <>0 then dm.prematureamount  " &
                                " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                " when interestindicator = 2 and nvl(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and nvl(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or closingdate - maturitydate >=1) then 0 " &
                                " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and NVL(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount  " &
                                " else dm.EnticipatedInterest end   )  as EnticipatedInterest ,0.00 as ExcessInterest, dm.AccumulateInterest, dm.InterestIndicator ," &
                                " d.auto, d.Acno,d.Acno as acn, d.actype as AcType, 0 as newpage,(select name from Accounts A Where A.acno = d.acno) as Name, " &
                                " case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else NULL end as receiptnumber, " &
                                " case when closingdate < Maturitydate and prematureamount >accumulateinterest  then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                                " dm.DepositAmount,dm.InterestRate,dm.DepositDate, " &
                                " dm.MaturityDate as MaturityDate,11 as status ,dm.YearlyTax,nvl(dm.PeriodMonth,0) as PeriodMonth , nvl(dm.PeriodDays,0) as PeriodDays, " &
                                " T.alphacode,T.accountname,d.crdr,")

                    ' Same day-begin amount rule as in the bank-10 branch, written into the Oracle
                    ' text.
                    If pForDayBegin Then
                        mQry.Append(" case when dm.interestindicator = 1 then  d.Amount else 0 end as Amount,")
                    Else
                        mQry.Append(" d.amount,")
                    End If

                    mQry.Append(" d.ChequeNumber, " &
                                " (select alphacode from users where code = d.operator) as Opr, " &
                                " (select alphacode from users where code = d.supervisor) as SPR, " &
                                " case when crdr=4 then amount else 0 end as DCash, " &
                                " case when crdr=5 then amount else 0 end as DClg, " &
                                " case when crdr=6 then amount else 0 end as DTrn, " &
                                " case when crdr=1 then amount else 0 end as CCash, " &
                                " case when crdr=2 then amount else 0 end as CClg," &
                                " case when crdr=3 then amount else 0 end as CTrn," &
                                " d.depositnumber, t.basetype, d.vouchertakenfrom,dm.overduedate, 0 as newinterest " &
                                " From  " & strTable & " D " &
                                " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                " left outer join AccountType T on d.AcType=t.code" &
                                " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                                " and d.Status=0  " &
                                " and d.authorised=1 " & mSelFilters &
                                "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")

                    ' Oracle copy of the day-begin filter. It continues the same WHERE clause, so
                    ' it must be appended after the VoucherTakenFrom condition and before the
                    ' ORDER BY.
                    If pForDayBegin Then
                        mQry.Append(" and (dm.interestindicator = 1  or (dm.interestindicator = 2   and  dm.status <> 9)) ")
                    End If
                Else
                    ' SQL Server copy of the third part. Its CASE has the same WHENs in the same
                    ' order as the Oracle one, with datediff(d, maturitydate, closingdate) >= 1 in
                    ' place of closingdate - maturitydate >= 1.
                    mQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0  " &
                                " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount  " &
                                " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or datediff(d,maturitydate,closingdate)>=1) then 0 " &
                                " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount  " &
                                " else dm.EnticipatedInterest end   )  as EnticipatedInterest ,0.00 as ExcessInterest, dm.AccumulateInterest, dm.InterestIndicator ," &
                                " d.auto, d.Acno,d.Acno as acn, d.actype as AcType, 0 as newpage,Name = (select name from Accounts A Where A.acno = d.acno)," &
                                " case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " &
                                " case when closingdate < Maturitydate and prematureamount >accumulateinterest  then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount, " &
                                " dm.DepositAmount,dm.InterestRate,dm.DepositDate, " &
                                " dm.MaturityDate as MaturityDate,11 as status ,dm.YearlyTax,isnull(dm.PeriodMonth,0) as PeriodMonth , isnull(dm.PeriodDays,0) as PeriodDays, " &
                                " T.alphacode,T.accountname,d.crdr,")

                    ' Day-begin amount rule for the SQL Server text, as in the other branches.
                    If pForDayBegin Then
                        mQry.Append(" case when dm.interestindicator = 1 then  d.Amount else 0 end as Amount,")
                    Else
                        mQry.Append(" d.amount,")
                    End If

                    mQry.Append(" d.ChequeNumber, " &
                                " (select alphacode from users where code = d.operator) as Opr, " &
                                " (select alphacode from users where code = d.supervisor) as SPR, " &
                                " DCash=case when crdr=4 then amount else 0 end, " &
                                " DClg=case when crdr=5 then amount else 0 end, " &
                                " DTrn=case when crdr=6 then amount else 0 end, " &
                                " CCash=case when crdr=1 then amount else 0 end, " &
                                " CClg=case when crdr=2 then amount else 0 end," &
                                " CTrn=case when crdr=3 then amount else 0 end," &
                                " d.depositnumber, t.basetype, d.vouchertakenfrom,dm.overduedate, 0 as newinterest " &
                                " From  " & strTable & " D " &
                                " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                " left outer join AccountType T on d.AcType=t.code" &
                                " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                                " and d.Status=0  " &
                                " and d.authorised=1 " & mSelFilters &
                                "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")

                    ' Day-begin filter for the SQL Server text. Like the other copies, it also
                    ' drops rows with no depositmaster match.
                    If pForDayBegin Then
                        mQry.Append(" and (dm.interestindicator = 1  or (dm.interestindicator = 2   and  dm.status <> 9)) ")
                    End If
                End If

                ' The Oracle text sorts by the unqualified result names basetype, acno and
                ' receiptnumber, since ORDER BY after a UNION there refers to output columns. It
                ' leaves out account type, so within a basetype Oracle rows are ordered by account
                ' alone.
                If DBType = DataBaseTypeEnum.Oracle Then mQry.Append(" order by basetype,acno,receiptnumber") Else mQry.Append(" order by t.basetype,d.AcType,d.acno,receiptnumber")

                ' The main table is fetched before the sub-report text is built, so an error in
                ' the main query ends the method before dtjoint is assigned.
                TrnTableBothSide = OpenDataTable(mQry.ToString, "", True)
                mQry.Length = 0

                'SubReport query
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Unlike the Oracle main query, the Oracle sub-report CASE includes the
                    ' InterestPaid WHEN and, on the maturity day, yields the full closingamount.
                    ' For example, with interestindicator 1, no premature amount, deposit 10000,
                    ' interest 800 and closing 10800 maturing on the working date, this gives
                    ' 10800 while the main report gives 800, each then reduced by excess interest.
                    mSubQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                   " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                                   " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                   " when interestindicator = 1 and NVL(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                                   " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                   " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 then dm.closingamount - (dm.depositamount + dm.interestamount-dm.interestpaid) " &
                                   " when interestindicator = 2 and NVL(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                   " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or nvl(closingdate-maturitydate,0)>=1) then 0 " &
                                   " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and NVL(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                   " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and NVL(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount  " &
                                   " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                                   " d.auto,d.acno,d.acno as acn,d.AcType as AccountType, dm.excessinterest,dm.InterestAmount," &
                                   " dm.status,T.alphacode,T.accountname,d.crdr,d.Amount, case when crdr=4 then amount else 0 end as DCash," &
                                   " case when crdr=5 then amount else 0 end as DClg, case when crdr=6 then amount else 0 end as DTrn," &
                                   " case when crdr=1 then amount else 0 end as CCash," &
                                   " case when crdr=2 then amount else 0 end as CClg," &
                                   " case when crdr=3 then amount else 0 end as CTrn," &
                                   " d.depositnumber,dm.overduedate, " &
                                   " case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                                   " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                                   " else 0 end as NewInterest " &
                                   " From " & strTable & " D " &
                                   " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                   " left outer join AccountType T on d.AcType=t.code" &
                                   " Where d.amount<>0 and d.AcType in " & mSelAcType & " and d.Status=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                                   " and d.authorised=1 " & mSelFilters & pCrDr_String &
                                   " d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                   " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type<21  " &
                                   " and (d.vouchertype <> " & 1 & " or (d.crdr < 4 and d.vouchertype = " & 1 & " ))  ")
                Else
                    ' SQL Server sub-report first part. Its CASE matches the Oracle sub-report one
                    ' WHEN for WHEN, so the 10800 example above holds here too.
                    mSubQry.Append("Select Distinct (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "'" &
                                   " or dateofdeposit = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0 " &
                                   " when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then 0   " &
                                   " when interestindicator = 1 and isnull(dm.Prematureamount,0) <>0 then dm.prematureamount " &
                                   " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 and dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 1 and Maturitydate in(select holidaydate from calender) then dm.closingamount -dm.depositamount " &
                                   " when (dm.closingamount > dm.depositamount + dm.interestamount) and dm.enticipatedinterest =  0 then dm.closingamount - (dm.depositamount + dm.interestamount-dm.interestpaid) " &
                                   " when interestindicator = 2 and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                   " when dm.maturitydate <> '" & GetDateStringForSQL(mOpenDate, False) & "' and dm.closingdate > dm.maturitydate and dm.interestindicator = 2 and (Maturitydate not in(select holidaydate from calender) or datediff(d,maturitydate,closingdate)>=1) then 0 " &
                                   " when dm.maturitydate < '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) > dm.depositamount then dm.closingamount - dm.depositamount " &
                                   " when dm.maturitydate = '" & GetDateStringForSQL(mOpenDate, False) & "' and isnull(dm.closingamount,0) = dm.depositamount + dm.interestamount then dm.closingamount  " &
                                   " else dm.EnticipatedInterest end   ) - dm.Excessinterest as EnticipatedInterest , " &
                                   " d.auto,d.acno,d.acno as acn,d.AcType as AccountType, dm.excessinterest,dm.InterestAmount," &
                                   " dm.status,T.alphacode,T.accountname,d.crdr,d.Amount, DCash=case when crdr=4 then amount else 0 end," &
                                   " DClg=case when crdr=5 then amount else 0 end, DTrn=case when crdr=6 then amount else 0 end," &
                                   " CCash=case when crdr=1 then amount else 0 end," &
                                   " CClg=case when crdr=2 then amount else 0 end," &
                                   " CTrn=case when crdr=3 then amount else 0 end," &
                                   " d.depositnumber,dm.overduedate, " &
                                   " case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                                   " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                                   " else 0 end as NewInterest " &
                                   " From " & strTable & " D " &
                                   " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                   " left outer join AccountType T on d.AcType=t.code" &
                                   " Where d.amount<>0 and d.AcType in " & mSelAcType & " and d.Status=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " &
                                   " and d.authorised=1 " & mSelFilters & pCrDr_String &
                                   " d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                   " and (d.vouchertype <> " & 91 & " or (d.crdr > 3 and d.vouchertype = " & 91 & ")) and d.type<21  " &
                                   " and (d.vouchertype <> " & 1 & " or (d.crdr < 4 and d.vouchertype = " & 1 & " ))  ")
                End If

                ' Agent totals go into the sub-report only for Both or Credit. The two dialect
                ' texts differ only in the ROWNUM or TOP 1 lookups.
                If (pCrDr = eSupplimentryOpt.Both) Or (pCrDr = eSupplimentryOpt.Credit) Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' The column order must follow the sub-report's first part, not the main
                        ' query's, or UNION ALL would pair values with the wrong columns.
                        mSubQry.Append(" Union All  select 0.00 as EnticipatedInterest, a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                                       " (Select * From (select code from accounttype where schemenature = 'D') a where rownum <=1) as AccountType, " &
                                       "0 as ExcessInterest," &
                                       " 0 as InterestAmount,0 as status , (Select * From (select alphacode from accounttype where schemenature = 'D') a where rownum <=1) as alphacode, " &
                                       " (Select * From (select AccountName from accounttype where schemenature = 'D') a where Rownum <=1) as accountName, 3 as Crdr, a.amount, " &
                                       " 0 as dcash, 0 as dclg, 0 as dtrn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber,null as Overduedate, 0 as NewInterest " &
                                       " From (" &
                                       " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                                       " count(*) as tvch from " & strTable & " t, depositmaster d where " &
                                       " t.branchcode = d.branchcode and t.acno = d.acno and t.depositnumber = d.depositnumber and" &
                                       " t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                                       " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                                       " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "' and t.actype in (select code from accounttype where schemenature = 'D')" &
                                       " group by d.branchcode, d.agent" &
                                       " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")
                    Else
                        mSubQry.Append(" Union All  select 0.00 as EnticipatedInterest, a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " &
                                       " (select top 1 code from accounttype where schemenature = 'D') as AccountType," &
                                       "0 as ExcessInterest," &
                                       " 0 as InterestAmount,0 as status , (select top 1 alphacode from accounttype where schemenature = 'D') as alphacode, " &
                                       " (select top 1 AccountName from accounttype where schemenature = 'D') as accountName, 3 as Crdr, a.amount, " &
                                       " 0 as dcash, 0 as dclg, 0 as dtrn, 0 as ccash, 0 as cclg, a.amount as ctrn, 0 as depositnumber,null as Overduedate, 0 as NewInterest " &
                                       " From (" &
                                       " select max(t.auto) as Auto, d.branchcode, d.agent, sum(t.amount) as Amount," &
                                       " count(*) as tvch from " & strTable & " t, depositmaster d where " &
                                       " t.branchcode = d.branchcode and t.acno = d.acno and t.depositnumber = d.depositnumber and" &
                                       " t.Status = 0 And t.Authorised = 1 And t.Type < 26 And t.CrDr < 4" &
                                       " and t.vouchertype = " & 91 & mSelFilters & pCrDr_String &
                                       " t.TrnDate = '" & GetDateStringForSQL(pDate, False) & "' and t.actype in (select code from accounttype where schemenature = 'D')" &
                                       " group by d.branchcode, d.agent" &
                                       " ) a, dailyagent g, accounts s Where a.BranchCode = g.BranchCode And a.agent = g.Code and g.collectionaccount = s.acno ")
                    End If
                End If

                ' Third part for the sub-report in the non-10 branch. Its CASE ignores
                ' interestindicator: a deposit with a premature amount of 250 shows 250 unless it
                ' was made or renewed on the working date, which gives 0. No pForDayBegin changes
                ' apply to the sub-report.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSubQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "' " &
                                   " then  0  when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then  0  " &
                                   " when nvl(dm.Prematureamount,0) <>0 then dm.prematureamount else dm.EnticipatedInterest end ) as EnticipatedInterest ," &
                                   "d.auto, d.Acno,d.Acno as acn, d.actype as AccountType,  0.00 as ExcessInterest, " &
                                   " case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount,11 as status , " &
                                   " T.alphacode,T.accountname,d.crdr,d.Amount, " &
                                   " Case when crdr=4 then amount else 0 end as DCash, " &
                                   " case when crdr=5 then amount else 0 end as DClg, " &
                                   " case when crdr=6 then amount else 0 end as DTrn, " &
                                   " case when crdr=1 then amount else 0 end as CCash, " &
                                   " case when crdr=2 then amount else 0 end as CClg, " &
                                   " case when crdr=3 then amount else 0 end as CTrn, " &
                                   " d.depositnumber,dm.overduedate, case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                                   " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                                   " else 0 end as NewInterest  " &
                                   " From  " & strTable & " D " &
                                   " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                   " left outer join AccountType T on d.AcType=t.code" &
                                   " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                                   "  and d.Status=0  " &
                                   " and d.authorised=1 " & mSelFilters &
                                   "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                   "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")
                Else
                    ' SQL Server copy of the sub-report third part, identical apart from isnull
                    ' and the alias syntax.
                    mSubQry.Append(" Union All  select (case when dm.DepositDate =  '" & GetDateStringForSQL(mOpenDate, False) & "' " &
                                   " then  0  when dm.RenewalDate = '" & GetDateStringForSQL(mOpenDate, False) & "' then  0  " &
                                   " when isnull(dm.Prematureamount,0) <>0 then dm.prematureamount else dm.EnticipatedInterest end ) as EnticipatedInterest ," &
                                   "d.auto, d.Acno,d.Acno as acn, d.actype as AccountType,  0.00 as ExcessInterest, " &
                                   " case when closingdate < Maturitydate and prematureamount >accumulateinterest then prematureamount - dm.AccumulateInterest else dm.interestamount end as InterestAmount,11 as status , " &
                                   " T.alphacode,T.accountname,d.crdr,d.Amount, " &
                                   " DCash=case when crdr=4 then amount else 0 end, " &
                                   " DClg=case when crdr=5 then amount else 0 end, " &
                                   " DTrn=case when crdr=6 then amount else 0 end, " &
                                   " CCash=case when crdr=1 then amount else 0 end, " &
                                   " CClg=case when crdr=2 then amount else 0 end, " &
                                   " CTrn=case when crdr=3 then amount else 0 end, " &
                                   " d.depositnumber,dm.overduedate, case when interestindicator = 2 and dm.prematureamount <> 0 then" &
                                   " (Select Sum(Amount) From " & strTable & " d1 where d1.acno = dm.acno and d1.depositnumber = dm.depositnumber and d1.crdr = 3 and d1.type = 26 and d1.status = 0 )" &
                                   " else 0 end as NewInterest  " &
                                   " From  " & strTable & " D " &
                                   " left outer join depositmaster dm on dm.acno = d.acno and dm.depositnumber = d.depositnumber" &
                                   " left outer join AccountType T on d.AcType=t.code" &
                                   " Where d.amount<>0 and d.AcType in  " & mSelAcType &
                                   "  and d.Status=0  " &
                                   " and d.authorised=1 " & mSelFilters &
                                   "  and  d.TrnDate = '" & GetDateStringForSQL(pDate, False) & "'" &
                                   "  and d.VoucherTakenFrom=201 and d.crdr=3 and d.Operator=d.Supervisor  ")
                End If

                dtsub = New DataTable

                ' The Oracle sub-report sorts by acno and auto only. SQL Server also sorts by
                ' account type first, matching the bank-10 sub-report order.
                If DBType = DataBaseTypeEnum.Oracle Then mSubQry.Append(" order by acno,auto ") Else mSubQry.Append(" order by d.AcType,d.acno,d.auto")

                ' As in the bank-10 branch, the sub-report table reaches the caller through dtsub.
                dtsub = OpenDataTable(mSubQry.ToString, "", True)
                mSubQry.Length = 0

                ' GetIsNullForSQL is placed directly before "(status,0)", so it must return a bare
                ' function name valid for the current database. This lets one text serve both
                ' dialects, with the same status and branch rules as the bank-10 joint-names
                ' query.
                mSubQry.Append(" Select AcNo,Name,CustNo,BirthDate from JointNames where " & GetIsNullForSQL() & "(status,0)<>9" & If(IsNothing(pBrCode), "", " and BranchCode = " & CLng(pBrCode)))
                dtjoint = OpenDataTable(mSubQry.ToString, "", True)

                ' Returned through the function name so the Finally block's clearing of the local
                ' does not affect the caller's result.
                GetFDSuppleBothSide = TrnTableBothSide

            End If

        Catch ex As Exception
            ' Every exception is rethrown wrapped by LANVOVEXError with the method name and
            ' g_modName. On that path no result is returned, though dtsub has already been
            ' replaced.
            Throw LANVOVEXError(ex, "GetFDSuppleBothSide", g_modName, True)
        Finally
            ' Runs on every exit, normal or exceptional, releasing both builders and the local
            ' result table; the caller's result has already been taken from the function name.
            mSubQry.Length = 0
            mSubQry = Nothing
            mQry.Length = 0
            mQry = Nothing
            TrnTableBothSide = Nothing
        End Try
    End Function
End Class
