' BillSumm writes a bills status block into the report table rs as fixed-width text lines. Branch
' and customer filters become SQL fragments, and each query is built in an Oracle or non-Oracle
' form depending on DBType. The first query covers occ and obc, split by type values 1 to 6. The
' second covers ICC and ibc. Each result row is padded into columns with setStrLen and setStrVal
' and appended through StringToRs, with separator and heading lines between the two blocks. Errors
' are rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports Solroza.Banking.CBS.Utils
Imports System.Data.OracleClient
Imports System.Transactions

Partial Public Class clsReport3
    Inherits clsCommon

#Region "Bill Summary"

    ''' <summary>
    ''' Only stDate reaches the SQL, matched against realisedate to give the per-day cnt and amt.
    ''' The tot, totc and totr columns carry no date condition, so they count and sum every matching
    ''' bill. BrCode and pCustNo default to 0, which means no filter of that kind.
    ''' </summary>
    Private Function BillSumm(ByVal rs As DataTable, ByVal stDate As Date, _
                              ByVal Enddate As Date, Optional ByVal BrCode As Integer = 0, _
                              Optional ByVal pCustNo As Integer = 0) As Boolean
        Try
            ' Setting False first means the jump to lineerror, which ends with Exit Function,
            ' returns False.
            BillSumm = False
            Dim blnResult As Boolean
            Dim Temp As String = ""
            Dim sqlStr As String
            Dim sqlWhere As String
            Dim SqlWhere1 As String
            Dim SqlStr1 As String

            ' The "and" forms are appended after a query's existing conditions. The "where" forms
            ' start a condition on queries that have none, which are the ICC and ibc totals. For
            ' example, BrCode 12 gives sqlStr " and branchcode =12" and sqlWhere " where
            ' branchcode =12".
            If BrCode <> 0 Then
                sqlStr = " and branchcode =" & BrCode
                ' The "1" variants filter on accountnumber instead of acno, for the ICC table.
                SqlStr1 = " and branchcode =" & BrCode
                sqlWhere = " where branchcode =" & BrCode
                SqlWhere1 = " where branchcode =" & BrCode
            Else
                sqlStr = ""
                sqlWhere = ""
                SqlWhere1 = ""
                SqlStr1 = ""
            End If

            ' The customer filter goes through a subquery on accounts. It is joined with "and"
            ' when a branch filter already opened the where clause, otherwise it opens it. For
            ' example, BrCode 0 and pCustNo 55 gives sqlWhere " where acno in (select acno from
            ' accounts where customernumber = 55)".
            If pCustNo <> 0 Then
                sqlStr = sqlStr & " and acno in (select acno from accounts where customernumber = " & pCustNo & ")"
                SqlStr1 = SqlStr1 & " and accountnumber in (select acno from accounts where customernumber = " & pCustNo & ")"
                If sqlWhere.Trim <> "" Then
                    sqlWhere = sqlWhere & " and acno in (select acno from accounts where customernumber = " & pCustNo & ")"
                    SqlWhere1 = SqlWhere1 & " and accountnumber in (select acno from accounts where customernumber = " & pCustNo & ")"
                Else
                    sqlWhere = sqlWhere & " where acno in (select acno from accounts where customernumber = " & pCustNo & ")"
                    SqlWhere1 = SqlWhere1 & " where accountnumber in (select acno from accounts where customernumber = " & pCustNo & ")"
                End If
            End If

            ' Each Oracle block joins grouped subqueries x, y and z on type, plus the day subquery
            ' a through the (+) outer join. A type with bills but none realised on stDate still
            ' yields a row, with null cnt and amt. A type with no bills at all makes x empty, so
            ' that block yields no row. The distinct ind literal keeps "union" from merging rows
            ' of different blocks.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Temp = " select 'OCC' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from occ where type =1 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from occ where type =1 " & sqlStr & " group by type) y, " & _
                    " (select sum(occamount) as totr,type from occ where type =1 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.occamount) as amt from occ a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 1 group by type) a" & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) " & _
                    " union " & _
                    " select 'CP' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from occ where type =2 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from occ where type =2 " & sqlStr & " group by type) y, " & _
                    " (select sum(occamount) as totr,type from occ where type =2 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.occamount) as amt from occ a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 2 group by type) a" & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) " & _
                    " union " & _
                    " select 'LCP' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from occ where type =3 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from occ where type =3 " & sqlStr & " group by type) y, " & _
                    " (select sum(occamount) as totr,type from occ where type =3 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.occamount) as amt from occ a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 3 group by type) a" & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) " & _
                    " union " & _
                    " select 'OBC' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from obc where type =4 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from obc where type =4 " & sqlStr & " group by type) y, " & _
                    " (select sum(billamount) as totr,type from obc where type =4 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.billamount) as amt from obc a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 4 group by type) a" & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) " & _
                    " union " & _
                    " select 'BP' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from obc where type =5 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from obc where type =5 " & sqlStr & " group by type) y, " & _
                    " (select sum(billamount) as totr,type from obc where type =5 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.billamount) as amt from obc a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 5 group by type) a" & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) " & _
                    " union " & _
                    " select 'BD' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                    " From (select count(*) as Totc,type from obc where type =6 " & sqlStr & " group by type) x, " & _
                    " (select count(*) as totc,type from obc where type =6 " & sqlStr & " group by type) y, " & _
                    " (select sum(billamount) as totr,type from obc where type =6 " & sqlStr & " group by type) z, " & _
                    " (select a.type,count(*) as cnt,sum(a.billamount) as amt from obc a " & _
                    " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & " and type = 6 group by type) a " & _
                    " where x.type = y.type and y.type = z.type and z.type = a.type (+) "
            Else
                ' Every non-Oracle block is an aggregate without group by, so it always returns
                ' exactly one row. That gives six rows even when nothing was realised, with cnt 0
                ' and a null amt. The totals come from correlated-free scalar subqueries written
                ' in the alias = subquery form. The date literal is formatted with
                ' SQLDATEFORMAT(False) here, not GetDateStringForSQL.
                Temp = "select 'OCC' as ind ,count(*) as cnt ,sum(occamount) as amt ,tot =(select count(*) from occ where type =1 " & sqlStr & "), totc =(select count(*) from occ where type =1" & sqlStr & "), totr =(select sum(occamount) from occ where type =1" & sqlStr & ") from occ where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 1 Union All select 'CP' as ind ,count(*) as cnt ,sum(occamount) as amt , tot =(select count(*) from occ where type =2" & sqlStr & "), totc =(select count(*) from occ where type =2" & sqlStr & "), totr =(select sum(occamount) from occ where type =2" & sqlStr & ") from occ where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 2 Union All select 'LCP' as ind ,count(*) as cnt ,sum(occamount) as amt , tot =(select count(*) from occ where type =3" & sqlStr & "), totc =(select count(*) from occ where type =3" & sqlStr & "), totr =(select sum(occamount) from occ where type =3" & sqlStr & ") from occ where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 3 Union All select 'OBC' as ind ,count(*) as cnt ,sum(billamount) as amt, tot =(select count(*) from obc where type =4" & sqlStr & "), totc =(select count(*) from obc where type =4" & sqlStr & "), totr =(select sum(billamount) from obc where type =4" & sqlStr & ") from obc where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 4 Union All  select 'BP' as ind ,count(*) as cnt ,sum(billamount) as amt , tot =(select count(*) from obc where type =5" & sqlStr & "), totc =(select count(*) from obc where type =5" & sqlStr & "), totr =(select sum(billamount) from obc where type =5" & sqlStr & ") from obc where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 5 Union All select 'BD' as ind ,count(*) as cnt ,sum(billamount) as amt , tot =(select count(*) from obc where type =6" & sqlStr & "), totc =(select count(*) from obc where type =6" & sqlStr & "), totr =(select sum(billamount) from obc where type =6" & sqlStr & ") from obc where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " and type = 6 "
            End If

            ' The full SQL text is logged before it is executed.
            AddToLog("BillSumm", Temp)
            Dim TempRs As DataTable = OpenDataTable(Temp, "", True)
            For i As Integer = 0 To TempRs.Rows.Count - 1
                ' Each line is five spaces, then the ind label padded or cut to 15 characters,
                ' then the numbers. setStrVal gets the arguments 17,0 for cnt, 16,2 for the
                ' amounts and 15,0 for the two counts. If any write returns False, the method
                ' jumps to lineerror and returns False.
                If Not StringToRs(rs, Space(5) & setStrLen(TempRs.Rows(i).Item("ind"), 15) & setStrVal(TempRs.Rows(i).Item("cnt"), 17, 0) & _
                     setStrVal(TempRs.Rows(i).Item("Amt"), 16, 2) & setStrVal(TempRs.Rows(i).Item("tot"), 15, 0) & _
                     setStrVal(TempRs.Rows(i).Item("totc"), 15, 0) & setStrVal((TempRs.Rows(i).Item("totr")), 16, 2)) Then GoTo lineerror
            Next i
            ' Results of the separator and heading writes are stored but never tested, so only
            ' failed row writes can end the method early.
            blnResult = StringToRs(rs, "____________________________________________________________________________________________________")
            rs.NewRow()
            ' These captions head the second block and follow its column order: today's realised
            ' count and amount, then the to-date bill count, realised count and amount.
            blnResult = StringToRs(rs, "19. Inward Bills Status             Todays Added                            Upto Date")
            blnResult = StringToRs(rs, "                           Realised         Amount      No. Of Bills    Realised         Amount")
            ' The Oracle form groups ICC and ibc by branchcode rather than type. Without a branch
            ' filter it yields one ICC row and one IBC row per branch, so two branches give four
            ' lines. "union all" keeps rows that happen to be identical.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Temp = " select 'ICC' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                 " From (select count(*) as Totc,branchcode from ICC " & SqlWhere1 & " group by branchcode) x, " & _
                 " (select count(*) as totc,branchcode from ICC " & SqlWhere1 & " group by branchcode) y, " & _
                 " (select sum(CreditAmount) as totr, branchcode from ICC " & SqlWhere1 & " group by branchcode) z, " & _
                 " (select a.branchcode,count(*) as cnt,sum(a.CreditAmount) as amt from ICC a " & _
                 " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & SqlStr1 & _
                 " group by a.branchcode) a" & _
                 " Where x.branchcode = y.branchcode And y.branchcode = z.branchcode  and z.branchcode = a.branchcode (+) " & _
                 " union all" & _
                 " select 'IBC' as ind, a.cnt,a.amt,x.totc as tot,y.totc,z.totr " & _
                 " From (select count(*) as Totc,branchcode from ibc " & sqlWhere & " group by branchcode) x, " & _
                 " (select count(*) as totc,branchcode from ibc " & sqlWhere & " group by branchcode) y, " & _
                 " (select sum(billamount) as totr, branchcode from ibc " & sqlWhere & " group by branchcode) z, " & _
                 " (select a.branchcode,count(*) as cnt,sum(a.billamount) as amt from ibc a " & _
                 " where a.realisedate ='" & GetDateStringForSQL(stDate, False) & "' " & sqlStr & _
                 " group by a.branchcode) a" & _
                 " Where x.branchcode = y.branchcode And y.branchcode = z.branchcode  and z.branchcode = a.branchcode (+) "
            Else
                ' The non-Oracle form has no group by, so it always returns exactly two rows, ICC
                ' then IBC, totalled over all branches the filter allows. Without a branch filter
                ' this differs from the per-branch Oracle output.
                Temp = "select 'ICC' as ind ,count(*) as cnt ,sum(CreditAmount) as amt , tot =(select count(*) from ICC " & SqlWhere1 & " ), totc =(select count(*) from ICC " & SqlWhere1 & " ), totr =(select sum(CreditAmount) from ICC " & SqlWhere1 & " ) from ICC where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & SqlStr1 & " union all select 'IBC' as ind ,count(*) as cnt ,sum(billamount) as amt , tot =(select count(*) from ibc " & sqlWhere & " ), totc =(select count(*) from ibc " & sqlWhere & " ), totr =(select sum(billamount) from ibc " & sqlWhere & ") from IBC where realisedate ='" & stDate.ToString(SQLDATEFORMAT(False)) & "' " & sqlStr & " "
            End If
            AddToLog("BillSumm", Temp)
            TempRs = OpenDataTable(Temp, "", True)
            For i As Integer = 0 To TempRs.Rows.Count - 1
                ' The second block passes 15 and 0 to setStrVal for every column, including the
                ' two amount columns that the first block formats with 2.
                If Not StringToRs(rs, Space(5) & setStrLen(TempRs.Rows(i).Item("ind"), 15) & setStrVal(TempRs.Rows(i).Item("cnt"), 15, 0) & _
                          setStrVal(TempRs.Rows(i).Item("Amt"), 15, 0) & setStrVal(TempRs.Rows(i).Item("tot"), 15, 0) & setStrVal(TempRs.Rows(i).Item("totc"), 15, 0) & _
                          setStrVal(TempRs.Rows(i).Item("totr"), 15, 0)) Then GoTo lineerror
            Next i
            blnResult = StringToRs(rs, "   _______________________________________________________________________________________________")
            ' True is returned only after both blocks and the closing separator have been written.
            Return True
        Catch ex As Exception
            ' The exception is wrapped together with the method and class names before it is
            ' thrown to the caller.
            Throw LANVOVEXError(ex, "BillSumm", "ClsReport3", True)
        End Try
' This label is reached only through the GoTo after a failed StringToRs call. The function then
' returns the False assigned at its start.
lineerror:
        Exit Function
    End Function

    ''' <summary>
    ''' Appending Lenght spaces before taking the left Lenght characters pads short strings and
    ''' truncates long ones. For example, "OCC" with 15 becomes "OCC" followed by 12 spaces, and a
    ''' 20-character label keeps only its first 15.
    ''' </summary>
    Private Function setStrLen(ByVal Str1 As String, ByVal Lenght As Integer) As String
        Return Left(Str1 & Space(Lenght), Lenght)
    End Function
#End Region

End Class
