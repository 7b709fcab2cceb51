' Builds a deposit report that groups deposits by term length into slabs. It normalises the scheme
' list and assembles one SQL union, with a row per slab and a closing Other Range row. It runs
' that query and binds the rows, together with header text, to Crystal report 10139. When the
' report date equals the working date, balances come straight from depositmaster. For any other
' date, deposits are filtered by their opening, renewal and closing dates, and with mIsRD the
' credits posted after the date are subtracted. Two further methods serve a period-wise table, and
' each public method rethrows any exception through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns report 10139 filled with one row per slab, or Nothing with blnData False when no row
    ''' comes back. mSlabs is read by index 0 to 5 as ascending upper limits in days, and a zero
    ''' ends the list. Term length is perioddays plus periodmonth times 30, so a deposit of 3 months
    ''' and 10 days counts as 100 days. Deposits in open-ended FD schemes (basetype 6, IsOpenEndedFD
    ''' 1) fall outside every slab and are counted only in the closing Other Range row.
    ''' </summary>
    Public Function GetDayWiseBal(ByRef blnData As Boolean, _
                                  ByVal mStDate As Date, _
                                  ByVal mSelAcID As String, _
                                  ByVal mSelAcTypeName As String, _
                                  ByVal mworkingdate As Date, _
                                  ByVal mbranchcode As Short, _
                                   ByVal userid As String, _
                                   ByVal terminalid As Integer, _
                                  Optional ByVal STitle As String = "", _
                                  Optional ByVal mSlabs As Object = Nothing, _
                                  Optional ByVal mIsRD As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQL As String
        Dim i As Integer
        Dim J As Integer
        Dim mStrTrnMonth As String
        Dim mRDCredit As String
        Dim DataTable As New System.Data.DataTable
        Dim mclsCallReport As clsCallReport = New clsCallReport
        Dim mSQLFinal As String
        Try
            ' When GetReport returns False no query runs. DataTable stays the empty table created
            ' above, so the method ends with Nothing and blnData False.
            If mclsCallReport.GetReport(10139, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal, True) Then

                SQL = ""
                ' Rebuilds the id list as plain integers before it is placed inside every scheme
                ' in (...) clause; a non-numeric entry throws here.
                mSelAcID = GetSchemeIdList(mSelAcID)

                ' Report date equals the working date: amounts are taken as they stand in
                ' depositmaster, and no transaction table is read.
                If mStDate = mworkingdate Then

                    '********* Opening Balance Ac As On Work Date
                    For i = 0 To 5
                        ' Example: slabs 90, 180, 365, 0 give rows 0 To 90, 91 To 180 and 181 To
                        ' 365, and the loop stops at the zero.
                        J = CInt(mSlabs(i))
                        ' A zero in the first slab yields a single > 0 row covering every term
                        ' length. A zero later ends the list with the rows built so far.
                        If J = 0 Then
                            If i = 0 Then
                                SQL = SQL & " select ' > 0 ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) > =0  and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1)"
                            End If
                            Exit For
                        ElseIf i = 0 Then
                            ' The first slab assigns rather than appends, so it starts the union.
                            ' Each later slab begins one day past the previous limit, so the
                            ' ranges do not overlap.
                            SQL = "select '0 To " & J & "' as heading,count(*) TotalRec ,sum(depositamount) TotalAmt " & _
                                    " from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0 and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) <= " & J
                        Else
                            SQL = SQL & " union all select ' " & (CInt(mSlabs(i - 1)) + 1) & " To " & J & " ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt" & _
                            " from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) between " & (CInt(mSlabs(i - 1)) + 1) & " and " & J
                        End If
                    Next
                    ' Index 0 always produces a row, so by this point SQL holds at least one
                    ' select and the separator is added before Other Range.
                    If SQL = "" Then
                    Else
                        SQL = SQL & " union all "
                    End If
                    ' Other Range counts only the open-ended FD schemes that every slab query
                    ' excluded, and it applies no term-length filter.
                    SQL = SQL & " select ' Other Range ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and scheme  in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) "
                    ' mSQLFinal has not been assigned before this; concatenating onto Nothing
                    ' yields just SQL.
                    mSQLFinal = mSQLFinal & SQL
                Else
                    ' Any other date: a report date in the working month reads that month's table
                    ' from GetTrnMonthTableName, otherwise Monthlytransactions. The choice affects
                    ' only the mIsRD credit join.
                    If mStDate.Month = mworkingdate.Month And mStDate.Year = mworkingdate.Year Then
                        mStrTrnMonth = GetTrnMonthTableName(mStDate, True)
                    Else
                        mStrTrnMonth = "Monthlytransactions"
                    End If
                    ' With mIsRD, each slab row shows depositamount less the joined per-deposit
                    ' credits, which gives the amount as it stood on the report date. For example,
                    ' a 5000 deposit with 1000 credited later counts as 4000.
                    If mIsRD = True Then
                        ' Every row below subtracts the same per-deposit credits: month-table rows
                        ' after the report date plus all dailytransactions rows.
                        mRDCredit = " left outer join (select Acno,DepositNumber,sum(TrnAmt) as TrnAmt from " & _
                                    " (select Acno,DepositNumber," & GetIsNullForSQL() & "(sum(Amount),0) as TrnAmt from " & mStrTrnMonth & " where crdr <4 and trndate >'" & GetDateStringForSQL(mStDate, False) & "' and actype in (" & mSelAcID & " ) and status = 0 and type <26 and authorised = 1" & _
                                    " group by acno,DepositNumber " & _
                                    "  union all " & _
                                    "select Acno,DepositNumber," & GetIsNullForSQL() & "(sum(Amount),0) as TrnAmt from dailytransactions   where crdr <4  and actype in (" & mSelAcID & " ) and status = 0 and type <26 and authorised = 1 group by acno,DepositNumber ) " & _
                                    " u group by Acno,DepositNumber ) l  on d.acno =l.acno and d.depositnumber =l.depositnumber "

                        For i = 0 To 5
                            ' The CLng result is stored in the Integer J, so a slab limit beyond
                            ' Integer range raises an overflow here.
                            J = CLng(mSlabs(i))
                            If J = 0 Then
                                If i = 0 Then
                                    ' Besides the closure test, deposits with depositdate after
                                    ' the report date are left out. Renewed deposits (status 3)
                                    ' count only once renewaldate is on or before that date.
                                    SQL = SQL & " select ' > 0 ' as heading,count(*) TotalRec,sum(depositamount) - " & GetIsNullForSQL() & "(sum(l.TrnAmt),0) TotalAmt from depositmaster d " & mRDCredit & _
                                          " where scheme in (" & mSelAcID & " )  and (" & GetIsNullForSQL() & "(status,0) <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) ) " & _
                                          " and depositamount > 0  and depositdate <='" & GetDateStringForSQL(mStDate, False) & "' and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) > =0  and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1)"
                                End If
                                Exit For
                            ElseIf i = 0 Then
                                SQL = "select '0 To " & J & "' as heading,count(*) TotalRec ,sum(depositamount) - " & GetIsNullForSQL() & "(sum(l.TrnAmt),0) TotalAmt " & _
                                      " from depositmaster d " & mRDCredit & _
                                      " where scheme in (" & mSelAcID & " )  and (" & GetIsNullForSQL() & "(status,0) <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) ) " & _
                                      " and depositamount > 0 and depositdate <='" & GetDateStringForSQL(mStDate, False) & "' and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) <= " & J
                            Else
                                SQL = SQL & " union all select ' " & (CInt(mSlabs(i - 1)) + 1) & " To " & J & " ' as heading,count(*) TotalRec,sum(depositamount) - " & GetIsNullForSQL() & "(sum(l.TrnAmt),0) TotalAmt" & _
                                      " from depositmaster d " & mRDCredit & _
                                      " where scheme in (" & mSelAcID & " )  and (" & GetIsNullForSQL() & "(status,0) <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) ) " & _
                                      " and depositamount > 0  and depositdate <='" & GetDateStringForSQL(mStDate, False) & "' and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) between " & (CInt(mSlabs(i - 1)) + 1) & " and " & J
                            End If
                        Next
                        If SQL = "" Then
                        Else
                            SQL = SQL & " union all "
                        End If
                        ' This Other Range row carries the same join but totals depositamount
                        ' alone, so the credits do not change its amount.
                        SQL = SQL & " select ' Other Range ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt" & _
                              " from depositmaster d " & mRDCredit & _
                              " where scheme in (" & mSelAcID & " )  and (" & GetIsNullForSQL() & "(status,0) <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and scheme  in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) "
                        mSQLFinal = mSQLFinal & SQL
                    Else
                        For i = 0 To 5
                            J = CLng(mSlabs(i))
                            If J = 0 Then
                                If i = 0 Then
                                    ' Without mIsRD no transactions are read. A deposit qualifies
                                    ' when the later of dateofdeposit and depositdate falls on or
                                    ' before the report date, and the case where dateofdeposit is
                                    ' later applies only to status 1.
                                    SQL = SQL & " select ' > 0 ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and ((status = 1 and dateofdeposit > depositdate and dateofdeposit <='" & GetDateStringForSQL(mStDate, False) & "' )  or (dateofdeposit <= depositdate and depositdate <='" & GetDateStringForSQL(mStDate, False) & "')) and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) > =0  and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1)"
                                End If
                                Exit For
                            ElseIf i = 0 Then
                                SQL = "select '0 To " & J & "' as heading,count(*) TotalRec ,sum(depositamount) TotalAmt " & _
                                      " from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0 and ((status = 1 and dateofdeposit > depositdate and dateofdeposit <='" & GetDateStringForSQL(mStDate, False) & "' )  or (dateofdeposit <= depositdate and depositdate <='" & GetDateStringForSQL(mStDate, False) & "')) and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) <= " & J
                            Else
                                SQL = SQL & " union all select ' " & (CInt(mSlabs(i - 1)) + 1) & " To " & J & " ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt" & _
                                 " from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and ((status = 1 and dateofdeposit > depositdate and dateofdeposit <='" & GetDateStringForSQL(mStDate, False) & "' )  or (dateofdeposit <= depositdate and depositdate <='" & GetDateStringForSQL(mStDate, False) & "')) and (" & GetIsNullForSQL() & "(status,0) <> 3  or (" & GetIsNullForSQL() & "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(mStDate, False) & "')) and scheme not in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) and " & GetIsNullForSQL() & "(perioddays,0) + (" & GetIsNullForSQL() & "(periodmonth,0) * 30) between " & (CInt(mSlabs(i - 1)) + 1) & " and " & J
                            End If
                        Next
                        If SQL = "" Then
                        Else
                            SQL = SQL & " union all "
                        End If
                        SQL = SQL & " select ' Other Range ' as heading,count(*) TotalRec,sum(depositamount) TotalAmt from depositmaster where scheme in (" & mSelAcID & " )  and (status <> 9  or (" & GetIsNullForSQL() & "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(mStDate, False) & "')) )  and depositamount > 0  and scheme  in(select code from accounttype where basetype = 6 and IsOpenEndedFD = 1) "
                        mSQLFinal = mSQLFinal & SQL
                    End If
                End If

                ' Every slab row and the Other Range row come back from this one query, loaded
                ' under the table name DayWiseBal.
                DataTable = OpenDataTable(mSQLFinal, "DayWiseBal", True)
            End If
            ' Logs on every path that reaches here, including when no report was loaded and
            ' mSQLFinal was never set.
            AddToLog("GetDayWiseBal", mSQLFinal)
            If DataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            With mclsCallReport
                ' These object names must exist in the PageHeaderArea1 section of report 10139. A
                ' missing name throws here, and the exception is rethrown through LANVOVEXError.
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = STitle
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtAcTYpe"), TextObject).Text = " Ac Type : " & mSelAcTypeName
                CType(.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                ' The query columns heading, TotalRec and TotalAmt are what the report's first
                ' table receives as its data.
                .m_Report.Database.Tables(0).SetDataSource(DataTable)
            End With
            blnData = True
            Return mclsCallReport.m_Report

        Catch ex As Exception
            ' Every failure leaves through LANVOVEXError, tagged with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetDayWiseBal", g_modName, True)

        End Try
    End Function
    ''' <summary>
    ''' Creates an empty PERIODWISEDEPOSIT table for callers to fill. Type, SrNo and both criteria
    ''' columns are Int16, so they hold values only up to 32767.
    ''' </summary>
    Public Function getTablePeriodWiseDeposit() As System.Data.DataTable
        Dim dt As System.Data.DataTable = Nothing
        Try
            dt = New System.Data.DataTable("PERIODWISEDEPOSIT")
            dt.Columns.Add(New System.Data.DataColumn("Type", GetType(System.Int16)))
            dt.Columns.Add(New System.Data.DataColumn("SrNo", GetType(System.Int16)))
            dt.Columns.Add(New System.Data.DataColumn("FromCriteria", GetType(System.Int16)))
            dt.Columns.Add(New System.Data.DataColumn("ToCriteria", GetType(System.Int16)))
            dt.Columns.Add(New System.Data.DataColumn("CriteriaDescription", GetType(System.String)))
            dt.Columns.Add(New System.Data.DataColumn("Scheme", GetType(System.String)))
            dt.Columns.Add(New System.Data.DataColumn("OpeningBalance", GetType(System.Double)))
            dt.Columns.Add(New System.Data.DataColumn("Amount", GetType(System.Double)))
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getTablePeriodWiseDeposit", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Overload that returns one scheme's total depositamount as at strDate. It counts deposits
    ''' with dateofdeposit on or before that date that were not closed (status 9) by then.
    ''' </summary>
    Public Function getTablePeriodWiseDeposit(ByVal iScheme As Integer, ByVal strDate As Object) As Double
        Dim sql As String = String.Empty
        Try
            ' Concatenation turns strDate into text, so Nothing gives an empty string, and doubled
            ' quotes keep the value inside its SQL literal. The text is used as given rather than
            ' through GetDateStringForSQL, so callers pass it already in a form the database
            ' compares as a date.
            Dim mDateText As String = ("" & strDate).Replace("'", "''")
            sql = " select sum(depositamount) amount from depositmaster " & _
                            " where (status <> 9 or (status = 9 and closingdate > '" & mDateText & "')) " & _
                            " and scheme = " & iScheme & " and dateofdeposit <='" & mDateText & "'"
            ' SUM over no matching rows yields DBNull, which is reported as 0. Otherwise the query
            ' runs a second time on the next line to read the value.
            If IsDBNull(ExecuteScalar(sql, True)) Then
                Return 0
            End If
            ' Val takes the leading number from the scalar's text form and converts it to Double.
            Return CType(Val(ExecuteScalar(sql, True)), Double)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getTablePeriodWiseDeposit", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Normalises a comma-separated scheme list: each item is trimmed of spaces and single quotes
    ''' and reparsed as a Long, so '12', 7 becomes 12,7. An empty string or any non-numeric item
    ''' makes Long.Parse throw FormatException, and an out-of-range item throws OverflowException.
    ''' </summary>
    Private Function GetSchemeIdList(ByVal mIdList As String) As String
        Dim parts() As String = mIdList.Split(","c)
        For k As Integer = 0 To parts.Length - 1
            Dim item As String = parts(k).Trim().Trim("'"c).Trim()
            ' Invariant culture on both the parse and ToString keeps the digits free of group
            ' separators whatever the thread culture is.
            parts(k) = Long.Parse(item, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

End Class
