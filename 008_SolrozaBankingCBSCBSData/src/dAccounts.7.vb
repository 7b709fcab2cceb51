' Builds an account statement list for a branch range, an account type range and a currency on one
' transaction date. It stages rows in temporary tables and then reads them back with a single
' union query. Accounts whose type has a base type other than 1 or 12 go into one table. Base type
' 1 accounts, read through BranchGLPL, go into a second. For back-dated runs, a third table holds
' the account numbers that had activity on that date. Each SQL text is written either for Oracle
' or for the other database, run through ExecuteQuery, and then cleared from the shared
' StringBuilder before the next statement is built.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Returns the staged rows of both tables plus AccountName and two label columns. pOrderSel is
    ''' compared with the transaction branchcode in every activity count, while pFromBrCode and
    ''' pToBrCode limit the account branch. pTrnDate must convert with CDate even when pWorkingDate
    ''' does not, because the previous-day values are computed from it before any IsDate check. A
    ''' non-date value therefore fails at that point and is rethrown from the Catch block.
    ''' </summary>
    Public Function GetAcStmtListViewByCurrencyCode(ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromBrCode As Long, _
                                     ByVal pToBrCode As Long, ByVal pOrderSel As Integer, ByVal pCurrencyCode As String, ByVal pTrnDate As Object, ByVal pWorkingDate As Object) As DataTable
        ' One builder is reused for every statement. After each execution its Length is reset to 0
        ' so the next statement starts from empty text.
        Dim mstrSQL As New StringBuilder
        Dim mAcTypeCondition As String
        Dim mFilterCondition As String
        Dim mCurrencyCondition As String
        Dim mTrnMiniCode As String
        Dim mBalField As String
        Dim mBalField1 As String
        ' The names of the three temporary tables start as empty strings so that the Finally block
        ' can pass them to DropTableExist even if the names were never assigned.
        Dim Source As String = ""
        Dim Target As String = ""
        Dim Target1 As String = ""
        ' The date condition for the current-date activity count is empty by default. In that case
        ' the count covers every qualifying row for the account in DailyTransactions, whatever its
        ' date.
        Dim mTrnDateCondition As String
        Dim mSourceTableName As String
        Dim mTrnDateCondition1 As String

        Try
            mCurrencyCondition = ""
            mAcTypeCondition = ""
            ' DailyTransactions is the activity table unless the requested date is earlier than
            ' the working date.
            mTrnMiniCode = "DailyTransactions"
            mTrnDateCondition = ""
            mTrnDateCondition1 = ""
            ' PreviousInd always looks at the day before pTrnDate, in the month table for that
            ' day. For example, a pTrnDate of the 1st checks the last day of the prior month in
            ' that month's table.
            mTrnDateCondition1 = " and d.trndate='" & GetDateStringForSQL(CDate(pTrnDate).AddDays(-1), False) & "'"
            mSourceTableName = GetTrnMonthTableName(CDate(pTrnDate).AddDays(-1), True)

            ' These are the current-balance expressions. Rows staged from AccountMaster add
            ' ClearBalance and PendingClg, while the BranchGLPL rows use closingbalance. Missing
            ' values count as 0.
            If DBType = DataBaseTypeEnum.Oracle Then
                mBalField = "nvl(ab.ClearBalance, 0) + nvl(ab.PendingClg, 0) netbal "
                mBalField1 = "nvl(ab.closingbalance,0) netbal "
            Else
                mBalField = "netbal = IsNull(ab.ClearBalance, 0) + IsNull(ab.PendingClg, 0)"
                mBalField1 = "netbal=isnull(ab.closingbalance,0)"
            End If

            ' A back-dated run is chosen only when both values are dates and pTrnDate is strictly
            ' earlier than pWorkingDate. An equal or later date keeps the DailyTransactions path.
            If IsDate(pTrnDate) And IsDate(pWorkingDate) Then
                If CDate(pTrnDate) < CDate(pWorkingDate) Then
                    ' If no month table name is returned for the date, MonthlyTransactions is used
                    ' instead.
                    mTrnMiniCode = GetTrnMonthTableName(CDate(pTrnDate), True)
                    If Trim(mTrnMiniCode) = "" Then
                        mTrnMiniCode = "MonthlyTransactions"
                    End If

                    ' For back-dated runs, activity is counted only for rows dated exactly
                    ' pTrnDate.
                    mTrnDateCondition = " and d.trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'"

                    ' For back-dated runs, netbal is taken in order of preference from three
                    ' places. First comes the closingbalance in balances for that exact date. Next
                    ' comes the openingbalance of the earliest later date. Last comes the
                    ' account's own openingbalance, or 0. For example, with no row on the 10th and
                    ' the next row on the 12th opening at 500, a run for the 10th shows 500.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        mBalField = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=a.acno and rownum < 2), nvl((select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=a.acno order by b.trndate) where rownum < 2),nvl(a.openingbalance,0))) netbal "

                        mBalField1 = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode and rownum < 2), nvl((select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate) where rownum < 2),nvl(a.openingbalance,0))) netbal "
                    Else
                        mBalField = "netbal=isnull((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=a.acno), isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=a.acno order by b.trndate),isnull(a.openingbalance,0)))"
                        mBalField1 = "netbal=isnull((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode), isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate),isnull(a.openingbalance,0)))"
                    End If
                End If
            End If

            ' The branch range is always applied, and both bounds are inclusive.
            mFilterCondition = " and b.code" & " between " & pFromBrCode & " and " & pToBrCode

            ' The account type range is applied only when both bounds are positive. If either is
            ' zero or negative, every account type is included.
            If pFromAcType > 0 And pToAcType > 0 Then
                mAcTypeCondition = " and at.code between " & pFromAcType & " and " & pToAcType
            End If

            ' The currency filter is skipped for "ALL" in any letter case and for an empty code.
            ' Otherwise the code is compared in upper case, and embedded single quotes are doubled
            ' so that they stay inside the SQL literal.
            If UCase(pCurrencyCode) <> "ALL" And UCase(pCurrencyCode) <> "" Then
                mCurrencyCondition = " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If

            ' Each name is built from a time stamp in hhmmss form followed by a separate random
            ' number from 0 to 999. This gives the three tables, and concurrent runs, distinct
            ' names. For example, time digits 021530 and a Rnd value of 0.4271 give
            ' tmpAcView021530427.
            Source = "tmpAcView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
            Target = "tmpGLView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
            Target1 = "tmpBackDated" & Format(Now, "hhmmss") & Int(Rnd() * 1000)

            ' On the current-date path, TodayInd is a correlated count of qualifying rows in
            ' DailyTransactions. Only authorised rows with status 0 and a type below 27 or null
            ' qualify.
            If UCase(mTrnMiniCode) = "DAILYTRANSACTIONS" Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Accounts are included only if they are unauthorised or null-authorised,
                    ' opened on or before the date, open or closed no earlier than the date, and
                    ' absent from accountstmtview. Oracle orders the rows by the last six
                    ' characters of the account number, using a negative substr start.
                    mstrSQL.Append("create table " & Source & " as " & _
                                "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField & ",a.currencycode, " & _
                                "nvl((select count(*) from " & mTrnMiniCode & " d where d.acno=a.acno " & mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd, " & _
                                " nvl((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " from accounttype at,accounts a,BranchMaster b,AccountMaster ab " & _
                                "where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(CDate(pTrnDate), False) & "')) " & mCurrencyCondition & " and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and a.acno not in (select acno from accountstmtview) order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    ' This statement matches the Oracle one, but SELECT INTO creates the table,
                    ' the column aliases use the name = expression form, and right(...,6) takes
                    ' the last six characters for ordering.
                    mstrSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField & ",a.currencycode, " & _
                                "TodayInd = isnull((select count(*) from " & mTrnMiniCode & " d where d.acno=a.acno " & mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0), " & _
                                " PreviousInd = isnull((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " & Source & _
                                " from accounttype at,accounts a,BranchMaster b,AccountMaster ab " & _
                                "where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(CDate(pTrnDate), False) & "')) " & _
                                mCurrencyCondition & " and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and a.acno not in (select acno from accountstmtview) " & _
                                "order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            Else
                ' On the back-dated path, the distinct account numbers with qualifying activity on
                ' the date are staged first. TodayInd can then come from a left join, marking 1
                ' when an account appears in that list and 0 otherwise, instead of a count against
                ' a large month table.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mstrSQL.Append("create table " & Target1 & " as select distinct d.acno from " & mTrnMiniCode & " d,accounts a where d.acno=a.acno " & _
                                                mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) " & _
                                                "and a.basetype not in (1,12) and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'")
                Else
                    mstrSQL.Append("select distinct d.acno into " & Target1 & " from " & mTrnMiniCode & " d,accounts a where d.acno=a.acno " & _
                                                mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) " & _
                                                "and a.basetype not in (1,12) and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'")
                End If

                ' The list must exist before the next statement, which joins to it. The timeout
                ' argument of 180 is passed on every execution.
                ExecuteQuery(mstrSQL.ToString, True, 180)
                mstrSQL.Length = 0

                ' This statement stages the same account set as the current-date path, but
                ' TodayInd is 1 or 0 from the left join to the activity list, not a count.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mstrSQL.Append("create table " & Source & " as " & _
                                "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField & ",a.currencycode, " & _
                                "case when ac.acno is not null then 1 else 0 end TodayInd, nvl((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & _
                                 mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " from accounttype at,accounts a left outer join " & Target1 & " ac on a.acno=ac.acno" & _
                                ",BranchMaster b,AccountMaster ab " & _
                                " where at.basetype not in (1,12) and  a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(CDate(pTrnDate), False) & "')) " & mCurrencyCondition & " and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and a.acno not in (select acno from accountstmtview) " & _
                                "order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    mstrSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField & ",a.currencycode, " & _
                                "TodayInd = case when ac.acno is not null then 1 else 0 end, isnull((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & _
                                 mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " into " & Source & " from accounttype at,accounts a left outer join " & Target1 & " ac on a.acno=ac.acno" & _
                                 ",BranchMaster b,AccountMaster ab " & _
                                " where at.basetype not in (1,12) and  a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(CDate(pTrnDate), False) & "')) " & mCurrencyCondition & " and a.openingdate<='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and a.acno not in (select acno from accountstmtview) " & _
                                "order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            End If

            ' This creates the table for the accounts whose base type is not 1 or 12.
            ExecuteQuery(mstrSQL.ToString, True, 180)
            mstrSQL.Length = 0

            ' The base type 1 accounts come through BranchGLPL and use its closingbalance when the
            ' run is current. Unlike the first table, closed accounts (status 9) are always left
            ' out here, and no opening date check is applied.
            If UCase(mTrnMiniCode) = "DAILYTRANSACTIONS" Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Here the rows are ordered by branch, then account type, then account number,
                    ' not by the account number suffix.
                    mstrSQL.Append("create table " & Target & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField1 & ",a.currencycode, " & _
                                "nvl((select count(*) from " & mTrnMiniCode & " d where d.branchcode=" & pOrderSel & mTrnDateCondition & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd, " & _
                                " nvl((select count(*) from " & mSourceTableName & " d where d.branchcode=" & pOrderSel & mTrnDateCondition1 & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" & mCurrencyCondition & " and a.acno not in (select acno from accountstmtview) " & _
                                "order by bcode,at.code,a.acno")
                Else
                    mstrSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField1 & ",a.currencycode, " & _
                                "TodayInd = isnull((select count(*) from " & mTrnMiniCode & " d where d.branchcode=" & pOrderSel & mTrnDateCondition & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0), " & _
                                " PreviousInd = isnull((select count(*) from " & mSourceTableName & " d where d.branchcode=" & pOrderSel & mTrnDateCondition1 & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " & Target & " " & _
                                " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" & mCurrencyCondition & " and a.acno not in (select acno from accountstmtview) " & _
                                "order by b.code,at.code,a.acno")
                End If
            Else
                ' The activity-list name is reused for the base type 1 accounts, so the first list
                ' is dropped before the new one is created under the same name.
                Call DropTableExist(Target1, True)

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The new list keeps only base type 1 accounts whose BranchGLPL row belongs to
                    ' the pOrderSel branch.
                    mstrSQL.Append("create table " & Target1 & " as select distinct d.acno from " & mTrnMiniCode & " d,accounts a,branchglpl b where d.acno=a.acno " & _
                               mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) " & _
                               "and a.basetype=1 and b.acno=a.acno and d.acno=b.acno and b.branchcode=" & pOrderSel)
                Else
                    mstrSQL.Append("select distinct d.acno into " & Target1 & " from " & mTrnMiniCode & " d,accounts a,branchglpl b where d.acno=a.acno " & _
                               mTrnDateCondition & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) " & _
                               "and a.basetype=1 and b.acno=a.acno and d.acno=b.acno and b.branchcode=" & pOrderSel)
                End If

                ExecuteQuery(mstrSQL.ToString, True, 180)
                mstrSQL.Length = 0

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' TodayInd comes from the left join to the rebuilt list, and PreviousInd is
                    ' still counted against the previous day's month table.
                    mstrSQL.Append("create table " & Target & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField1 & ",a.currencycode, " & _
                                "case when ac.acno is not null then 1 else 0 end TodayInd, nvl((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & _
                                 mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " from accounttype at,accounts a left outer join " & Target1 & " ac on a.acno=ac.acno" & _
                                ",BranchMaster b,BranchGLPL ab  where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" & mCurrencyCondition & " and a.acno not in (select acno from accountstmtview) " & _
                                "order by b.code,at.code,a.acno")
                Else
                    mstrSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & mBalField1 & ",a.currencycode, " & _
                                "TodayInd = case when ac.acno is not null then 1 else 0 end, isnull((select count(*) from " & mSourceTableName & " d where d.acno=a.acno " & _
                                mTrnDateCondition1 & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " & _
                                " into " & Target & "  from accounttype at,accounts a left outer join " & Target1 & " ac on a.acno=ac.acno" & _
                                 ",BranchMaster b,BranchGLPL ab  where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & mFilterCondition & mAcTypeCondition & _
                                " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" & mCurrencyCondition & " and a.acno not in (select acno from accountstmtview) " & _
                                "order by b.code,at.code,a.acno")
                End If
            End If

            ' This creates the table for the base type 1 accounts.
            ExecuteQuery(mstrSQL.ToString, True, 180)
            mstrSQL.Length = 0

            ' Base type 1 rows are kept only when netbal is non-zero or, at zero, when there is
            ' current activity. For example, a zero balance with a TodayInd of 2 is kept, and a
            ' zero balance with a TodayInd of 0 is dropped. All rows of the other table are kept.
            ' Both sides are joined to accounttype on code and currency to get AccountName, and
            ' each indicator above 0 becomes the label 'Today' or 'Previous' instead of a blank.
            If DBType = DataBaseTypeEnum.Oracle Then
                mstrSQL.Append("select a.*, at.AccountName," & _
                               "case " & _
                               " when a.todayind = 0 then ' ' else 'Today' end as todayind1, " & _
                               "case " & _
                               " when a.PreviousInd = 0 then ' ' else 'Previous' end as PreviousInd1 from " & Target & " a, accounttype at where a.code=at.code and a.currencycode=at.currencycode " & _
                                "and (a.netbal<>0 or (a.netbal=0 and a.todayind>0)) UNION ALL " & _
                                "select a.*, at.AccountName, " & _
                                "case when a.todayind=0 then ' ' else 'Today' end todayind1, " & _
                                "case " & _
                               " when a.PreviousInd = 0 then ' ' else 'Previous' end as PreviousInd1 from " & Source & " a, accounttype at where a.code=at.code and a.currencycode=at.currencycode ")
            Else
                mstrSQL.Append("select a.*, at.AccountName," & _
                                "case " & _
                               " when a.todayind = 0 then ' ' else 'Today' end as todayind1, " & _
                               "case " & _
                               " when a.PreviousInd = 0 then ' ' else 'Previous' end as PreviousInd1 from " & Target & " a, accounttype at where a.code=at.code and a.currencycode=at.currencycode " & _
                                "and (a.netbal<>0 or (a.netbal=0 and a.todayind>0)) UNION ALL " & _
                                "select a.*, at.AccountName, " & _
                                "case when a.todayind=0 then ' ' else 'Today' end todayind1, " & _
                                "case " & _
                               " when a.PreviousInd = 0 then ' ' else 'Previous' end as PreviousInd1 from " & Source & " a, accounttype at where a.code=at.code and a.currencycode=at.currencycode ")
            End If


            ' The returned table is filled before the Finally block runs, so the temporary tables
            ' are dropped only after their rows have been read.
            Return OpenDataTable(mstrSQL.ToString, "", True)
        Catch ex As Exception
            ' Any failure is rethrown as the exception built by LANVOVEXError, with the method and
            ' module names passed to it.
            Throw LANVOVEXError(ex, "GetAcStmtListViewByCurrencyCode", gModuleName, True)
        Finally
            ' This cleanup runs on both success and failure.
            mstrSQL.Length = 0
            mstrSQL = Nothing

            ' All three names are passed to the drop on every path, including the current-date
            ' path, which never creates the activity list, and runs that failed before a table was
            ' made.
            Call DropTableExist(Source, True)
            Call DropTableExist(Target, True)
            Call DropTableExist(Target1, True)
        End Try
    End Function

End Class
