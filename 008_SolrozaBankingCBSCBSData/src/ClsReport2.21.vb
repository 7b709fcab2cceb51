' Builds a Crystal limit-slab report for accounts whose account type has base type 3, 4 or 5. It
' first copies each qualifying account into a temporary table built for this call, along with its
' balance as of the to-date and its summed limit figures. It then queries that table twice. The
' first query totals limit amounts and counts accounts in up to fifteen bands set by the caller's
' ascending thresholds, and the result becomes fixed-width text on the report. The second returns
' the account rows, which feed the main report and two subreports. The temporary table must exist
' before either query, and the Finally block drops it whatever the outcome.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.CBSData.basGen
Imports CBS = Solroza.Banking.CBS.Functions.Module1_DBUtil
Imports ReportingSources
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Amt1 to Amt14 are upper bounds of consecutive slabs and are expected in ascending order; a
    ''' zero leaves that slab out. pFDate and pTDate limit account opening dates, and pTDate is also
    ''' the balance date. mSacno and mEacno give an inclusive account number range. mWorkingDate
    ''' only appears in header text. mLimitType 3 applies no TodAtInt filter. Returns the populated
    ''' ReportDocument, or Nothing when the report template cannot be loaded.
    ''' </summary>
    Public Function GetLimitWise(ByVal mSacno As Long, ByVal mEacno As Long, ByVal mDetail As Boolean, ByVal Amt1 As Double, ByVal Amt2 As Double, ByVal Amt3 As Double, ByVal Amt4 As Double, ByVal Amt5 As Double, ByVal Amt6 As Double, ByVal Amt7 As Double, ByVal Amt8 As Double, ByVal Amt9 As Double, ByVal Amt10 As Double, ByVal Amt11 As Double, ByVal Amt12 As Double, ByVal Amt13 As Double, ByVal Amt14 As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal pFDate As Date, ByVal pTDate As Date, Optional ByVal mLimitType As Integer = 3) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DR As DataRow
        Dim dTable As New DataTable
        Dim dtSlab As DataTable
        Dim tmpSQL As String
        Dim TotalAmount As Decimal
        Dim TemLimitSlab As String
        Dim j As Short
        Dim mStr As String
        Dim MaxAmt As Decimal
        Dim mRpt As ClsCallReport = New ClsCallReport
        Dim xstr As String = String.Empty

        Try
            GetLimitWise = Nothing
            If DBType = EnumClass.DataBaseTypeEnum.oracle Then
                ' The table name combines the 12-hour time, a random 0-999 and the terminal id so
                ' that parallel runs do not collide. At 02:15:30 with a random 417 on terminal 5
                ' it gives TemLimitSlab0215304175. On Oracle this is a real table, so any leftover
                ' of the same name is dropped first.
                TemLimitSlab = "TemLimitSlab" + Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                DropTableExist(TemLimitSlab, True)
            Else
                ' The leading # makes a SQL Server session-local temporary table, so no pre-drop
                ' is needed.
                TemLimitSlab = "#TemLimitSlab" + Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            End If

            ' Everything that follows runs only when the Crystal template loads. Otherwise the
            ' function keeps the Nothing set above.
            If mRpt.GetReport(79, EnumClass.RptFileTypeEnum.Crystal, True) = True Then

                ' TotalAmount becomes the largest of the fourteen thresholds, starting from zero.
                ' For Amt1=10000, Amt2=50000, Amt3=100000 and the rest 0, it ends as 100000. It
                ' bounds both the open-ended top slab and the detail row filter.
                If TotalAmount < Amt1 Then TotalAmount = Amt1
                If TotalAmount < Amt2 Then TotalAmount = Amt2
                If TotalAmount < Amt3 Then TotalAmount = Amt3
                If TotalAmount < Amt4 Then TotalAmount = Amt4
                If TotalAmount < Amt5 Then TotalAmount = Amt5
                If TotalAmount < Amt6 Then TotalAmount = Amt6
                If TotalAmount < Amt7 Then TotalAmount = Amt7
                If TotalAmount < Amt8 Then TotalAmount = Amt8
                If TotalAmount < Amt9 Then TotalAmount = Amt9
                If TotalAmount < Amt10 Then TotalAmount = Amt10
                If TotalAmount < Amt11 Then TotalAmount = Amt11
                If TotalAmount < Amt12 Then TotalAmount = Amt12
                If TotalAmount < Amt13 Then TotalAmount = Amt13
                If TotalAmount < Amt14 Then TotalAmount = Amt14

                ' Any limit type other than 3 adds a TodAtInt equality to each limitaccount
                ' subquery, so drawing power, limit amount and both dates are computed only from
                ' rows of that type.
                If mLimitType <> 3 Then
                    xstr = " and " & GetIsNullForSQL() & "(TodAtInt,0) = " & mLimitType & ""
                End If


                If DBType = EnumClass.DataBaseTypeEnum.oracle Then

                    ' clearbalance is the closing balance recorded on pTDate. Failing that, it is
                    ' the opening balance on the earliest later balance date, and failing that,
                    ' the account master's current clear balance. limitamt and drpower sum
                    ' limitaccount rows whose status is not 9. Closed accounts (status 9) are kept
                    ' only if they closed after pTDate.
                    tmpSQL = " Create Table " & TemLimitSlab & " AS " _
                        & " select b.acno as sacno,b.acno,s.name, nvl((select closingbalance from balances where acno=s.acno and branchcode=s.branchcode and trndate='" & GetDateStringForSQL(pTDate, False) & "'), " _
                        & " nvl((select openingbalance from balances a1 where acno=s.acno and branchcode=s.branchcode and trndate = " _
                        & "(Select Min(TrnDate) From Balances a2 where a1.acno = a2.acno and a1.branchcode = a2.branchCode and trndate>'" & GetDateStringForSQL(pTDate, False) & "')),b.clearbalance)) clearbalance,b.accumulatedint,b.pendingclg," _
                        & "   c.code,c.alphacode,c.accountname,' ' as crdr,c.code as accode, ' ' as s1,' ' as s2, " _
                        & " (select  sum(drawingpower) from limitaccount where  acno = s.acno and (nvl(status,0)<>9 or status = null) " & xstr & ") as drpower, " _
                        & " (select sum(amount) from limitaccount where acno = s.acno and (nvl(status,0)<>9 or status = null) " & xstr & ") as limitamt, " _
                        & "(select min(Sanctiondate) from limitaccount where acno=s.acno and  " & GetIsNullForSQL() & "(status,0)<>9  " & xstr & " ) as LimitDt,  " _
                        & " (select min(RenewalDate) from limitaccount where acno=s.acno  and  " & GetIsNullForSQL() & "(status,0)<>9  " & xstr & " ) as LimitRnDt, " _
                        & " c.CurrencyCode " _
                        & "   from accounts s ,accountmaster b,accounttype c " _
                        & "where UPPER(c.CurrencyCode) = UPPER(s.CurrencyCode) and  s.AcType = c.Code And s.Acno = b.Acno " _
                        & " and (nvl(s.status,0) <> 9 or (nvl(s.status,0)=9 and s.closingdate > '" & GetDateStringForSQL(pTDate, False) & "')) and c.basetype in (3,4,5) and " _
                        & " s.OpeningDate between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' and " _
                        & " s.acno  between " & mSacno & " and " & mEacno

                Else

                    ' Same selection as the Oracle branch, written for SQL Server. SELECT INTO
                    ' creates the temporary table, and TOP 1 ... ORDER BY trndate picks the
                    ' earliest later opening balance. Currency codes are compared without the
                    ' UPPER applied on Oracle.
                    tmpSQL = "select b.acno as sacno,b.acno,s.name, clearbalance=isnull((select closingbalance from balances where acno=s.acno and branchcode=s.branchcode and trndate='" & GetDateStringForSQL(pTDate, False) & "'), " _
                         & " isnull((select top 1 openingbalance from balances where acno=s.acno and branchcode=s.branchcode and trndate>'" & GetDateStringForSQL(pTDate, False) & "' order by trndate),b.clearbalance)),b.accumulatedint,b.pendingclg," _
                         & "   c.code,c.alphacode,c.accountname,' ' as crdr,c.code as accode, '' as s1,'' as s2, " _
                         & " (select  sum(drawingpower) from limitaccount where  acno = s.acno and (IsNull(status,0)<>9 or status = null) " & xstr & ") as drpower, " _
                         & " (select sum(amount) from limitaccount where acno = s.acno and (IsNull(status,0)<>9 or status = null) " & xstr & ") as limitamt ,  " _
                         & "(select min(Sanctiondate) from limitaccount where acno=s.acno and  " & GetIsNullForSQL() & "(status,0)<>9 " & xstr & ") as LimitDt,  " _
                         & " (select min(RenewalDate) from limitaccount where acno=s.acno  and  " & GetIsNullForSQL() & "(status,0)<>9 " & xstr & ") as LimitRnDt, " _
                         & " c.CurrencyCode  into " & TemLimitSlab & "  " _
                         & " from accounts s ,accountmaster b,accounttype c " _
                         & "where c.CurrencyCode  = s.CurrencyCode and  s.AcType = c.Code And s.Acno = b.Acno " _
                         & " and (IsNull(s.status,0) <> 9 or (IsNull(s.status,0)=9 and s.closingdate > '" & GetDateStringForSQL(pTDate, False) & "')) and c.basetype in (3,4,5) and " _
                         & " s.OpeningDate between '" & GetDateStringForSQL(pFDate, False) & "' and '" & GetDateStringForSQL(pTDate, False) & "' and " _
                         & " s.acno  between " & mSacno & " and " & mEacno

                End If

                ' The two branches differ only in the second argument passed to ExecuteQuery; the
                ' table must exist before the slab and detail queries below read it.
                If DBType = EnumClass.DataBaseTypeEnum.oracle Then
                    ExecuteQuery(tmpSQL, True, 180)
                Else : ExecuteQuery(tmpSQL, False, 180)
                End If

                ' Builds one aggregate row in which aN is the sum of limit amounts in slab N and
                ' bN is the number of accounts in it. A null limit counts as 0, so it always falls
                ' in slab 1, which takes every limit up to and including Amt1.
                mStr = "Select " _
                    & "sum(case when " & GetIsNullForSQL() & "(limitamt,0) <= " & Amt1 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a1" _
                    & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) <= " & Amt1 & " then 1 else 0 end) b1 "

                ' Each later slab is the half-open range above the previous threshold up to this
                ' one. With Amt1=10000 and Amt2=50000, a 30000 limit adds 30000 to a2 and 1 to b2.
                ' A zero threshold drops its slab's columns, and the next slab still starts from
                ' that zero.
                If Amt2 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt1 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt2 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a2 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt1 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt2 & " then 1 else 0 end) b2 "
                End If

                If Amt3 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt2 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt3 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a3 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt2 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt3 & " then 1 else 0 end) b3 "
                End If

                If Amt4 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt3 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt4 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a4 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt3 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt4 & " then 1 else 0 end) b4 "
                End If

                If Amt5 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt4 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt5 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a5 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt4 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt5 & " then 1 else 0 end) b5 "
                End If

                If Amt6 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt5 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt6 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a6 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt5 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt6 & " then 1 else 0 end) b6 "
                End If

                If Amt7 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt6 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt7 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a7 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt6 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt7 & " then 1 else 0 end) b7 "
                End If

                If Amt8 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt7 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt8 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a8 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt7 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt8 & " then 1 else 0 end) b8 "
                End If

                If Amt9 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt8 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt9 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a9 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt8 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt9 & " then 1 else 0 end) b9 "
                End If

                If Amt10 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt9 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt10 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a10 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt9 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt10 & " then 1 else 0 end) b10 "
                End If

                If Amt11 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt10 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt11 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a11 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt10 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt11 & " then 1 else 0 end) b11 "
                End If

                If Amt12 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt11 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt12 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a12 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt11 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt12 & " then 1 else 0 end) b12 "
                End If

                If Amt13 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt12 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt13 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a13 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt12 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt13 & " then 1 else 0 end) b13 "
                End If

                If Amt14 <> 0 Then
                    mStr = mStr & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt13 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt14 & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a14 " _
                        & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & Amt13 & " And " & GetIsNullForSQL() & "(Limitamt,0) <= " & Amt14 & " then 1 else 0 end) b14 "
                End If
                ' The top slab starts above TotalAmount rather than Amt14. Trailing zero
                ' thresholds therefore still leave it open above the largest amount given: with a
                ' highest threshold of 100000, a 150000 limit lands in a15/b15.
                mStr = mStr _
                    & ", sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & TotalAmount & " then " & GetIsNullForSQL() & "(limitamt,0) else 0 end) a15" _
                    & " , sum(case when " & GetIsNullForSQL() & "(limitamt,0) > " & TotalAmount & " then 1 else 0 end) b15" _
                    & " From " & TemLimitSlab

                ' An aggregate query without GROUP BY returns exactly one row, so the loop body
                ' runs once and mStr ends up holding the finished summary text.
                dtSlab = New DataTable
                dtSlab = OpenDataTable(mStr, dtSlab, "", False)
                For Each DR In dtSlab.Rows
                    'amount and no of accounts are in reverse order.
                    mStr = Strings.Left("Slab Name" & Strings.Space(25), 25)
                    ' Each line is a 25-character left-aligned slab label, then a 12-character
                    ' right-aligned count, then an 18-character right-aligned amount. Strings.Left
                    ' truncates and Strings.Right keeps the rightmost characters, so long values
                    ' are cut rather than widening the column.
                    mStr = mStr & Strings.Right(Strings.Space(12) & "No of A/c", 12)
                    mStr = mStr & Strings.Right(Strings.Space(12) & "Amount", 12) & vbLf
                    ' The first label reads "Up To 10000.00" for Amt1=10000, padded with spaces to
                    ' 25 characters.
                    mStr = mStr & Strings.Left("Up To " & Amt1.ToString("0.00") & Strings.Space(25), 25)
                    ' Appending a space before Val turns a DBNull column into " ", which Val reads
                    ' as 0. A count of 7 becomes eleven spaces followed by 7.
                    mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b1") & " ").ToString("0"), 12)
                    mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a1") & " ").ToString("0.00"), 18) & vbLf

                    ' Lines are written only for slabs whose columns were added to the query
                    ' above, so every DR column read here exists. Each label runs from the
                    ' previous threshold to this one.
                    If Amt2 <> 0 Then
                        mStr = mStr & Strings.Left(Amt1.ToString("0.00") & " To " & Amt2.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b2") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a2") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt3 <> 0 Then
                        mStr = mStr & Strings.Left(Amt2.ToString("0.00") & " To " & Amt3.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b3") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a3") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt4 <> 0 Then
                        mStr = mStr & Strings.Left(Amt3.ToString("0.00") & " To " & Amt4.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b4") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a4") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt5 <> 0 Then
                        mStr = mStr & Strings.Left(Amt4.ToString("0.00") & " To " & Amt5.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b5") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a5") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt6 <> 0 Then
                        mStr = mStr & Strings.Left(Amt5.ToString("0.00") & " To " & Amt6.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b6") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a6") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt7 <> 0 Then
                        mStr = mStr & Strings.Left(Amt6.ToString("0.00") & " To " & Amt7.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b7") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a7") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt8 <> 0 Then
                        mStr = mStr & Strings.Left(Amt7.ToString("0.00") & " To " & Amt8.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b8") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a8") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt9 <> 0 Then
                        mStr = mStr & Strings.Left(Amt8.ToString("0.00") & " To " & Amt9.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b9") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a9") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt10 <> 0 Then
                        mStr = mStr & Strings.Left(Amt9.ToString("0.00") & " To " & Amt10.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b10") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a10") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt11 <> 0 Then
                        mStr = mStr & Strings.Left(Amt10.ToString("0.00") & " To " & Amt11.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b11") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a11") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt12 <> 0 Then
                        mStr = mStr & Strings.Left(Amt11.ToString("0.00") & " To " & Amt12.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b12") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a12") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt13 <> 0 Then
                        mStr = mStr & Strings.Left(Amt12.ToString("0.00") & " To " & Amt13.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b13") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a13") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    If Amt14 <> 0 Then
                        mStr = mStr & Strings.Left(Amt13.ToString("0.00") & " To " & Amt14.ToString("0.00") & Strings.Space(25), 25)
                        mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b14") & " ").ToString("0"), 12)
                        mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a14") & " ").ToString("0.00"), 18) & vbLf
                    End If
                    ' The closing line labels the open-ended slab "Amount > " plus TotalAmount,
                    ' matching a15/b15.
                    mStr = mStr & Strings.Left("Amount > " & TotalAmount.ToString("0.00") & Strings.Space(25), 25)
                    mStr = mStr & Strings.Right(Strings.Space(12) & Val(DR("b15") & " ").ToString("0"), 12)
                    mStr = mStr & Strings.Right(Strings.Space(18) & Val(DR("a15") & " ").ToString("0.00"), 18)
                Next

                ' IsForSummary is a constant column on every detail row: 1 for a detailed run, 0
                ' for a summary run, for the report to read.
                If mDetail = True Then
                    j = 1
                Else : j = 0
                End If

                ' The detail rows keep only limits from Amt1 to TotalAmount inclusive. Accounts at
                ' or below Amt1 are still counted in the slab text. Accounts below Amt1, above
                ' TotalAmount, or with a null limit do not appear as rows.
                tmpSQL = " Select  t.*," & j & " as IsForSummary from " & TemLimitSlab & " t" _
                    & " Where LimitAmt between " & Amt1 & " and " & TotalAmount & " "
                ' The detail query is logged before it runs.
                AddToLog("GetLimitWise", tmpSQL)
                dTable = OpenDataTable(tmpSQL, "", True)

                ' The same detail table becomes the data source of the main report here and of
                ' both subreports below.
                mRpt.m_Report.Database.Tables(0).SetDataSource(dTable)
                Try
                    ' These header objects live in section index 1. Any exception while setting
                    ' them is discarded, so a template missing one of them still renders with the
                    ' rest.
                    CType(mRpt.m_Report.ReportDefinition.Sections(1).ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Sections(1).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Slab Wise Balance Report As On Date : " & mWorkingDate.ToString("dd-MM-yyyy") & " "
                    CType(mRpt.m_Report.ReportDefinition.Sections(1).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mRpt.m_Report.ReportDefinition.Sections(1).ReportObjects.Item("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c Opening Date from " & pFDate.ToString("dd-MM-yyyy") & " To " & pTDate.ToString("dd-MM-yyyy") & "  And A/c No Between : " & mSacno & " To " & mEacno
                    CType(mRpt.m_Report.ReportDefinition.Sections(1).ReportObjects.Item("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date-Time : " & Now.ToString("dd/MM/yyyy HH:mm")
                Catch ex As Exception

                End Try
                ' MaxAmt repeats the largest-threshold calculation for the formula fields. p1 to
                ' p13 receive the raw thresholds, and p14 receives the larger of Amt14 and the
                ' running maximum. With Amt3=100000 as the largest and Amt14=0, p14 becomes
                ' 100000. Under Option Strict Off, the Double values are converted to text on
                ' assignment.
                MaxAmt = 0
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p1").Text = Amt1
                If MaxAmt < Amt1 Then MaxAmt = Amt1
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p2").Text = Amt2
                If MaxAmt < Amt2 Then MaxAmt = Amt2
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p3").Text = Amt3
                If MaxAmt < Amt3 Then MaxAmt = Amt3
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p4").Text = Amt4
                If MaxAmt < Amt4 Then MaxAmt = Amt4
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p5").Text = Amt5
                If MaxAmt < Amt5 Then MaxAmt = Amt5
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p6").Text = Amt6
                If MaxAmt < Amt6 Then MaxAmt = Amt6
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p7").Text = Amt7
                If MaxAmt < Amt7 Then MaxAmt = Amt7
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p8").Text = Amt8
                If MaxAmt < Amt8 Then MaxAmt = Amt8
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p9").Text = Amt9
                If MaxAmt < Amt9 Then MaxAmt = Amt9
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p10").Text = Amt10
                If MaxAmt < Amt10 Then MaxAmt = Amt10
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p11").Text = Amt11
                If MaxAmt < Amt11 Then MaxAmt = Amt11
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p12").Text = Amt12
                If MaxAmt < Amt12 Then MaxAmt = Amt12
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p13").Text = Amt13
                If MaxAmt < Amt13 Then MaxAmt = Amt13
                mRpt.m_Report.DataDefinition.FormulaFields.Item("p14").Text = IIf(MaxAmt < Amt14, Amt14, MaxAmt)

                ' Both subreports are set up inside one Try. An exception in the first subreport's
                ' setup therefore skips the rest of it and all of the second, and the report is
                ' still returned.
                mRpt.m_Report.Subreports("rptLimitSlabSummery").Database.Tables(0).SetDataSource(dTable)
                Try
                    ' The subreport header objects are looked up in section index 2, not index 1
                    ' as in the main report.
                    CType(mRpt.m_Report.Subreports("rptLimitSlabSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.Subreports("rptLimitSlabSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Sanction Limit Wise Balance Report As On Date : " & mWorkingDate.ToString("dd-MM-yyyy") & "  "
                    CType(mRpt.m_Report.Subreports("rptLimitSlabSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mRpt.m_Report.Subreports("rptLimitSlabSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Date-Time : " & Now.ToString("dd/MM/yyyy HH:mm")
                    CType(mRpt.m_Report.Subreports("rptLimitSlabSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between : " & mSacno & " To " & mEacno
                    ''''''''''''''''''''''''''''''''''''sub report setup
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p1").Text = Amt1
                    ' The subreport gets the same threshold values as the main report, including
                    ' the capped p14, so both group rows identically.
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p2").Text = Amt2
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p3").Text = Amt3
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p4").Text = Amt4
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p5").Text = Amt5
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p6").Text = Amt6
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p7").Text = Amt7
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p8").Text = Amt8
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p9").Text = Amt9
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p10").Text = Amt10
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p11").Text = Amt11
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p12").Text = Amt12
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p13").Text = Amt13
                    mRpt.m_Report.Subreports("rptLimitSlabSummery").DataDefinition.FormulaFields.Item("p14").Text = IIf(MaxAmt < Amt14, Amt14, MaxAmt)

                    ' The second subreport receives the same data, headers and thresholds as the
                    ' first, except for the account number range text.
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").Database.Tables(0).SetDataSource(dTable)
                    CType(mRpt.m_Report.Subreports("rptLimitSlabClubSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.Subreports("rptLimitSlabClubSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Sanction Limit Wise Balance Report As On Date : " & mWorkingDate.ToString("dd-MM-yyyy") & "  "
                    CType(mRpt.m_Report.Subreports("rptLimitSlabClubSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(mRpt.m_Report.Subreports("rptLimitSlabClubSummery").ReportDefinition.Sections(2).ReportObjects.Item("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Date-Time : " & Now.ToString("dd/MM/yyyy HH:mm")
                    ''''''''''''''''''''''''''''''''''''sub report setup
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p1").Text = Amt1
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p2").Text = Amt2
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p3").Text = Amt3
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p4").Text = Amt4
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p5").Text = Amt5
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p6").Text = Amt6
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p7").Text = Amt7
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p8").Text = Amt8
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p9").Text = Amt9
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p10").Text = Amt10
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p11").Text = Amt11
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p12").Text = Amt12
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p13").Text = Amt13
                    mRpt.m_Report.Subreports("rptLimitSlabClubSummery").DataDefinition.FormulaFields.Item("p14").Text = IIf(MaxAmt < Amt14, Amt14, MaxAmt)

                Catch ex As Exception
                End Try
                Try
                    ' A summary run turns suppression off for the report header, page header and
                    ' group sections. A detailed run turns it on for the report header, the area
                    ' at index 2, the detail area, both group headers and the second group footer.
                    ' Errors here are discarded.
                    If mDetail = False Then
                        mRpt.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mRpt.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    Else
                        mRpt.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        mRpt.m_Report.ReportDefinition.Areas.Item(2).Sections(0).SectionFormat.EnableSuppress = True
                        mRpt.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                        mRpt.m_Report.ReportDefinition.Areas.Item("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' The slab text built in the loop goes into the SlabName object; if the
                    ' template lacks it, the exception is discarded and the report is returned
                    ' without the text.
                    CType(mRpt.m_Report.ReportDefinition.ReportObjects.Item("SlabName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mStr
                Catch ex As Exception
                End Try
                ' The report is returned only after data, headers, formula fields and section
                ' settings are in place.
                GetLimitWise = mRpt.m_Report

            End If
            dTable = Nothing
        Catch ex As Exception
            ' Any failure not caught by the inner blocks is wrapped by LANVOVEXError with the
            ' method and module names and rethrown, so the caller gets no partial report.
            Throw LANVOVEXError(ex, "GetLimitWise", g_modName, True)
        Finally
            ' Runs on success and on failure, so the temporary table never outlives the call. A
            ' string that was never assigned compares equal to "" in VB, so the drop is skipped if
            ' naming never happened.
            If TemLimitSlab <> "" Then
                DropTableExist(TemLimitSlab, True)
            End If
            ' Only the local wrapper reference is released; the ReportDocument already returned
            ' stays with the caller.
            mRpt = Nothing
        End Try
    End Function
End Class
