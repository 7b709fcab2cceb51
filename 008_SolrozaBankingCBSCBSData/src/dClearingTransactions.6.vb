' Builds and runs SQL over clearing transactions for one clearing date and clearing type. It
' produces city-wise and branch-wise summaries of booked, pending and returned items, lists
' unlotted items for a branch, and sets or clears the lot-merge flag on a lot over a range of auto
' numbers. Every method assembles its SQL as text, picking SQL Server or Oracle syntax through
' DBType or GetIsNullForSQL. Reads go to OpenDataTable and updates go to ExecuteQuery. Any
' exception is rethrown through LANVOVEXError, tagged with the method name and gModuleName, so
' callers see one wrapped error type.
Imports Solroza.Banking.CBS.Enums
Partial Public Class dClearingTransactions
    Inherits DataCommon
#Region " CTS Date wise GetclearingList "
    ''' <summary>
    ''' Returns one row per city with code, name and six totals, each computed by a correlated
    ''' subquery over clearingtransactions joined to branchmaster on the city code. All six
    ''' subqueries require locktrn 0, authorised 1, a positive lotno, the given trndate and the
    ''' given clgtype. Status 0 with no return indicator counts as booked, status 2 with no return
    ''' indicator as pending, and status 2 with returnindicator 1 as returned. For example, a city
    ''' whose branches hold two booked items of 500 and 250 gets totbookamt 750 and totbookvch 2.
    ''' </summary>
    Public Function GetClearingStatusListCityWise(ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable
        Dim strSql As New System.Text.StringBuilder
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' SQL Server form, using alias=expression columns and isnull. Because trndate and
                ' clgtype are fixed by the where clause, the group by yields at most one row per
                ' subquery. When nothing matches, the subquery returns no row and the outer isnull
                ' turns that into 0.
                strSql.Append("select ct.code,ct.name," & _
                                    "totbookamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b " & _
                                                    " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                       "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                        " group by c.trndate,c.clgtype),0), " & _
                                    "totbookvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b " & _
                                                    " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                        "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                        "group by c.trndate,c.clgtype),0)," & _
                                "totpendamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                                  " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                       "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                       "group by c.trndate,c.clgtype),0), " & _
                               "totpendvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and c.status=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                    "group by c.trndate,c.clgtype),0)," & _
                                "totretamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                                  " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                       "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                        "group by c.trndate,c.clgtype),0), " & _
                               "totretvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                   "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                                  "group by c.trndate,c.clgtype),0)")
                ' The from clause is appended on its own so the optional city filter and the
                ' ordering below can follow it. The Oracle text already ends with its from clause.
                strSql.Append(" from cities ct")
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle form of the same six subqueries, using nvl and "expression alias"
                ' columns. The date is embedded as quoted text produced by GetDateStringForSQL
                ' with False, exactly as in the SQL Server branch.
                strSql.Append("select ct.code,ct.name," & _
                            " nvl((select nvl(sum(c.amount),0) as totalamount from clearingtransactions c ,branchmaster b " & _
                                        " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0  and NVL(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) " & _
                                         " and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                             "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                              " group by c.trndate,c.clgtype),0) as totbookamt, " & _
                             " nvl((select nvl(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b " & _
                                        " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0  and NVL(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) " & _
                                        " and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                              "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                              " group by c.trndate,c.clgtype),0) totbookvch, " & _
                    "nvl((select nvl(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                      " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and nvl(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                           "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                            "group by c.trndate,c.clgtype),0) totpendamt, " & _
                  "nvl((select nvl(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                    " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and nvl(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                        "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                        "group by c.trndate,c.clgtype),0) totpendvch, " & _
                    " nvl((select nvl(sum(c.amount),0) as totalamount  from clearingtransactions c,branchmaster b" & _
                                      " where  c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0  and NVL(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                           "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                            " group by c.trndate,c.clgtype),0) totretamt, " & _
                    " nvl((select nvl(count(c.amount),0) as totalvch  from clearingtransactions c,branchmaster b" & _
                                    " where  c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0  and NVL(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                        "' and c.clgtype=" & intClgTp & " and b.citycode=ct.code and c.branchcode=b.code " & _
                                        " group by c.trndate,c.clgtype),0) totretvch from cities ct")
            End If
            ' A city code of zero or less leaves the filter off, so every city in cities is
            ' listed. A positive code narrows the result to that single city.
            If intCityCode > 0 Then
                strSql.Append(" where ct.code=" & intCityCode)
            End If
            ' Ordering by city code is applied in both database branches.
            strSql.Append(" order by ct.code")
            ' The result columns are code, name, then totbookamt, totbookvch, totpendamt,
            ' totpendvch, totretamt and totretvch, in that order.
            Return Me.OpenDataTable(strSql.ToString, TableName, True)
        Catch ex As Exception
            ' Any failure, including one raised by OpenDataTable, is wrapped and rethrown with
            ' this method's name.
            Throw LANVOVEXError(ex, "GetClearingStatusListCityWise", gModuleName, True)
        Finally
            ' Runs on both success and failure and drops the builder reference once the query text
            ' has been used.
            strSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Branch-level counterpart of the city-wise list: returns one row per branch in the given
    ''' city, with the same six totals and the same status and return-indicator rules. Each subquery
    ''' ties its branchmaster row b to the outer branch br through br.code=b.code, so totals are per
    ''' branch rather than per city. Here the city filter is always applied, so a city code of 0
    ''' lists only branches whose citycode is 0.
    ''' </summary>
    Public Function GetClearingStatusListBrWise(ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable
        Dim strSql As New System.Text.StringBuilder
        Try
            ' Oracle is tested first and every other DBType falls through to the SQL Server
            ' syntax. This is the reverse of the city-wise method, so this method always produces
            ' a select.
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The where clause and the order by branch code sit inside this string, so nothing
                ' else is appended before the query runs.
                strSql.Append("select br.code,br.name,NVL((select NVL(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                                        " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and NVL(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                     "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0) totbookamt," & _
                                 "NVL((select NVL(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and NVL(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0) totbookvch," & _
                                 "NVL((select NVL(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                            " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 And c.Status = 2 And (c.returnindicator = 0 Or c.returnindicator Is Null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0) totpendamt," & _
                                 "NVL((select NVL(count(c.amount),0) as totalvch  from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and NVL(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0) totpendvch," & _
                                 "NVL((select NVL(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                            " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and NVL(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                    "group by c.trndate,c.clgtype),0) totretamt," & _
                                 "NVL((select NVL(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and NVL(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0) totretvch" & _
                        " from branchmaster br where br.citycode=" & intCityCode & " order by br.code")
            Else
                ' SQL Server form with alias=expression columns. The subquery filters match the
                ' Oracle branch one for one, so both databases return the same column set.
                strSql.Append("select br.code,br.name,totbookamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                                        " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                     "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0)," & _
                                 "totbookvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0)," & _
                                 "totpendamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                            " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 And c.Status = 2 And (c.returnindicator = 0 Or c.returnindicator Is Null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0), " & _
                                 "totpendvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0)," & _
                                 "totretamt=isnull((select isnull(sum(c.amount),0) as totalamount from clearingtransactions c,branchmaster b" & _
                                            " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                    "group by c.trndate,c.clgtype),0)," & _
                                 "totretvch=isnull((select isnull(count(c.amount),0) as totalvch from clearingtransactions c,branchmaster b" & _
                                                " where c.locktrn = 0 And c.Authorised = 1 And c.lotno > 0 and IsNull(c.status,0)=2 and c.returnindicator=1 and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                                                    "' and c.clgtype=" & intClgTp & _
                                                    " and b.citycode=br.citycode and c.branchcode=b.code and br.code=b.code " & _
                                                     "group by c.trndate,c.clgtype),0)" & _
                        " from branchmaster br where br.citycode=" & intCityCode & " order by br.code")
            End If
            ' The columns returned are code, name and the same six totals that the city-wise
            ' method produces.
            Return Me.OpenDataTable(strSql.ToString, TableName, True)
        Catch ex As Exception
            ' Wrapped and rethrown with this method's name, like the other methods in this class.
            Throw LANVOVEXError(ex, "GetClearingStatusListBrWise", gModuleName, True)
        Finally
            ' Runs on both success and failure and releases the builder reference.
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists a branch's items for one date and clearing type that are authorised, have status 0,
    ''' are not returned, carry no lot number (null or 0) and are not lot-merged. Results are
    ''' limited to auto numbers in an inclusive range, so 100 to 150 includes both 100 and 150. Each
    ''' row carries auto, account number, account name, amount, clearing bank name and clearing
    ''' branch name.
    ''' </summary>
    Public Function GetListToChangeClearingType(ByVal lgBranchCode As Integer, ByVal intClgType As Short, ByVal vrClgDate As Object, ByVal lgStRecNo As Integer, ByVal lgEndRecNo As Integer) As DataTable
        Try
            ' GetIsNullForSQL supplies the null-replacing function for the current database, so
            ' one string serves both SQL Server and Oracle. The joins are inner joins, and the
            ' bank and branch lookups are restricted to the posting branch's city. An item with no
            ' matching account, clearing bank or clearing branch row is therefore left out.
            Dim strSql As String = "select c.auto,a.acno,a.name,c.amount,cbk.name,cbr.name from clearingtransactions c,accounts a,clearingbanks cbk, clearingbranches cbr,branchmaster b where c.acno=a.acno and c.authorised=1 and " & Me.GetIsNullForSQL & "(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null) and c.trndate='" & Me.GetDateStringForSQL(vrClgDate, False) & _
                             "' and cbr.citycode=b.citycode and cbk.citycode=b.citycode and cbr.bankcode=cbk.code and cbr.code=c.clgbranch and cbk.code=c.bankcode and b.code=c.branchcode and c.clgtype=" & intClgType & " and (c.lotmerged=0 or c.lotmerged is null) and c.auto between " & lgStRecNo & " and " & lgEndRecNo & " and c.branchcode=" & lgBranchCode & " and (c.lotno is null or c.lotno=0) order by c.auto"

            ' The rows come back ordered by auto, so they follow the sequence of the requested
            ' range.
            Return Me.OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToChangeClearingType", gModuleName, True)
        End Try
    End Function
#End Region
#Region " Mark Lot Merge Status in CTS "
    ''' <summary>
    ''' Reads the rows of one lot that are still unmerged, using the same filter as
    ''' UpdateMergeStatus and ReverseMergeStatus: status 0, authorised 1, not returned, matching
    ''' branch, clearing type, date and lot, an inclusive auto range, and lotmerged null or 0. If
    ''' the table does not change in between, these are exactly the rows either update will touch.
    ''' </summary>
    Public Function GetRecordsToMarkMergeStatus(ByVal lgBranchId As Integer, ByVal vrTrnDate As Object, ByVal lgLotNo As Integer, ByVal intClgType As Short, ByVal lgStRecNo As Integer, ByVal lgEndRecNo As Integer) As DataTable
        Try
            ' Only auto, acno and lotmerged are selected, and the rows are ordered by auto.
            Dim strSql As String = "select auto,acno,lotmerged from clearingtransactions where " & Me.GetIsNullForSQL & "(status,0)=0 and lotno=" & lgLotNo & " and branchcode=" & lgBranchId & _
                                    " and clgtype=" & intClgType & " and trndate='" & Me.GetDateStringForSQL(vrTrnDate, False) & _
                                      "' and authorised=1 and (returnindicator=0 or returnindicator is null) and auto between " & lgStRecNo & " and " & lgEndRecNo & " and (lotmerged is null or lotmerged=0) " & _
                                      "order by auto"
            ' Returns an empty table when the lot has no unmerged rows in the range.
            Return Me.OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            ' Wrapped and rethrown with this method's name.
            Throw LANVOVEXError(ex, "GetRecordsToMarkMergeStatus", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Detaches the still-unmerged rows of a lot by setting lotmerged to 0 and clearing lotno and
    ''' lotdate. Rows already flagged lotmerged=1 do not match the filter and keep their lot. Once
    ''' detached, rows with lotno null and lotmerged 0 satisfy the lot conditions of
    ''' GetListToChangeClearingType again.
    ''' </summary>
    Public Function ReverseMergeStatus(ByVal lgBranchId As Integer, ByVal vrTrnDate As Object, ByVal lgLotNo As Integer, ByVal intClgType As Short, ByVal lgStRecNo As Integer, ByVal lgEndRecNo As Integer) As Boolean
        Try
            ' The where clause repeats the filter of GetRecordsToMarkMergeStatus, including lotno
            ' equal to the given lot, so only rows of that lot are detached.
            Dim strSql As String = "update clearingtransactions set lotmerged=0,lotno=null,lotdate=null where " & Me.GetIsNullForSQL & "(status,0)=0 and lotno=" & lgLotNo & " and branchcode=" & lgBranchId & _
                                    " and clgtype=" & intClgType & " and trndate='" & Me.GetDateStringForSQL(vrTrnDate, False) & "' " & _
                                      "and authorised=1 and (returnindicator=0 or returnindicator is null) and auto between " & lgStRecNo & " and " & lgEndRecNo & " and (lotmerged=0 or lotmerged is null)"
            ' Runs as a single update statement, and 180 is passed through to ExecuteQuery
            ' unchanged.
            Me.ExecuteQuery(strSql, True, 180)
            ' Returns True whenever the update runs without an exception, even if no row matched.
            Return True
        Catch ex As Exception
            ' Any database error is wrapped and rethrown rather than reported as False.
            Throw LANVOVEXError(ex, "ReverseMergeStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Flags the unmerged rows of a lot in the auto range as merged by setting lotmerged to 1.
    ''' Afterwards those rows no longer match GetRecordsToMarkMergeStatus, ReverseMergeStatus or
    ''' GetListToChangeClearingType, all of which require lotmerged null or 0. Repeating the call
    ''' for the same range therefore changes nothing.
    ''' </summary>
    Public Function UpdateMergeStatus(ByVal lgBranchId As Integer, ByVal vrTrnDate As Object, ByVal lgLotNo As Integer, ByVal intClgType As Short, ByVal lgStRecNo As Integer, ByVal lgEndRecNo As Integer) As Boolean
        Try
            ' The filter is identical to GetRecordsToMarkMergeStatus, so the rows that method
            ' listed are the ones flagged here.
            Dim strSql As String = "update clearingtransactions set lotmerged=1 where " & Me.GetIsNullForSQL & "(status,0)=0 and lotno=" & lgLotNo & " and branchcode=" & lgBranchId & _
                                    " and clgtype=" & intClgType & " and trndate='" & Me.GetDateStringForSQL(vrTrnDate, False) & "' and authorised=1 and (returnindicator=0 or returnindicator is null) and auto between " & lgStRecNo & " and " & lgEndRecNo & " and (lotmerged is null or lotmerged=0)"
            ' Runs as a single update statement through ExecuteQuery, with 180 passed as its third
            ' argument.
            Me.ExecuteQuery(strSql, True, 180)
            ' Returns True when the update completes, including when zero rows were flagged.
            Return True
        Catch ex As Exception
            ' Failures are wrapped and rethrown with this method's name.
            Throw LANVOVEXError(ex, "UpdateMergeStatus", gModuleName, True)
        End Try
    End Function
#End Region


End Class
