' Works out single figures for one account-type or deposit-scheme code on a working date: the
' carried opening balance, counts of accounts held before the date, opened that day and closed
' that day, the day's credit and debit totals, and the closing balance. GetValues builds one SQL
' text per repType and runs it through OpenDataTable, then reads the first cell of the first row.
' The shared member intSelect chooses the base-type group: 1 means base types 2 and 3 together
' with deposits (or 2, 3 and 6), any other value means 4 and 5. DBType picks SQL Server or Oracle
' syntax, but only for the opening-balance queries.
Imports Solroza.Banking.CBS.Constants
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsSociety
    Inherits clsCommon

#Region "DCB"

    ''' <summary>
    ''' Returns the first cell of the query chosen by repType as a Double, or 0 when the query gives
    ''' no rows or a NULL, as SUM does over no matching rows.
    ''' </summary>
    Private Function GetValues(ByVal repType As repType, ByVal BaseType As Integer, ByVal AcCode As Integer, ByVal workingdate As Date) As Double

        Dim rsTmp2 As New DataTable
        Dim rettotRecords As Double
        Dim mSqlStr As String

        Try

            Select Case repType

                Case repType.PrevOpBal
                    ' Base type 6 reads deposits from DepositMaster keyed by Scheme; every other
                    ' base type reads AccountMaster joined to accounts keyed by AcType.
                    If BaseType = 6 Then
                        If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then

                            ' Per deposit open on workingdate (not closed, or closed on or after
                            ' it), takes the earliest balances row dated after the day before
                            ' workingdate, then accounts.OpeningBalance, then
                            ' depositamount+interestamount-interestpaid-cummulativetax; e.g.
                            ' 10000+500-200-50 gives 10250.
                            mSqlStr = " Select  Sum(openingbalance)  From (Select " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance  FROM balances m2 WHERE m2.Acno=am.Acno AND m2.trndate>'" & DateAdd("d", -1, workingdate).ToString(SQLDATEFORMAT(False)) & "'  order  by m2.trndate), " & GetIsNullForSQL() & "((SELECT TOP 1 a.OpeningBalance FROM accounts a  WHERE a.acno=am.acno ),am.depositamount+am.interestamount-am.interestpaid-am.cummulativetax)) as openingbalance  From DepositMaster am where (ClosingDate is NULL Or ClosingDate >= '" & GetDateStringForSQL(workingdate, False) & "') And Scheme =" & AcCode & ") tmp "

                        ElseIf DBType = EnumClass.DataBaseTypeEnum.oracle Then
                            ' Oracle has no TOP, so the ordered subquery is wrapped and filtered
                            ' with rownum = 1 to keep its first sorted row, and NVL stands in for
                            ' the SQL Server null function.
                            mSqlStr = "  Select  Sum(openingbalance)  "
                            mSqlStr += " From (Select  NVL ((select * from (SELECT openingbalance  "
                            mSqlStr += " FROM balances m2 WHERE m2.Acno=am.Acno  "
                            mSqlStr += " AND m2.trndate>'" & GetDateStringForSQL(workingdate.AddDays(-1), False) & "'  "
                            mSqlStr += " order  by m2.trndate) where rownum = 1), "
                            mSqlStr += "  NVL (( "
                            mSqlStr += "  SELECT a.OpeningBalance FROM accounts a  "
                            ' Here rownum = 1 has no ORDER BY, so if accounts held several rows
                            ' for one acno, any one of them could be used.
                            mSqlStr += " WHERE a.acno=am.acno and rownum = 1),am.depositamount+am.interestamount-am.interestpaid-am.cummulativetax )) as openingbalance  "
                            mSqlStr += " From DepositMaster am  "
                            mSqlStr += " where (ClosingDate is NULL Or ClosingDate >= '" & GetDateStringForSQL(workingdate, False) & "') And Scheme = " & AcCode & " "
                            mSqlStr += " ) tmp  "
                        End If
                    Else
                        If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                            ' Unlike the deposit query, no closing-date filter is applied, and the
                            ' last fallback is clearbalance+pendingclg+accumulatedint; e.g.
                            ' 4000+250+30 gives 4280.
                            mSqlStr = "Select Sum(openingbalance) From (Select " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance FROM balances m2  WHERE m2.Acno=am.Acno AND m2.trndate>'" & DateAdd("d", -1, workingdate).ToString(SQLDATEFORMAT(False)) & "' order by m2.trndate), " & GetIsNullForSQL() & "((SELECT TOP 1 openingbalance FROM Accounts d  WHERE d.acno=am.acno  ),clearbalance+pendingclg+accumulatedint)) as openingbalance  From AccountMaster am ,accounts b where  am.acno=b.acno and  AcType =" & AcCode & ") tmp "
                        ElseIf DBType = EnumClass.DataBaseTypeEnum.oracle Then
                            mSqlStr = " Select Sum(openingbalance) From (Select  NVL ((select * from (SELECT openingbalance FROM balances m2  "
                            mSqlStr += " WHERE m2.Acno=am.Acno  "
                            mSqlStr += " AND m2.trndate> '" & GetDateStringForSQL(workingdate.AddDays(-1), False) & "' "
                            mSqlStr += " order by m2.trndate) where rownum = 1), "
                            mSqlStr += "  NVL ((SELECT openingbalance FROM Accounts d  "
                            mSqlStr += " WHERE d.acno=am.acno and rownum = 1 "
                            mSqlStr += " ),clearbalance+pendingclg+accumulatedint)) as openingbalance  "
                            mSqlStr += " From AccountMaster am ,accounts b where  am.acno=b.acno  "
                            mSqlStr += " and  AcType = " & AcCode & " "
                            mSqlStr += " ) tmp "

                        End If
                    End If
                ' Counts accounts opened before workingdate that are either still open (status not
                ' 9, no closing date) or closed with status 9 on or after workingdate. UNION ALL
                ' keeps every count row: two parts both returning 3 give 6, where UNION would
                ' merge them into one row of 3.
                Case repType.PrevNoOfAc
                    If intSelect = 1 Then
                        mSqlStr = "Select sum(b) from  ((select count(*) b " & _
                                    " from accounts where actype=" & AcCode & " and openingdate<'" & GetDateStringForSQL(workingdate, False) & "' and status<>9 And ClosingDate Is NULL and basetype in (2,3) " & _
                                    " Union All " & _
                                    " select count(*) b  from accounts where actype=" & AcCode & " and openingdate<'" & GetDateStringForSQL(workingdate, False) & "' and status= 9 And ClosingDate >= '" & GetDateStringForSQL(workingdate, False) & "' and basetype in (2,3)  Union All " & _
                                    " Select count(*) b  from DepositMaster where scheme=" & AcCode & " and depositdate<'" & GetDateStringForSQL(workingdate, False) & "' and status<>9 And ClosingDate Is NULL " & _
                                    " Union All " & _
                                    " Select count(*) b  from DepositMaster where scheme=" & AcCode & " and depositdate<'" & GetDateStringForSQL(workingdate, False) & "' And (ClosingDate IS NULL Or ClosingDate >= '" & GetDateStringForSQL(workingdate, False) & "') and status=9)) a "
                    Else
                        ' The two counts are summed into a single row.
                        mSqlStr = "Select sum(b) from  ((select count(*) b  from accounts where actype=" & AcCode & " and openingdate<'" & GetDateStringForSQL(workingdate, False) & "' and status<>9 And ClosingDate Is NULL " & _
                              " and basetype in (4,5)  Union All " & _
                              " select count(*) b  from accounts where actype=" & AcCode & " and openingdate<'" & GetDateStringForSQL(workingdate, False) & "'and status=9  And ClosingDate >= '" & GetDateStringForSQL(workingdate, False) & "'  and basetype in (4,5))) a "
                    End If

                ' Credits are rows with crdr below 4, and the debit query uses crdr above 3, so
                ' the two split every row between them. Only authorised rows with status 0 count,
                ' read from the monthly table GetTrnMonthTableName gives for workingdate.
                Case repType.TodayCrBal
                    If intSelect = 1 Then
                        mSqlStr = "select sum(a.Amount) from " & GetTrnMonthTableName(workingdate, True) & " a,Accounttype b  where " & _
                                                 "b.code=" & AcCode & " and a.trndate='" & GetDateStringForSQL(workingdate, False) & "' and a.actype=b.code and a.crdr<4" & _
                                                 "  and a.Authorised=1 and a.status=0  and b.basetype in (2,3,6)"
                    Else
                        ' Same credit total as above, restricted to base types 4 and 5.
                        mSqlStr = "select sum(a.Amount) from " & GetTrnMonthTableName(workingdate, True) & " a,Accounttype b  where " & _
                                                 "b.code=" & AcCode & " and a.trndate='" & GetDateStringForSQL(workingdate, False) & "' and a.actype=b.code and " & _
                                                 "    a.crdr<4" & _
                                                 "  and a.Authorised=1 and a.status=0  and b.basetype in (4,5)"
                    End If
                ' Counts accounts and deposits opened exactly on workingdate that are closed after
                ' that day or are unclosed with status not 9, so one opened and closed on the same
                ' day is left out.
                Case repType.TodayNoOfAcOpen
                    If intSelect = 1 Then
                        mSqlStr = "Select sum(b) from  ((select count(*) b " & _
                           " from accounts where AcType=" & AcCode & " and openingdate='" & GetDateStringForSQL(workingdate, False) & "' And (ClosingDate > '" & GetDateStringForSQL(workingdate, False) & "' Or ( ClosingDate Is NULL And Status <> 9))  and basetype in (2,3) " & _
                           " Union All " & _
                           " select count(*) b  from DepositMaster where scheme=" & AcCode & " and depositdate='" & GetDateStringForSQL(workingdate, False) & "' And (ClosingDate > '" & GetDateStringForSQL(workingdate, False) & "' Or ( ClosingDate Is NULL And Status <> 9)))) a"
                    Else
                        ' This branch checks only status not 9 and ignores ClosingDate.
                        mSqlStr = "select count(*)  from accounts where actype=" & AcCode & " and openingdate='" & GetDateStringForSQL(workingdate, False) & "' and status<>9 and basetype in (4,5)"
                    End If
                ' Debit counterpart of the credit total, with the same authorisation and status
                ' filters.
                Case repType.TodayDrBal
                    If intSelect = 1 Then
                        mSqlStr = "select sum(a.Amount) from " & GetTrnMonthTableName(workingdate, True) & " a,Accounttype b  where " & _
                                  "b.code=" & AcCode & " and a.trndate='" & GetDateStringForSQL(workingdate, False) & "' and a.actype=b.code and " & _
                                  " a.crdr>3  and a.Authorised=1 and a.status=0  and b.basetype in (2,3,6)"
                    Else
                        mSqlStr = "select sum(a.Amount) from " & GetTrnMonthTableName(workingdate, True) & " a,Accounttype b  where " & _
                                  "b.code=" & AcCode & " and a.trndate='" & GetDateStringForSQL(workingdate, False) & "' and a.actype=b.code and " & _
                                  "    a.crdr>3  and a.Authorised=1 and a.status=0  and b.basetype in (4,5)"
                    End If
                ' Counts accounts with base type 2 or 3 and deposits whose ClosingDate is
                ' workingdate and whose status is 9.
                Case repType.TodayNoOFAcClose
                    If intSelect = 1 Then
                        mSqlStr = "Select sum(b) from  ((select count(*) b " & _
                                    " from accounts where actype=" & AcCode & " and ClosingDate='" & GetDateStringForSQL(workingdate, False) & "' and status=9 and basetype in (2,3) " & _
                                    " Union All " & _
                                    " select count(*) b  from DepositMaster where scheme=" & AcCode & " and ClosingDate='" & GetDateStringForSQL(workingdate, False) & "' and status=9)) a  "
                    Else
                        ' Same closed-today count for accounts with base types 4 and 5 only.
                        mSqlStr = "select count(*)  from accounts where actype=" & AcCode & " and ClosingDate='" & GetDateStringForSQL(workingdate, False) & "' and status=9 and basetype in (4,5)"
                    End If
                Case repType.ClosingBalance
                    If intSelect = 1 Then
                        ' Sums, per account, the closingBal of its latest balances row dated on or
                        ' before workingdate.
                        mSqlStr = "select sum(a.closingBal) from balances a,accounttype b where " & _
                                                  "b.code=" & AcCode & " and a.actype=b.code and a.Trndate=(select max(c.Trndate) from balances c where c.acno=a.acno and c.Trndate<='" & GetDateStringForSQL(workingdate, False) & "') and b.basetype in (2,3,6) "

                    Else
                        ' Same latest-row closing balance for base types 4 and 5. If an account
                        ' had two balances rows on its latest date, both would be added.
                        mSqlStr = "select sum(a.closingBal) from balances a,accounttype b where " & _
                                                  "b.code=" & AcCode & " and a.actype=b.code and a.Trndate=(select max(c.Trndate) from balances c where c.acno=a.acno and c.Trndate<='" & GetDateStringForSQL(workingdate, False) & "') and b.basetype in (4,5) "

                    End If

            End Select
            ' The query text built above is the only input, so every branch must have set mSqlStr
            ' before this call.
            rsTmp2 = OpenDataTable(mSqlStr, "", True)
            ' An aggregate always returns one row, so this check mainly guards a query that
            ' returns nothing.
            If rsTmp2.Rows.Count > 0 Then
                If IsDBNull(rsTmp2.Rows(0)(0)) = False Then
                    ' Val parses the cell's text form; a value it cannot read as a number becomes
                    ' 0.
                    rettotRecords = Val(rsTmp2.Rows(0)(0))
                Else
                    rettotRecords = 0
                End If

            End If

        Catch ex As Exception
            ' Any failure while building or running the query is rethrown as the exception
            ' LANVOVEXError builds from ex, under the label given here and g_modName.
            Throw LANVOVEXError(ex, "getDcbAlrorenRateWiseProduct", g_modName, True)
        End Try


        ' Stays 0 when no row came back, since a Double starts at 0.
        Return rettotRecords


    End Function

#End Region


End Class
