' Builds and runs SQL against the clearingtransactions table for outward clearing work, by
' concatenating literal values straight into the SQL text. BuildSqlStringForSchd only returns a
' schedule query string, with per-bank, per-clearing-branch or per-branch totals of lotted
' cheques, for the caller to execute. GetListToPrepareLots and GetListForMarkingOfLotEntries run
' queries through OpenDataTable over transactions that have no lot yet. The first gives one
' summary row per transaction date. The second returns the individual rows for one date. Both
' switch between ordinary entries and clearing type 6 returns using the same returnindicator,
' vouchertakenfrom and vouchertype conditions.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports Solroza.Banking.CBS.DataCommon.dbHelper
Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.Enums

Partial Public Class dClearingTransactions
    Inherits DataCommon


#Region "SQL strings"

    ''' <summary>
    ''' List arguments are pipe-separated strings whose last element is dropped, so each list is
    ''' expected to end with "|". pBranchList, pCityCode, vrBkApprStr, vrBrApprStr and strLots are
    ''' comma lists pasted inside IN (...). homeClearing = 1 switches grouping and zero-cheque
    ''' padding from clearing banks to clearing branches.
    ''' </summary>
    Public Function BuildSqlStringForSchd(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, ByVal vrClgType As String, ByVal blnInclBankWith0Chqs As Boolean, ByVal vrBkApprStr As String, ByVal vrBrApprStr As String, ByVal pCityCode As String, Optional ByVal strLots As String = "", Optional ByVal blnBranchWiseSummary As Boolean = False, Optional ByVal showClrBankList As Boolean = False, Optional ByVal homeClearing As Short = 0) As String
        Dim strSql, strWhere, strOR, strGroupBy As String
        Dim intClgTp, intSndRtn, j, intUB As Integer
        Dim arDT, arClgTp, arClgHs, arTmp As Object
        Try
            ' In this mode every other filter is ignored and each clearing bank of the city comes
            ' back with zero amount and cheque count.
            If showClrBankList Then
                strSql = " select 0 as amount,0 as cheque,cb.name,cb.code as bkcode from  clearingbanks cb" _
                        & " where cb.citycode in (" & pCityCode & ") "
            Else
                ' The grouping columns are used in the inner query's select list and again in its
                ' GROUP BY, so they decide what each row of the schedule represents.
                If blnBranchWiseSummary Then
                    strGroupBy = " b.name,b.code "
                Else
                    If homeClearing = 1 Then
                        strGroupBy = "  cbr.name,cbr.code "
                    Else
                        strGroupBy = "  cb.name,cb.code "
                    End If
                End If
                ' The inner query totals authorised, unlocked, status-0 entries with crdr=2 and a
                ' lot number above zero. The outer query re-sums those rows by name and code,
                ' which gives the single bkcode column whatever the grouping.
                strSql = "select sum(cs.amount)as amount,sum(cs.cheque) as cheque,cs.name,cs.code  as bkcode from (" _
                        & "select sum(amount) as amount,count(auto) as cheque," _
                        & strGroupBy & " from clearingtransactions c,clearingbanks cb, clearingbranches cbr,branchmaster b" _
                        & " where c.bankcode = cbr.bankcode and c.clgbranch = cbr.Code and c.bankcode = cb.code and c.status = 0 and crdr = 2" _
                        & " and authorised = 1 and (type < 26 or type = 30)" _
                        & " and cb.citycode in (" & pCityCode & ") and c.locktrn=0" _
                        & " and cb.citycode=cbr.citycode" _
                        & " and (c.lotno>0) and b.code=c.branchcode and b.citycode=cb.citycode and b.citycode=cbr.citycode and c.locktrn=0 "
                ' The date and clearing-type clause is only started here; strWhere is appended
                ' after the clearing-house and clearing-type conditions are added to it, which
                ' completes the " And ".
                strSql = strSql & " And c.branchcode in (" & pBranchList & ")"
                If vrBkDateClgTpLst.ToString.Length <> 0 Then
                    strSql = strSql & " And "

                    strWhere = "("
                    arDT = Split(vrBkDateClgTpLst, "|")          'date|clgType
                    ' With no "|" at all the single element is still used. Otherwise the final
                    ' element is skipped. For example, "d1^1|d2^2|" splits into three parts,
                    ' UBound is 2, and only the first two pairs become "(c.trndate='d1' and
                    ' c.clgtype=1) or (...)".
                    If UBound(arDT) = 0 Then
                        intUB = 1
                    Else
                        intUB = UBound(arDT)
                    End If
                    For j = 0 To intUB - 1
                        arTmp = Split(arDT(j), "^")
                        ' Each element is "date^clearingType". The date is formatted by
                        ' GetDateStringForSQL and the type is inserted unquoted.
                        strWhere = strWhere & "(c.trndate='" & (Me.GetDateStringForSQL(arTmp(0), False) & "' and c.clgtype=" & arTmp(1)) & ") "
                        If j <> intUB - 1 Then
                            strWhere = strWhere & " or "
                        Else
                            strWhere = strWhere & ")"
                        End If
                    Next j
                End If
                ' The same trailing-element rule applies, except that a list with no "|" adds no
                ' clearing-house filter at all.
                arClgHs = Split(vrClgHsLst, "|")
                If UBound(arClgHs) <> 0 Then
                    For j = 0 To UBound(arClgHs) - 1

                        ' Each listed house adds another AND, so a bank must carry every requested
                        ' house flag. For "1|3|" both clghouse1 and clghouse3 must be 1.
                        If arClgHs(j) = 1 Then strWhere = strWhere & " and cb.clghouse1=1 "
                        If arClgHs(j) = 2 Then strWhere = strWhere & " and cb.clghouse2=1 "
                        If arClgHs(j) = 3 Then strWhere = strWhere & " and cb.clghouse3=1 "
                        If arClgHs(j) = 4 Then strWhere = strWhere & " and cb.clghouse4=1 "
                    Next
                End If
                ' Values 1 to 5 are remembered in intSndRtn and value 6 in intClgTp. After the
                ' loop these decide which return-indicator condition goes with the type list.
                arClgTp = Split(vrClgType, "|")
                If UBound(arClgTp) <> 0 Then
                    strOR = " And c.ClgType in ("
                    For j = 0 To UBound(arClgTp) - 1
                        If arClgTp(j) = 1 Then
                            strOR = strOR + "1,"
                            intSndRtn = arClgTp(j)
                        End If
                        If arClgTp(j) = 2 Then
                            strOR = strOR + "2,"
                            intSndRtn = arClgTp(j)
                        End If
                        If arClgTp(j) = 3 Then
                            strOR = strOR + "3,"
                            intSndRtn = arClgTp(j)
                        End If
                        If arClgTp(j) = 4 Then
                            strOR = strOR + "4,"
                            intSndRtn = arClgTp(j)
                        End If
                        If arClgTp(j) = 5 Then
                            strOR = strOR + "5,"
                            intSndRtn = arClgTp(j)
                        End If
                        If arClgTp(j) = 6 Then
                            intClgTp = arClgTp(j)
                            strOR = strOR + "6,"
                        End If
                    Next j
                    ' The trailing comma is cut with Left before the list is closed. For "1|6|"
                    ' this gives "ClgType in (1,6)" with returns and non-returns both allowed;
                    ' "6|" alone keeps only returnindicator=1; "2|" keeps only 0 or null.
                    If intClgTp = 6 And Not intSndRtn = 0 Then
                        strOR = (Left(strOR, Len(strOR) - 1)) & ") and (c.returnindicator=1 or (c.returnindicator=0 or c.returnindicator is null)) "
                    ElseIf intClgTp = 6 Then
                        strOR = (Left(strOR, Len(strOR) - 1)) & ") and (c.returnindicator=1 ) "
                    Else
                        strOR = (Left(strOR, Len(strOR) - 1)) & ") and (c.returnindicator=0 or c.returnindicator is null)"
                    End If
                    strWhere = strWhere & strOR
                End If
                ' The bank and clearing-branch lists are always applied. An empty approval string
                ' therefore produces an empty IN list.
                strSql = strSql & strWhere & " and c.bankcode in (" & vrBkApprStr & ")" _
                         & " and c.clgbranch in (" & vrBrApprStr & ")"

                ' An empty strLots means no lot filter, so every lot above zero counts.
                If strLots <> "" Then strSql = strSql & " and c.lotno in (" & strLots & ")"
                ' The inner GROUP BY repeats strGroupBy so that the select list and the grouping
                ' stay in step.
                strSql = strSql & " group by " & strGroupBy & ")cs group by cs.name,cs.code"

                ' Zero rows are only appended for bank or clearing-branch schedules. UNION also
                ' removes duplicate rows across the two parts.
                If Not blnBranchWiseSummary Then
                    If blnInclBankWith0Chqs Then
                        If homeClearing = 1 Then
                            ' For home clearing, clearing branches of the approved banks that are
                            ' outside the approved branch list are added with zero totals.
                            strSql = strSql & " UNION " _
                                    & " select 0 as amount,0 as cheque,cb.name,cb.code as bkcode from  clearingbranches cb" _
                                    & " where cb.bankcode in (" & vrBkApprStr & ") and cb.code not in (" & vrBrApprStr & ")"

                        Else
                            ' Otherwise, city banks outside the approved bank list are added with
                            ' zero totals, so they still show on the schedule.
                            strSql = strSql & " UNION " _
                                   & " select 0 as amount,0 as cheque,cb.name,cb.code as bkcode from  clearingbanks cb" _
                                   & " where cb.citycode in (" & pCityCode & ") and cb.code not in (" & vrBkApprStr & ") "

                        End If
                    End If
                End If
            End If
            Return strSql
        Catch ex As Exception
            ' Any failure, including a non-numeric list value met in the comparisons above, is
            ' rethrown through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "BuildSqlStringForSchd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per trndate with total amount, first and last auto (strecno, endrecno) and
    ''' cheque count. It covers authorised, unlocked, status-0 entries of one branch and clearing
    ''' type that have lotno=0 and no lotdate. lgEndAuto above zero caps the auto range.
    ''' </summary>
    Public Function GetListToPrepareLots(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal lgEndAuto As Integer, Optional ByVal blnIsClearingThroughServiceBranch As Boolean = False) As DataTable
        Dim sb As New StringBuilder

        Try
            ' The Oracle text uses ROWNUM and (+) outer joins. The other text uses TOP 1
            ' correlated subqueries. blnIsClearingThroughServiceBranch is read only in the
            ' non-Oracle type 6 branch.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Type 6 covers returns: returnindicator=1, taken from Returned_At_Clearing, with
                ' voucher type ClgOutward_Outwd.
                If intClgTp = 6 Then
                    sb.Append("select c.trndate,NVL(sum(c.amount),0) as totamt, max(c2.Auto) AS strecno, max(l2.Auto  ) AS endrecno, count(*) as totalchqs from clearingtransactions c  , " _
                               & " ((select  c1.auto,c1.trndate from clearingtransactions c1 where NVL(c1.Status,0) = 0 And c1.Authorised = 1 and c1.branchcode=" & lgBranchId & _
                               " and c1.locktrn=0 and c1.vouchertakenfrom=" & TransactionType.Returned_At_Clearing & " and c1.vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd & " and c1.clgtype=" & intClgTp & _
                               "  and c1.lotno=0 and c1.lotdate is null and c1.returnindicator = 1  and ROWNUM<2 order by c1.auto)    ) c2 , " _
                               & "(" & "(select  c2.auto,c2.trndate from clearingtransactions c2  where NVL(c2.Status,0) = 0 And c2.Authorised = 1 and c2.branchcode=" & lgBranchId & _
                               " and c2.locktrn=0 and c2.vouchertakenfrom=" & TransactionType.Returned_At_Clearing & " and c2.vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd & " and c2.clgtype=" & intClgTp & _
                               "  and c2.lotno=0  and c2.lotdate is null and c2.returnindicator = 1  and ROWNUM<2 ")
                    ' This limit goes into the l2 derived table only; this branch adds no auto
                    ' limit to the main rows.
                    If lgEndAuto > 0 Then
                        sb.Append(" and c2.auto<=" & lgEndAuto)
                    End If
                    ' The (+) joins on trndate keep dates with no match in c2 or l2. ROWNUM<2 lets
                    ' each derived table return at most one row, so max() just carries that value
                    ' through the grouping.
                    sb.Append(" order by c2.auto desc)" & "    ) l2 " _
                               & " where (c.TrnDate = c2.TrnDate(+)) and (c.TrnDate = l2.TrnDate(+)) and c.clgtype =" & intClgTp & " And c.Authorised = 1 And c.locktrn = 0 " _
                                                                        & " and NVL(c.status,0)=0 and c.branchcode=" & lgBranchId _
                                                                        & " and c.returnindicator = 1 and c.vouchertakenfrom=" & TransactionType.Returned_At_Clearing _
                                                                        & " and c.vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd _
                                                                        & " and c.lotno=0 and c.lotdate is null")


                    sb.Append(" group by c.trndate")
                Else 'Order returns like a Outward
                    ' Ordinary clearing types take entries whose returnindicator is 0 or null,
                    ' without the voucher conditions used for type 6.
                    sb.Append("select c.trndate,NVL(sum(c.amount),0) as totamt,max(c2.Auto) AS strecno,max(l2.Auto) as endrecno, count(*) as totalchqs" _
                                     & " from clearingtransactions c , " _
                                     & "  ((select  c1.auto,c1.trndate from clearingtransactions c1 where NVL(c1.Status,0) = 0 " _
                                     & "And c1.Authorised = 1 and c1.branchcode=" & lgBranchId & " and c1.locktrn=0 and c1.clgtype=" & intClgTp & " and c1.lotno=0 and c1.lotdate is null  " _
                                     & " and (c1.returnindicator = 0 or c1.returnindicator is null)  and ROWNUM<2 order by c1.auto)    ) c2  ," _
                                     & " ((select  c2.auto,c2.trndate from clearingtransactions c2  where NVL(c2.Status,0) = 0 " _
                                     & "And c2.Authorised = 1 and c2.branchcode=" & lgBranchId & " and c2.locktrn=0 and c2.clgtype=" & intClgTp & " and c2.lotno=0 and c2.lotdate is null  " _
                                     & " and (c2.returnindicator = 0 or c2.returnindicator is null) and  ROWNUM<2 ")
                    If lgEndAuto > 0 Then
                        sb.Append(" and c2.auto<=" & lgEndAuto)
                    End If
                    ' l2 holds the single auto for the end of the range, limited by lgEndAuto when
                    ' that is positive.
                    sb.Append(" order by c2.auto desc)   ) l2 " _
                                     & " where (c.trndate = c2.trndate(+)) and (c.trndate= l2.trndate(+)) and c.clgtype =" & intClgTp & " And c.Authorised = 1 And c.locktrn = 0 and NVL(c.status,0)=0" _
                                     & " and c.branchcode=" & lgBranchId _
                                     & " and (c.returnindicator = 0 or c.returnindicator is null) and c.lotno=0 and c.lotdate is null")
                    ' Here the main rows are capped as well, so totamt and totalchqs count only
                    ' entries up to lgEndAuto.
                    If lgEndAuto > 0 Then
                        sb.Append(" and c.auto<=" & lgEndAuto)
                    End If
                    sb.Append(" group by c.trndate")
                End If
            Else
                ' Each subquery is correlated to the outer row by trndate, so strecno and endrecno
                ' are taken per date.
                If intClgTp = 6 Then
                    sb.Append("select trndate,isnull(sum(amount),0) as totamt,strecno=(select top 1 c1.auto from clearingtransactions c1 where IsNull(c1.Status,0) = 0 And c1.Authorised = 1")
                    ' When clearing goes through a service branch, entries of every branch whose
                    ' ServiceBranchCode equals lgBranchId are included too. The same choice is
                    ' repeated in both subqueries and the main filter.
                    If blnIsClearingThroughServiceBranch Then

                        sb.Append(" and (c1.branchcode=" & lgBranchId & " or c1.BranchCode in(select Code from BranchMaster where ServiceBranchCode= " & lgBranchId & "))")
                    Else
                        sb.Append(" and c1.branchcode=" & lgBranchId)

                    End If
                    sb.Append(" and c1.locktrn=0 and c1.vouchertakenfrom=" & TransactionType.Returned_At_Clearing _
                                       & " and c1.vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd _
                                       & " and c1.clgtype=" & intClgTp _
                                       & " and c1.trndate=c.trndate and c1.lotno=0 and c1.lotdate is null and c1.returnindicator = 1 order by auto),")

                    ' Ordering by auto descending makes TOP 1 the highest auto on that date, at or
                    ' below lgEndAuto when a limit is given.
                    sb.Append(" endrecno=(select top 1 c2.auto from clearingtransactions c2 where IsNull(c2.Status,0) = 0 And c2.Authorised = 1")
                    If blnIsClearingThroughServiceBranch Then

                        sb.Append(" and (c2.branchcode=" & lgBranchId & " or c2.BranchCode in(select Code from BranchMaster where ServiceBranchCode= " & lgBranchId & "))")
                    Else
                        sb.Append(" and c2.branchcode=" & lgBranchId)

                    End If
                    sb.Append(" and c2.locktrn=0 and c2.vouchertakenfrom=" & TransactionType.Returned_At_Clearing _
                                     & " and c2.vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd _
                                     & " and c2.clgtype=" & intClgTp _
                                     & " and c2.trndate=c.trndate and c2.lotno=0  and c2.lotdate is null and c2.returnindicator = 1")
                    If lgEndAuto > 0 Then
                        sb.Append(" and c2.auto<=" & lgEndAuto)
                    End If
                    ' In this type 6 branch the main rows have no auto cap, so the count and total
                    ' cover the whole date even when endrecno is limited.
                    sb.Append(" order by c2.auto desc), count(*) as totalchqs from clearingtransactions c" _
                               & " where clgtype =" & intClgTp & " And Authorised = 1 And locktrn = 0" _
                               & " and IsNull(status,0)=0 and ")
                    ' The service-branch test must match the subqueries, or the first and last
                    ' autos could come from branches that the totals leave out.
                    If blnIsClearingThroughServiceBranch Then

                        sb.Append(" (branchcode=" & lgBranchId & " or BranchCode in(select Code from BranchMaster where ServiceBranchCode= " & lgBranchId & "))")
                    Else
                        sb.Append(" branchcode=" & lgBranchId)

                    End If

                    sb.Append("  and returnindicator = 1 and vouchertakenfrom=" & TransactionType.Returned_At_Clearing _
                                     & " and vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd _
                                     & " and lotno=0 and lotdate is null")
                    sb.Append(" group by trndate")
                Else 'Order returns like an Outward

                    ' strecno is the lowest auto and endrecno the highest auto of the date's
                    ' unlotted non-return entries.
                    sb.Append("select trndate,isnull(sum(amount),0) as totamt,strecno=(select top 1 c1.auto from clearingtransactions c1 where IsNull(c1.Status,0) = 0 And c1.Authorised = 1" _
                                     & " and c1.branchcode=" & lgBranchId & " and c1.locktrn=0 and c1.clgtype=" & intClgTp _
                                     & " and c1.trndate=c.trndate and c1.lotno=0 and c1.lotdate is null" _
                               & " and (c1.returnindicator = 0 or c1.returnindicator is null) order by auto)," _
                                    & " endrecno=(select top 1 c2.auto from clearingtransactions c2 where IsNull(c2.Status,0) = 0 And c2.Authorised = 1" _
                                     & " and c2.branchcode=" & lgBranchId & " and c2.locktrn=0 and c2.clgtype=" & intClgTp _
                                     & " and c2.trndate=c.trndate and c2.lotno=0 and c2.lotdate is null" _
                                & " and (c2.returnindicator = 0 or c2.returnindicator is null)")
                    ' The cap applies to endrecno here and, below, to the counted rows.
                    If lgEndAuto > 0 Then
                        sb.Append(" and c2.auto<=" & lgEndAuto)
                    End If
                    sb.Append(" order by c2.auto desc), count(*) as totalchqs from clearingtransactions c" _
                                      & " where clgtype =" & intClgTp & " And Authorised = 1 And locktrn = 0" _
                                      & " and IsNull(status,0)=0 and branchcode=" & lgBranchId _
                                & " and (returnindicator = 0 or returnindicator is null) and lotno=0 and lotdate is null")

                    ' With lgEndAuto = 500, entries with higher auto on any date are left out of
                    ' totamt and totalchqs.
                    If lgEndAuto > 0 Then
                        sb.Append(" and auto<=" & lgEndAuto)
                    End If

                    sb.Append(" group by trndate")
                End If

            End If

            ' The finished text is run through OpenDataTable with this class's TableName.
            Return OpenDataTable(sb.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToPrepareLots", gModuleName, True)
        Finally
            ' The builder reference is released whether the query succeeds or throws.
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the full rows of one branch, clearing type and transaction date that are still
    ''' unlotted, optionally capped at lgEndAuto. It uses the same return and non-return split as
    ''' GetListToPrepareLots.
    ''' </summary>
    Public Function GetListForMarkingOfLotEntries(ByVal lgBranchId As Integer, ByVal intClgType As Short, ByVal vrTrnDate As Object, ByVal lgEndAuto As Integer) As DataTable
        Dim strSql As String
        Try
            ' GetSelectQuery provides the column list for clearingtransactions. GetIsNullForSQL
            ' supplies the database's null-replacement function, so status null is treated as 0.
            strSql = dbHelper.GetSelectQuery("clearingtransactions") & " where " & GetIsNullForSQL() & "(status,0)=0 and authorised=1 and locktrn=0 and lotno=0 and lotdate is null and " _
                         & "branchcode=" & lgBranchId & " and clgtype=" & intClgType & " and trndate='" & Me.GetDateStringForSQL(vrTrnDate, False) & "'"
            ' Type 6 keeps returns only (returnindicator=1, Returned_At_Clearing,
            ' ClgOutward_Outwd). Every other type excludes returns.
            If intClgType = 6 Then
                strSql = strSql & " and returnindicator=1 and vouchertakenfrom=" & TransactionType.Returned_At_Clearing _
                                 & " and vouchertype=" & VoucherTypesEnum.ClgOutward_Outwd
            Else
                strSql = strSql & " and (returnindicator=0 or returnindicator is null)"
            End If
            ' Zero or a negative lgEndAuto leaves the date's rows uncapped.
            If lgEndAuto > 0 Then strSql = strSql & " and auto<=" & lgEndAuto
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            ' Errors are wrapped by LANVOVEXError with this method's name, like the other methods
            ' here.
            Throw LANVOVEXError(ex, "GetListForMarkingOfLotEntries", gModuleName, True)
        End Try
    End Function

#End Region


End Class
