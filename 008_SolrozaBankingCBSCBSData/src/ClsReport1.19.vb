' Computes one figure for one account over a date range, chosen by the AccountInfo code 1 to 11.
' The figure is a sum of amount, a highest or lowest opening balance, an average closing balance,
' or a row count. The method first picks a source table from how the range relates to
' mWorkingDate, then builds SQL text. Where the range ends on the working date, that text can join
' a dailytransactions query to one on the picked table with union all. Each branch runs the text
' through OpenDataTable, logs it with AddToLog, and folds the one or two result rows into the
' ByRef mAmt.
Partial Public Class ClsReport1
    Inherits clsCommon
    ''' <summary>
    ''' Returns True whenever no exception is raised. For an AccountInfo outside 1 to 11, no query
    ''' runs and mAmt keeps the value the caller passed in.
    ''' </summary>
    Private Function GetAccountStatistics(ByVal AccountNumber As Double, ByVal AccountInfo As Short, ByVal mStartDate As Date, ByRef mEndDate As Date, ByRef mAmt As Decimal, ByVal strTable As String, ByVal mWorkingDate As Date, ByVal mbranchcode As Integer) As Boolean

        ' Stays Nothing when the start is the working date, falls in the same month as the end,
        ' and differs from the end. Every branch that reads mtable first requires the start to
        ' differ from the working date, so that case never reaches one.
        Dim mtable As String = Nothing
        Dim sql As String = ""
        Dim data As New DataTable
        Try

            'select table name from daily, monthly or month-wise transactions
            If (mStartDate <> mWorkingDate And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year) Then
                ' The range lies inside one month and starts before the working date, so the
                ' per-month table name comes from GetTrnMonthTableName for the start date.
                mtable = GetTrnMonthTableName(mStartDate, True)
            End If
            ' The three tests run in order, and a later match overrides an earlier one. A range
            ' that crosses a month or year boundary always uses MonthlyTransactions.
            If mStartDate.Month <> mEndDate.Month Or mStartDate.Year <> mEndDate.Year Then
                mtable = "MonthlyTransactions"
            End If
            ' Tested last so it wins. For example, with start, end and working date on the same
            ' day, the first test fails because the start equals the working date, the second
            ' fails because the months match, and this one picks DailyTransactions.
            If (mStartDate = mEndDate And mStartDate = mWorkingDate) Then
                mtable = "DailyTransactions"
            End If

            Select Case AccountInfo
                Case 1
                    ' A range ending on the working date takes that day's rows from
                    ' dailytransactions. GetIsNullForSQL supplies the function placed before
                    ' (status,0), so a null status is treated as 0. GetDateStringForSQL formats
                    ' both ends of the between clause.
                    If mEndDate = mWorkingDate Then
                        sql = "select sum(amount) from dailytransactions where acno=" + AccountNumber.ToString + " and crdr < " + 4.ToString + " and authorised=1 " & _
                            " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & _
                            "' and " & GetIsNullForSQL() & "(status,0)=0"
                    End If
                    ' The joiner is added only when both parts will be present. Union all keeps
                    ' both rows even when the two sums are equal, whereas union would collapse
                    ' them into one.
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        sql = sql & " union all "
                    End If
                    ' Any range starting before the working date also reads the table chosen
                    ' above, with the same crdr, authorised and status filters.
                    If mStartDate <> mWorkingDate Then
                        sql = sql & "select sum(amount) from " + mtable + " where acno=" + AccountNumber.ToString + " and crdr < " + 4.ToString + " and authorised=1 " & _
                            " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=0"
                    End If
                    data = OpenDataTable(sql, "", True)

                    AddToLog("GetAccountStatistics-1", sql)
                    ' Two rows come back only from the union. Each sum is taken with DBNull as 0
                    ' and the two are added, so 1500 from today plus a null from the earlier table
                    ' gives 1500.
                    If data.Rows.Count > 1 Then
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                        mAmt += IIf(IsDBNull(data.Rows(1).Item(0)), 0, data.Rows(1).Item(0))
                    Else
                        ' A single aggregate without grouping yields exactly one row, so row 0
                        ' exists even when no transactions match, and it reads as 0.
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                    End If
                Case 2
                    If mEndDate = mWorkingDate Then
                        ' This code's filter takes crdr values 4 through 6 inclusive. Its first
                        ' part reads the caller's strTable rather than a fixed table name.
                        sql = "select sum(amount) from " + strTable + " where acno=" + AccountNumber.ToString + " and crdr>= " + 4.ToString + " and crdr<= " + 6.ToString + " and authorised=1 " & _
                            " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) &
                            "' and " & GetIsNullForSQL() & "(Status,0)=0"
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        sql = sql & " union all "
                    End If

                    If mStartDate <> mWorkingDate Then
                        sql = sql & " select sum(amount) from " + mtable + " where acno=" + AccountNumber.ToString + " and crdr>= " + 4.ToString + " and crdr<= " + 6.ToString + " and authorised=1 " & _
                                " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & _
                                "' and " & GetIsNullForSQL() & "(Status,0)=0"
                    End If
                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-2", sql)
                    ' Combines the two partial sums exactly as code 1 does, with each null treated
                    ' as 0.
                    If data.Rows.Count > 1 Then
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                        mAmt += IIf(IsDBNull(data.Rows(1).Item(0)), 0, data.Rows(1).Item(0))
                    Else
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                    End If

                Case 3
                    ' A range starting on the working date reads the current openingbalance from
                    ' accounts. Any other start takes the highest openingbalance recorded in
                    ' balances over the range.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString
                    Else
                        sql = "select max(openingbalance) from balances where acno =" + AccountNumber.ToString & "  and trndate between  '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=0 and authorised=1"
                    End If

                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-3", sql)
                    ' The accounts query returns no row for an unknown account. Unlike codes 6 to
                    ' 11, mAmt is not reset here, so it keeps its incoming value in that case.
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        Else
                            mAmt = 0
                        End If
                    End If
                Case 4

                    ' Mirrors code 3 but takes the lowest openingbalance from balances. The same
                    ' no-row behaviour applies.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString
                    Else
                        sql = "select min(openingbalance) from balances where acno =" + AccountNumber.ToString & "  and trndate between  '" & _
                        GetDateStringForSQL(mStartDate, False) & "' and '" & _
                            GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=0 and authorised=1"
                    End If

                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-4", sql)
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        Else
                            mAmt = 0
                        End If
                    End If
                Case 5
                    If mEndDate = mWorkingDate Then
                        ' A range ending on the working date averages closingbalance over that
                        ' day's rows in dailytransactions.
                        sql = "select avg(closingbalance) from dailytransactions where acno = " + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1 "
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        sql = sql & " union all "
                    End If
                    If mStartDate <> mWorkingDate Then
                        sql = "select avg(closingbalance) from " + mtable + " where acno = " + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1 "
                    End If

                    data = OpenDataTable(sql, "", True)

                    AddToLog("GetAccountStatistics-5", sql)
                    If data.Rows.Count > 1 Then
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                        mAmt += IIf(IsDBNull(data.Rows(1).Item(0)), 0, data.Rows(1).Item(0))
                    Else
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                    End If
                Case 6



                    ' On the working date, the current openingbalance is returned only if it is
                    ' negative. Otherwise the highest openingbalance is taken from the chosen
                    ' table, counting only rows whose closingbalance is below zero.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString & " and openingbalance <0 "
                    Else
                        sql = "select max(openingbalance) from " + mtable + " where acno =" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised=1 and closingbalance < 0 "
                    End If
                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-6", sql)
                    ' Reset first so that no matching row, or a null aggregate over no rows,
                    ' leaves the result at 0.
                    mAmt = 0
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        End If
                    End If

                Case 7
                    ' Same shape as code 6 but takes the lowest openingbalance among rows with a
                    ' negative closingbalance.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString & " and openingbalance <0 "
                    Else
                        sql = "select min(openingbalance) from " + mtable + " where acno =" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised=1 and closingbalance < 0 "
                    End If
                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-7", sql)
                    mAmt = 0
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        End If
                    End If

                Case 8
                    ' Counterpart of code 6 for positive balances: the current openingbalance
                    ' above zero, or the highest openingbalance among rows with a positive
                    ' closingbalance.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString & " and openingbalance >0 "
                    Else
                        sql = "select max(openingbalance) from " + mtable + " where acno =" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                           "' and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised=1 and closingbalance > 0 "
                    End If
                    data = OpenDataTable(sql, "", True)
                    AddToLog("GetAccountStatistics-8", sql)
                    mAmt = 0
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        End If
                    End If


                Case 9
                    ' Counterpart of code 7 for positive balances. The appended sql is still empty
                    ' at this point, so the text holds just this query.
                    If mStartDate = mWorkingDate Then
                        sql = "select openingbalance from accounts  where acno =" + AccountNumber.ToString & " and openingbalance >0 "
                    Else
                        sql = sql + "select min(openingbalance) from " + mtable + " where acno =" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised=1 and closingbalance > 0 "
                    End If
                    ' Logged before the query runs, so the text is recorded even if OpenDataTable
                    ' throws. Codes 1 to 8 log only after a successful run.
                    AddToLog("GetAccountStatistics-9", sql)
                    data = OpenDataTable(sql, "", True)
                    mAmt = 0
                    If data.Rows.Count > 0 Then
                        If Not IsDBNull(data.Rows(0).Item(0)) Then
                            mAmt = data.Rows(0).Item(0)
                        End If
                    End If
                Case 10
                    If mEndDate = mWorkingDate Then
                        ' Counts the working day's rows with crdr 4 through 6, using the same
                        ' date, status and authorised filters as the sums.
                        sql = "select count(*) from dailytransactions where acno=" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" + _
                            4.ToString + " and crdr <=" + 6.ToString
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        sql = sql & " union all "
                    End If

                    If mStartDate <> mWorkingDate Then
                        sql = sql + "select count(*) from " + mtable + " where acno=" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" + _
                            4.ToString + " and crdr <=" + 6.ToString
                    End If
                    AddToLog("GetAccountStatistics-10", sql)
                    data = OpenDataTable(sql, "", True)
                    mAmt = 0
                    ' The two counts are added, so 3 rows today and 12 in the earlier table give
                    ' mAmt = 15.
                    If data.Rows.Count > 1 Then
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                        mAmt += IIf(IsDBNull(data.Rows(1).Item(0)), 0, data.Rows(1).Item(0))
                    Else
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                    End If
                Case 11
                    If mEndDate = mWorkingDate Then
                        ' Same as code 10 but counts rows with crdr at most 3.
                        sql = "select count(*) from dailytransactions where acno=" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr <=" + _
                            3.ToString
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        sql = sql & " union all "
                    End If

                    If mStartDate <> mWorkingDate Then
                        sql = sql + "select count(*) from " + mtable + " where acno=" + AccountNumber.ToString & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & _
                            "' and '" & GetDateStringForSQL(mEndDate, False) & "' and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr <=" + _
                            3.ToString
                    End If
                    AddToLog("GetAccountStatistics-11", sql)
                    data = OpenDataTable(sql, "", True)
                    mAmt = 0
                    ' Adds the two counts as code 10 does, with each null treated as 0.
                    If data.Rows.Count > 1 Then
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                        mAmt += IIf(IsDBNull(data.Rows(1).Item(0)), 0, data.Rows(1).Item(0))
                    Else
                        mAmt = IIf(IsDBNull(data.Rows(0).Item(0)), 0, data.Rows(0).Item(0))
                    End If
            End Select
            ' Reached after any case, including an unmatched code, so True only signals that no
            ' exception occurred, not that a value was found.
            Return True
        Catch ex As Exception
            ' Every failure, from SQL building to data access, is passed through LANVOVEXError
            ' with the method name and g_modName, and the result is thrown to the caller.
            Throw LANVOVEXError(ex, "GetAccountStatistics", g_modName, True)
        End Try
    End Function


End Class
