' Builds and runs read-only SQL queries for interest calculation. They cover clearing credits that
' already have a credit date or are still pending for an account, savings credit-rate patterns and
' their change history, and per-account rate rows by rate type. Each public function builds one
' SQL string from account numbers, branch and field codes, and dates formatted with
' SQLDATEFORMAT(False) and usCulture, then passes it to OpenDataTable with TableName and returns
' the DataTable. On SQL Server, GetTrnClgDetails also creates session temp tables before its main
' query. Any exception is wrapped by LANVOVEXError with the function name and gModuleName and
' rethrown, so callers get either the table or that wrapped error.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dIntCalc
	Inherits DataCommon
	
	'Module Name
	
	'Table & View Name

    Public Function GetTrnClgDetails(ByVal pdblAcNo As Double, ByVal pForDt As Date, _
                                     Optional ByVal pBasetype As Short = 0) As DataTable

        ' Returns the account's clearing credits whose credit date differs from their transaction
        ' date, from pForDt onward, summed per trndate, crdr, type, creditdate and
        ' returnindicator. Rows come from the daily table, then from the month table for pForDt's
        ' month, then from the following month's table, each month table only if it exists.
        Dim mSql As String
        Dim mTmpStr As String
        Dim mSql11 As String
        Dim mTrnTbl As String
        Dim mTmpTbl As String
        Dim mRecPayDtTmpTbl As String

        Dim mRs As DataTable

        Try
            mSql = ""
            mSql11 = ""
            ' DBType picks the dialect. SQL Server first copies the account's crdr=3 rows into
            ' session temp tables, while Oracle puts the same selection inline as a subquery in
            ' each union part.
            Select Case DBType
                Case DataBaseTypeEnum.SQLServer
                    ' The # prefix makes a SQL Server local temporary table that only this
                    ' connection's session can see. The name adds the 12-hour time as hhmmss and a
                    ' number from 0 to 999 from Rnd, so a call at 02:15:30 with Rnd returning
                    ' 0.4567 gives #tmpAcDailyTbl021530456.
                    mTmpTbl = "#tmpAcDailyTbl" & Microsoft.VisualBasic.Now.ToString("hhmmss") & Int(Rnd() * 1000)
                    ' Copies the account's crdr=3 daily rows whose branchcode differs from
                    ' transactioncode and that have no TDBatchNumber. Their scroll id, date and
                    ' transaction code later pick out the credit legs of the same scroll.
                    mSql = "select Auto,scrollid,trndate,TransactionCode,acno into " & mTmpTbl & _
                            " from dailytransactions where crdr=3 and branchcode<>transactioncode and tdbatchnumber is null" & _
                            " and acno=" & pdblAcNo

                    ' This SELECT INTO must run before the union below, because that query joins
                    ' to mTmpTbl by name.
                    ExecuteQuery(mSql, False, 180)

                    ' Month table name for pForDt's own month. It is joined only after
                    ' CheckTableExists confirms it is there.
                    mTrnTbl = GetTrnMonthTableName(pForDt, False)
                    ' First union part: the account's own credit rows (crdr=2, type below 30) in
                    ' the daily table from pForDt on, joined to their clearing details on auto,
                    ' branchcode and trndate. Only rows that already have a creditdate different
                    ' from trndate are kept, and amount is summed per group.
                    mTmpStr = " select  a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, dailytransactions b " & _
                                " where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "b.acno = " & pdblAcNo & " group by  a.trndate , b.crdr, a.Type, a.creditdate, a.returnindicator   "

                    ' Second part: credit rows that share scroll id, date and transaction code
                    ' with a copied crdr=3 row of this account. There is no b.acno filter here, so
                    ' credits posted under another account in the same scroll are included. UNION
                    ' ALL keeps every grouped row from each part without merging them.
                    mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, dailytransactions b," & mTmpTbl & " m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  " & _
                                "and a.trndate = b.trndate  and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null" & _
                                " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "

                    ' Both parts are repeated against the month table only when it exists, each
                    ' time with a new temp table built from that month table for the scroll match.
                    If CheckTableExists(mTrnTbl, False) Then
                        ' The prefix differs from the daily temp table's, so the two names cannot
                        ' clash even when built in the same second with the same Rnd draw.
                        mRecPayDtTmpTbl = "#tmpAcMonthlyTbl11" & Microsoft.VisualBasic.Now.ToString("hhmmss") & Int(Rnd() * 1000)
                        ' Same crdr=3 selection as the daily temp table, but drawn from the month
                        ' table.
                        mSql11 = "select Auto,scrollid,trndate,TransactionCode,acno into " & mRecPayDtTmpTbl & " from " & mTrnTbl & _
                               " where crdr=3 and branchcode<>transactioncode and tdbatchnumber is null and acno=" & pdblAcNo

                        ExecuteQuery(mSql11, False, 180)

                        mTmpStr = mTmpStr & " union all "
                        mTmpStr = mTmpStr & " select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount from trnclgdetails a, " & _
                                 mTrnTbl & " b  where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                 "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "'  and  b.crdr=2 and b.type<30 and " & _
                                 "a.creditdate is not null and  a.creditdate<> b.trndate and b.acno = " & pdblAcNo & _
                                 " group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator  "

                        mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, " & _
                                mTrnTbl & " b," & mRecPayDtTmpTbl & " m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  " & _
                                "and a.trndate = b.trndate  and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "
                    End If

                    ' The following month is read as well because trndate has only a lower bound.
                    ' For pForDt of 31 Jan, AddMonths(1) gives 28 or 29 Feb, still February, so
                    ' the daily table, January and February are all searched.
                    mTrnTbl = GetTrnMonthTableName(pForDt.AddMonths(1), False)
                    If CheckTableExists(mTrnTbl, False) Then
                        ' The prefix 22 keeps this temp table distinct from the 11 one created
                        ' earlier in the same call.
                        mRecPayDtTmpTbl = "#tmpAcMonthlyTbl22" & Microsoft.VisualBasic.Now.ToString("hhmmss") & Int(Rnd() * 1000)
                        mSql11 = "select Auto,scrollid,trndate,TransactionCode,acno into " & mRecPayDtTmpTbl & " from " & mTrnTbl & _
                               " where crdr=3 and branchcode<>transactioncode and tdbatchnumber is null and acno=" & pdblAcNo

                        ExecuteQuery(mSql11, False, 180)

                        mTmpStr = mTmpStr & " union all "
                        mTmpStr = mTmpStr & " select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount from trnclgdetails a, " & _
                                 mTrnTbl & " b  where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                 "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "'  and  b.crdr=2 and b.type<30 and " & _
                                 "a.creditdate is not null and  a.creditdate<> b.trndate and b.acno = " & pdblAcNo & _
                                 " group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator  "

                        mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, " & _
                                mTrnTbl & " b," & mRecPayDtTmpTbl & " m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  " & _
                                "and a.trndate = b.trndate  and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "
                    End If

                ' Oracle builds the same union, but each scroll match uses an inline subquery over
                ' the same source table. Nothing is created beforehand and ExecuteQuery is not
                ' called.
                Case DataBaseTypeEnum.Oracle

                    ' Passes True where the SQL Server branch passes False when naming the month
                    ' table, and checks existence with the single-argument form of
                    ' CheckTableExists.
                    mTrnTbl = GetTrnMonthTableName(pForDt, True)
                    mTmpStr = " select  a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, dailytransactions b " & _
                                " where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "b.acno = " & pdblAcNo & " group by  a.trndate , b.crdr, a.Type, a.creditdate, a.returnindicator   "

                    mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, dailytransactions b, (select Auto,scrollid,trndate,TransactionCode,acno from dailytransactions " & _
                                "where crdr=3 and branchcode<>transactioncode and tdbatchnumber is null and acno=" & pdblAcNo & _
                                ") m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  " & _
                                "and a.trndate = b.trndate  and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null" & _
                                " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "

                    ' Same two parts as the SQL Server month block, with the crdr=3 selection
                    ' taken inline from mTrnTbl.
                    If CheckTableExists(mTrnTbl) Then
                        mTmpStr = mTmpStr & " union all "
                        mTmpStr = mTmpStr & " select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount from trnclgdetails a, " & _
                                 mTrnTbl & " b  where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                 "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "'  and  b.crdr=2 and b.type<30 and " & _
                                 "a.creditdate is not null and  a.creditdate<> b.trndate and b.acno = " & pdblAcNo & _
                                 " group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator  "

                        mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, " & _
                                mTrnTbl & " b, (select Auto,scrollid,trndate,TransactionCode,acno from " & mTrnTbl & " where crdr=3 and branchcode<>transactioncode and " & _
                                "tdbatchnumber is null and acno=" & pdblAcNo & ") m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  " & _
                                "and a.trndate = b.trndate  and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null" & _
                                " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "
                    End If

                    ' Following month for Oracle, mirroring the SQL Server branch.
                    mTrnTbl = GetTrnMonthTableName(pForDt.AddMonths(1), True)
                    If CheckTableExists(mTrnTbl) Then
                        mTmpStr = mTmpStr & " union all "
                        mTmpStr = mTmpStr & " select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount from trnclgdetails a, " & _
                                 mTrnTbl & " b  where a.auto = b.auto  and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                 "and b.trndate >= '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "'  and  b.crdr=2 and b.type<30 and " & _
                                 "a.creditdate is not null and  a.creditdate<> b.trndate and b.acno = " & pdblAcNo & _
                                 " group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator  "

                        mTmpStr = mTmpStr & " union all  select  a.trndate, b.crdr,a.type,a.creditdate, a.returnindicator , sum(amount) As amount " & _
                                "from trnclgdetails a, " & mTrnTbl & " b, (select Auto,scrollid,trndate,TransactionCode,acno from " & _
                                mTrnTbl & " where crdr=3 and branchcode<>transactioncode and tdbatchnumber is null and acno=" & pdblAcNo & _
                                ") m   where a.auto = b.auto  " & _
                                "and a.branchcode = b.branchcode  and a.trndate = b.trndate  and b.trndate >= '" & _
                                pForDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                                "' and  b.crdr=2 and b.type<30 and a.creditdate is not null and  a.creditdate<> b.trndate and " & _
                                "TDBatchNumber is null" & _
                                " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.TransactionCode=m.TransactionCode " & _
                                "group by  a.trndate, b.crdr, a.Type, a.creditdate, a.returnindicator "
                    End If
            End Select

            ' The whole union runs as one statement. Every part returns the same six columns:
            ' trndate, crdr, type, creditdate, returnindicator and the summed amount.
            mRs = OpenDataTable(mTmpStr, TableName, True)

            GetTrnClgDetails = mRs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnClgDetails", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists the account's individual credit rows (crdr=2, type below 30) from pForDt on whose
    ''' clearing detail has no creditdate yet, one row per transaction with no summing. pForDt is an
    ''' Object converted with CDate, so a value CDate cannot convert raises an error that the Catch
    ''' wraps and rethrows.
    ''' </summary>
    Public Function GetPendingClgDetails(ByVal pdblAcNo As Double, ByVal pForDt As Object, Optional ByVal pTmpView As String = "") As DataTable

        Dim mSql As String
        Dim mRs As DataTable

        Try
            ' When pTmpView is given, it replaces monthlytrnview as the month source and also
            ' switches on the scroll-matched parts appended later. It must not be Nothing, because
            ' Trim is called on it.
            If pTmpView.Trim <> "" Then
                mSql = " select  a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator, b.amount " & _
                        "from trnclgdetails a, " & pTmpView & " b where a.auto = b.auto and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                        "and b.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.crdr=2" & _
                        " and b.type<30 and a.creditdate is null  and b.acno = " & pdblAcNo

            Else
                ' Default month source when no view name is passed.
                mSql = " select  a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator, b.amount " & _
                        "from trnclgdetails a, monthlytrnview b where a.auto = b.auto and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                        "and b.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.crdr=2" & _
                        " and b.type<30 and a.creditdate is null  and b.acno = " & pdblAcNo

            End If
            ' The daily table is always included, whether or not pTmpView is given.
            mSql = mSql & " Union All "
            mSql = mSql & " select  a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator, b.amount " & _
                        "from trnclgdetails a, dailytransactions b where a.auto = b.auto and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                        "and b.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' and  b.crdr=2" & _
                        " and b.type<30 and a.creditdate is null  and b.acno = " & pdblAcNo

            ' Scroll-matched parts, added only when pTmpView is given: credit rows sharing scroll
            ' id, date and transaction code with this account's crdr=3 rows that have a different
            ' branchcode and no TDBatchNumber, taken from pTmpView and from the daily table. These
            ' parts filter on a.acno from the clearing details rather than b.acno. When pTmpView
            ' is empty, no such rows come from monthlytrnview.
            If pTmpView.Trim <> "" Then
                mSql = mSql & " Union All "
                mSql = mSql & "select a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator, b.amount " & _
                            " from trnclgdetails a, " & pTmpView & " b, " & _
                                "  (select scrollid,trndate,transactioncode,acno from " & pTmpView & _
                                " where crdr=3 and acno=" & pdblAcNo & " and branchcode<>transactioncode and tdbatchnumber is null)" & _
                                " m  where a.auto = b.auto and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                "and b.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "'   and b.type<30   " & _
                            "and a.creditdate is null  " & _
                            "and b.crdr=2 and TDBatchNumber is null " & _
                            " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.transactioncode=m.transactioncode" & _
                            " and a.acno=" & pdblAcNo & "  and a.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                            " union all  select a.trndate, b.crdr, a.type,a.creditdate, a.returnindicator, b.amount  " & _
                               " from trnclgdetails a, dailytransactions b, " & _
                                "  (select scrollid,trndate,transactioncode,acno from Dailytransactions" & _
                                " where crdr=3 and acno=" & pdblAcNo & " and branchcode<>transactioncode and tdbatchnumber is null)" & _
                                " m  where a.auto = b.auto and a.branchcode = b.branchcode  and a.trndate = b.trndate  " & _
                                "and b.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "'   and b.type<30   " & _
                            "and a.creditdate is null  " & _
                            "and b.crdr=2 and TDBatchNumber is null " & _
                            " and b.ScrollID = m.ScrollID and b.trndate=m.TrnDate and b.transactioncode=m.transactioncode" & _
                            " and a.acno=" & pdblAcNo & "  and a.trndate >= '" & CDate(pForDt).ToString(SQLDATEFORMAT(False), usCulture) & "'"
            End If

            ' Columns match GetTrnClgDetails, but amount here is each row's own b.amount, not a
            ' group sum.
            mRs = OpenDataTable(mSql, TableName, True)

            GetPendingClgDetails = mRs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingClgDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches CreditRatePattern rows whose code is in pPatternId and whose date range overlaps
    ''' pFromDt to pToDt at any point. pPatternId is only read, never changed.
    ''' </summary>
    Public Function GetCrRatePatForSB(ByVal pFromDt As Date, ByVal pToDt As Date, ByRef pPatternId() As Object) As DataTable
        Dim mRs As DataTable
        Dim mPatternList As String
        Dim mBound As Object
        Dim mIndx As Integer
        Dim mSql As String

        Try
            mPatternList = ""
            ' UBound is -1 for an empty array, 0 for one element and n-1 for n elements. A Nothing
            ' array makes UBound throw, and the Catch wraps that error.
            mBound = UBound(pPatternId)
            ' For the ids 3, 7 and 12, mBound is 2 and the loop builds (3,7,12), with a comma
            ' after every id but the last.
            If mBound > 0 Then
                mPatternList = "("
                For mIndx = 0 To mBound
                    mPatternList = mPatternList & FormatPatternCode(pPatternId(mIndx))
                    If mIndx < mBound Then mPatternList = mPatternList & ","
                Next

                mPatternList = mPatternList & ")"
            ElseIf mBound = 0 Then
                mPatternList = "(" & FormatPatternCode(pPatternId(0)) & ")"
            Else
                ' An empty array gives IN (NULL). That matches no row, because a comparison with
                ' NULL is never true, so the query returns an empty table instead of failing on an
                ' empty list.
                mPatternList = "(NULL)"
            End If

            ' dbHelper supplies the SELECT for CreditRatePattern, and the WHERE clause is appended
            ' to it.
            mSql = dbHelper.GetSelectQuery("CreditRatePattern")
            ' Together the four tests catch every overlap: pattern start or end inside the period,
            ' or period start or end inside the pattern. For a pattern from 1 Jan to 30 Jun and a
            ' period from 1 Mar to 31 Mar, only the third test holds. BETWEEN includes both ends,
            ' and a NULL EndingDate makes its tests unknown, so such a row can match only through
            ' StartingDate.
            mSql = mSql & " where  ((StartingDate Between  '" & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and  '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & " or  endingdate Between  '" & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and  '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & ") or ('" & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate " & _
                    " and  EndingDate "
            mSql = mSql & " or '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate  and  EndingDate" & ")) "
            ' Applied outside the bracketed date group, so the code filter holds for all four date
            ' tests.
            mSql = mSql & " and code in  " & mPatternList

            mRs = OpenDataTable(mSql, TableName, True)

            GetCrRatePatForSB = mRs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrRatePatForSB", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Passes each id through Decimal so that only numeric text reaches the IN list, parsing and
    ''' formatting with usCulture. The inputs 7, 7.0 and "7" all give 7, Nothing gives 0, and text
    ''' that is not a number throws FormatException.
    ''' </summary>
    Private Function FormatPatternCode(ByVal pCode As Object) As String
        Return Convert.ToDecimal(pCode, usCulture).ToString(usCulture)
    End Function
    ''' <summary>
    ''' Returns a one-row, one-column table with the highest batchid in changehistory for this
    ''' branch and field, with tablecode 3 and corrdate on or before pStDt. If no row qualifies, the
    ''' value is DBNull, because MAX over no rows yields NULL. Unlike GetCrRatePatChangeInPrd, it
    ''' does not filter on authorised.
    ''' </summary>
    Public Function GetCrRatePatOnStartDt(ByVal pStDt As Date, ByVal pBrCode As Integer, ByVal pFldId As Short) As DataTable
        Dim mRs As DataTable
        Dim mSql As String

        Try
            mSql = " Select max(batchid) from changehistory " & _
                    " where corrdate <= '" & pStDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and branchcode = " & pBrCode & " and fieldcode = " & pFldId & " and tablecode = " & 3
            mRs = OpenDataTable(mSql, TableName, True)

            GetCrRatePatOnStartDt = mRs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrRatePatOnStartDt", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns full changehistory rows for the branch and field with tablecode 3, authorised = 1
    ''' and corrdate from pStDt through pEndDt inclusive. No ORDER BY is added, so row order is
    ''' whatever the database returns.
    ''' </summary>
    Public Function GetCrRatePatChangeInPrd(ByVal pStDt As Date, ByVal pEndDt As Date, ByVal pBrCode As Integer, _
                                            ByVal pFldId As Short) As DataTable
        Dim mRs As DataTable
        Dim mSql As String

        Try
            mSql = dbHelper.GetSelectQuery("changehistory")
            mSql = mSql & " where fieldcode = " & pFldId & " and authorised = 1 " & _
            " and corrDate is not null " & _
                " and corrdate between '" & pStDt.ToString(SQLDATEFORMAT(False), usCulture) & _
                "'  and '" & pEndDt.ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                " and branchcode = " & pBrCode & " and tablecode = " & 3
            mRs = OpenDataTable(mSql, TableName, True)

            GetCrRatePatChangeInPrd = mRs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrRatePatChangeInPrd", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns IntRateMaster rows for the account with ratetype 2 and Auto above 0 whose
    ''' StartingDate to EndingDate range overlaps pFromDate to pToDate, using the same four overlap
    ''' tests as GetCrRatePatForSB.
    ''' </summary>
    Public Function GetDrRatePat(ByVal pAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Dim mRs As DataTable
        Dim mSql As String
        Try
            ' The overlap tests sit in one bracketed group after acno, so the ORs stay inside the
            ' account filter. Without the brackets, a row of another account whose period covered
            ' pFromDate would match.
            mSql = dbHelper.GetSelectQuery("IntRateMaster") & " where acno = " & pAcno & _
                        " and ( StartingDate Between  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                            "'  and  '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & " or  endingdate Between  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and  '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & " or '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate " & _
                    " and  EndingDate "
            mSql = mSql & " or '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate " & _
                    " and  EndingDate )"
            ' Auto > 0 is applied here but not in GetAgClRatePat.
            mSql = mSql & " and ratetype = " & 2 & " and Auto >0 "
            mRs = OpenDataTable(mSql, TableName, True)


            GetDrRatePat = mRs


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDrRatePat", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Same query shape as GetDrRatePat but for ratetype 4 and with no Auto condition, so every
    ''' overlapping ratetype 4 row of the account is returned.
    ''' </summary>
    Public Function GetAgClRatePat(ByVal pAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Dim mRs As DataTable
        Dim mSql As String
        Try
            mSql = dbHelper.GetSelectQuery("IntRateMaster") & " where acno = " & pAcno & _
                        " and ( StartingDate Between  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                            "'  and  '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & " or  endingdate Between  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                    "'  and  '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
            mSql = mSql & " or '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate " & _
                    " and  EndingDate "
            mSql = mSql & " or '" & pToDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Between   StartingDate " & _
                    " and  EndingDate )"
            mSql = mSql & " and ratetype = " & 4
            mRs = OpenDataTable(mSql, TableName, True)


            GetAgClRatePat = mRs


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgClRatePat", gModuleName, True)
        End Try

    End Function

End Class
