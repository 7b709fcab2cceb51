' Builds SQL queries over clearingtransactions and its master tables (branchmaster, clearingbanks,
' clearingbranches, trnclgdetails) and returns the results as DataTables. Each public method
' assembles a SELECT from its arguments, choosing filters by clearing type, posting state,
' database type or date range, then passes the text to OpenDataTable with the inherited TableName.
' Most methods wrap a failure with LANVOVEXError and rethrow it. GetBranchWiseTotalListForPost_Cr
' returns Nothing instead. Comma-separated numeric lists are parsed again by ToIntegerList before
' they go into IN clauses. Most dates are formatted through GetDateStringForSQL, but
' GetStart_EndAutoNoForLot uses its date argument's string form directly.
#Region "Imports"

Imports System.Text
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

#End Region

Partial Public Class dClearingTransactions
    Inherits DataCommon

#Region "Constants"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns at most TopRecNo rows for one branch, clearing type and transaction date. The rows
    ''' must be authorised, unposted, without a lot and unlocked, with auto above lgStAfterRecNo, in
    ''' auto order. Passing the last auto received as lgStAfterRecNo pages forward; for example
    ''' TopRecNo=50 and lgStAfterRecNo=1200 yields the first 50 rows with auto 1201 or more.
    ''' blnIsClearingThroughServiceBranch is read only on the non-Oracle path.
    ''' </summary>
    Public Function GetStart_EndAutoNoForLot(ByVal intClgTp As Integer, ByVal lgBranchId As Integer, ByVal vrTrnDate As Object, ByVal TopRecNo As Integer, ByVal lgStAfterRecNo As Integer, Optional ByVal blnIsClearingThroughServiceBranch As Boolean = False) As System.Data.DataTable
        Dim sSQL As String
        Try

            ' Oracle has no TOP, so its branch wraps the ordered query in a subquery and limits it
            ' by rownum outside.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                sSQL = "select * from (select " & dbHelper.GetFieldNames("clearingtransactions") & _
                    " from clearingtransactions where branchcode=" & lgBranchId & _
                    " and clgtype=" & intClgTp & " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and (lotno=0 or lotno is null)" & _
                    " and lotdate is null and trndate='" & vrTrnDate & "'" & " and locktrn=0 "

                ' Clearing type 6 keeps only return-flagged clearing vouchers taken from
                ' customers. Every other type excludes return-flagged rows, and a null
                ' returnindicator counts as not returned.
                If intClgTp = 6 Then
                    sSQL += " and returnindicator=1 and vouchertype=" & EnumClass.VoucherTypesEnum.ClearingVoucher & " and vouchertakenfrom=" & EnumClass.VoucherTakenFromEnum.Customer
                Else
                    sSQL += " and (returnindicator=0 or returnindicator is null)"
                End If

                ' The closing parenthesis ends the subquery, so rownum is applied after the ORDER
                ' BY. rownum < TopRecNo + 1 keeps exactly TopRecNo rows.
                sSQL += " and auto>" & lgStAfterRecNo & " order by auto ) where rownum< " & TopRecNo + 1

            Else

                sSQL = "select top " & TopRecNo & " " & dbHelper.GetFieldNames("clearingtransactions")

                ' In service-branch mode the query also takes rows from every branch whose
                ' ServiceBranchCode in BranchMaster equals lgBranchId.
                If blnIsClearingThroughServiceBranch Then
                    sSQL = sSQL & " from clearingtransactions where ( branchcode=" & lgBranchId & " or BranchCode in(select Code from BranchMaster where ServiceBranchCode=" & lgBranchId & "))  and clgtype=" & intClgTp & " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and (lotno=0 or lotno is null)" & " and lotdate is null and trndate='" & vrTrnDate & "'" & " and locktrn=0 "
                Else
                    sSQL = sSQL & " from clearingtransactions where  branchcode=" & lgBranchId & " and clgtype=" & intClgTp & " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and (lotno=0 or lotno is null)" & " and lotdate is null and trndate='" & vrTrnDate & "'" & " and locktrn=0 "
                End If

                If intClgTp = 6 Then
                    sSQL += " and returnindicator=1 and vouchertype=" & EnumClass.VoucherTypesEnum.ClearingVoucher & " and vouchertakenfrom=" & EnumClass.VoucherTakenFromEnum.Customer
                Else
                    sSQL += " and (returnindicator = 0 or returnindicator is null)"
                End If

                sSQL += " and auto>" & lgStAfterRecNo & " order by auto"
            End If

            GetStart_EndAutoNoForLot = OpenDataTable(sSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetStart_EndAutoNoForLot", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Drops the named view, recreates it from strCrVwQry and returns its rows ordered by bkcode,
    ''' so the view's query must produce a bkcode column. If either DropView or CreateView returns
    ''' False, the result is Nothing and no query runs.
    ''' </summary>
    Public Function CreateView_RtnRcdSet(ByVal strViewName As String, ByVal strCrVwQry As String) As System.Data.DataTable
        Dim sSQL As String
        Try
            If DropView(strViewName, True) Then
                If CreateView(strViewName, strCrVwQry) Then
                    sSQL = "select * from " & strViewName & " order by bkcode"
                    CreateView_RtnRcdSet = OpenDataTable(sSQL, TableName, True)
                Else
                    CreateView_RtnRcdSet = Nothing
                End If
            Else
                CreateView_RtnRcdSet = Nothing
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "CreateView_RtnRcdSet", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' vrBkDateClgTpLst holds "date^clgtype" pairs separated by "|". Each pair becomes one
    ''' parenthesised condition, and the conditions are joined with OR. When strLots is given, its
    ''' lots are matched to pairs by position, and the whole result is also limited to those lots.
    ''' The base filter keeps only unposted, authorised, unlocked, non-returned crdr=2 rows with a
    ''' lot, from the listed branches.
    ''' </summary>
    Public Function BuildRecordSetForMICRFloppy(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As String, Optional ByVal strLots As String = "") As System.Data.DataTable
        Dim sSQL As String, sDtClgTpLst As String
        Dim arrLots() As String
        Dim iCtr As Integer, sLotCond As String, iTpCnt As Integer
        Try
            ' An empty strLots is skipped here because ToIntegerList would fail on an empty part.
            If strLots <> "" Then
                strLots = ToIntegerList(strLots)
                arrLots = strLots.Split(","c)
            End If

            sSQL = "select c.* from clearingtransactions c where " & GetIsNullForSQL() & _
                "(status,0)=0 and authorised=1 and crdr=2 and lotno>0 " & _
                "and (type<26 or type=30) and locktrn=0 and (returnindicator=0 or returnindicator is null)"

            ' ToIntegerList throws on an empty or non-numeric branch list, so pBranchList must
            ' hold at least one integer.
            sSQL = sSQL & " and branchcode in (" & ToIntegerList(pBranchList) & ")"
            sDtClgTpLst = " and ("

            Dim arr As Object
            Dim ssdate As Object

            arr = Split(vrBkDateClgTpLst, "|")
            ' The loop count comes from UBound, not from the element count. "d1^1|d2^2|" splits
            ' into three elements with UBound 2, so two pairs are read. A single element without
            ' "|" gives UBound 0, which is treated as one pair. Otherwise the element after the
            ' last "|" is not read.
            If UBound(arr) = 0 Then iTpCnt = 1 Else iTpCnt = UBound(arr)

            For iCtr = 0 To iTpCnt - 1
                sLotCond = ""
                If strLots <> "" Then
                    ' Pairs beyond the number of lots get no per-pair lot condition. The lotno IN
                    ' filter added later still limits them to the listed lots.
                    If arrLots.Length > iCtr Then
                        sLotCond = " and  c.lotno = " & arrLots(iCtr)
                    End If
                End If

                ssdate = Split(arr(iCtr), "^")

                ' The date is read with CDate under the current culture before formatting. The
                ' clearing type is parsed as a Long with the invariant culture, so a missing "^"
                ' part or a non-numeric type raises an exception.
                sDtClgTpLst = sDtClgTpLst & "(c.trndate='" & GetDateStringForSQL(CDate(ssdate(0)), False) & "'" & _
                    " and c.clgtype=" & Long.Parse(CStr(ssdate(1)).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & sLotCond & ") "


                ' Adds OR between conditions and closes the group opened by " and (" after the
                ' last one.
                If iCtr <> iTpCnt - 1 Then
                    sDtClgTpLst = sDtClgTpLst & " or "
                Else
                    sDtClgTpLst = sDtClgTpLst & ")"
                End If

            Next iCtr
            If strLots <> "" Then
                sSQL = sSQL & " and c.lotno in (" & strLots & ")"
            End If
            sSQL = sSQL & sDtClgTpLst

            BuildRecordSetForMICRFloppy = OpenDataTable(sSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "BuildRecordSetForMICRFloppy", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the count and amount total for each lot and clearing type on one lot date. It covers
    ''' lgBranchId and every branch it serves as service branch, with clearing types from iFrClgTp
    ''' to iToClgTp inclusive. Grouping by lotdate adds no split because the filter fixes one date.
    ''' The aggregate columns have no alias, so their names depend on the database.
    ''' </summary>
    Public Function GetLotWiseSummaryForServiceBr(ByVal lgBranchId As Integer, ByVal iFrClgTp As Short, ByVal iToClgTp As Short, ByVal vrLotDate As Object) As System.Data.DataTable
        Dim sSQL As String
        Dim rstTmp As System.Data.DataTable
        Try
            sSQL = "select lotno,clgtype,count(*),sum(amount) from clearingtransactions c" & _
                " where ( c.branchcode=" & lgBranchId & " or c.BranchCode in(select Code from BranchMaster where ServiceBranchCode=" & lgBranchId & "))" & _
                " and clgtype between " & iFrClgTp & " and " & iToClgTp & " and lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' and " & GetIsNullForSQL() & _
                "(status,0)=0 and authorised=1 and crdr=2 and c.locktrn=0 and (c.returnindicator=0 or c.returnindicator is null)" & _
                " group by lotno,clgtype,lotdate" & _
                " order by lotno "
            rstTmp = OpenDataTable(sSQL, TableName, True)
            GetLotWiseSummaryForServiceBr = rstTmp
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLotWiseSummaryForServiceBr", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals crdr=2, authorised, status-0 rows of one clearing type and lot date for each clearing
    ''' bank, across branches in the city of lgLoginServiceBr. The totals appear as expr1003 (count)
    ''' and expr1004 (amount). If the branch lookup returns no row, the city code stays 0.
    ''' </summary>
    Public Function BuildRcdSetForBankWiseSummary(ByVal vrLotDate As Object, ByVal intClgTp As Short, ByVal lgLoginServiceBr As Integer, ByVal blnInclZeroBk As Boolean, Optional ByVal FLotNo As Integer = Nothing, Optional ByVal TLotNo As Integer = Nothing) As DataTable

        Dim oBranchMaster As New dBranchMaster, sSQL As String, rstTmp As DataTable, iBranchCityCode As Short

        Try

            rstTmp = oBranchMaster.GetRecord(lgLoginServiceBr, Nothing)


            If rstTmp.Rows.Count > 0 Then iBranchCityCode = rstTmp.Rows(0).Item("CityCode")
            ' Nothing assigned to an Integer is 0, so the inclusive FLotNo..TLotNo range applies
            ' only when FLotNo is non-zero.
            If FLotNo <> Nothing Then
                sSQL = "select c.clgtype,c.bankcode,cb.name,count(*) as expr1003 ,sum(amount) as expr1004 from clearingtransactions c,clearingbanks cb,branchmaster b" & _
                            " where c.bankcode=cb.code and c.clgtype = " & intClgTp & " and c.lotno>0 and c.authorised = 1 and c.status = 0 and c.CrDr = 2" & _
                            " and c.branchcode=cb.branchcode and c.branchcode=b.code" & _
                            " and c.lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' and b.citycode=" & iBranchCityCode & _
                            " and c.lotno >= " & FLotNo & _
                            " and c.lotno <= " & TLotNo & _
                            " group by clgtype,c.bankcode,cb.name"
            Else

                sSQL = "select c.clgtype,c.bankcode,cb.name,count(*) as expr1003,sum(amount) as expr1004 from clearingtransactions c,clearingbanks cb,branchmaster b" & _
                            " where c.bankcode=cb.code and c.clgtype = " & intClgTp & " and c.lotno>0 and c.authorised = 1 and c.status = 0 and c.CrDr = 2" & _
                            " and c.branchcode=cb.branchcode and c.branchcode=b.code" & _
                            " and c.lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' and b.citycode=" & iBranchCityCode & _
                            " group by clgtype,c.bankcode,cb.name"

            End If

            ' Appends one zero row for each clearing bank in the city that has no matching
            ' transaction, with clgtype 0 and both totals 0. Every bank in the city then appears
            ' in the result. UNION also removes duplicate rows.
            If blnInclZeroBk = True Then
                sSQL = sSQL & " Union " & _
                             "select 0 as clgtype,cb.code,cb.name,0 as expr1003,0 as expr1004 from clearingbanks cb,branchmaster b" & _
                               " where cb.code not in (" & _
                                   " select distinct(c.bankcode) from clearingtransactions c,branchmaster b" & _
                                   " where c.clgtype=" & intClgTp & " and c.lotno>0" & _
                                   " and c.branchcode=b.code and b.citycode=" & iBranchCityCode & _
                                   " and c.authorised=1 and " & GetIsNullForSQL() & "(c.status,0)=0" & _
                                   " and c.crdr=2 and c.lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "') and b.code=cb.branchcode" & _
                               " and b.citycode=" & iBranchCityCode

            End If

            BuildRcdSetForBankWiseSummary = OpenDataTable(sSQL, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "BuildRcdSetForBankWiseSummary", gModuleName, True)
        Finally
            ' Releases the branch lookup table and the dBranchMaster instance whether or not the
            ' query succeeded.
            If Not rstTmp Is Nothing Then
                rstTmp = Nothing
            End If

            If Not oBranchMaster Is Nothing Then
                oBranchMaster = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Totals amounts and voucher counts by branch, transaction date and clearing type for
    ''' unlocked, authorised rows that have a lot. The bank, clearing branch and branch must all
    ''' belong to iCityCode. BranchCode 0 means all branches.
    ''' </summary>
    Public Function GetBranchWiseTotalListForPost_Cr(ByVal iCityCode As Short, ByVal intPst_Cr As EnumClass.ClearingPostCreditEnum, ByVal intClgTp As Short, ByVal vrClgDate As Object, Optional ByVal BranchCode As Long = 0) As DataTable
        Dim sSQL As StringBuilder
        sSQL = New StringBuilder

        Try
            sSQL.Append("select c.branchcode,b.name,c.trndate,c.clgtype,sum(amount) as totalamount,count(amount) as totalvouchers" & _
                          " from clearingtransactions c,branchmaster b ,clearingbanks cbk, clearingbranches cbr " & _
                          " where c.locktrn = 0 And c.Authorised = 1 and c.lotno>0 and b.code=c.branchcode " & _
                          " and c.bankcode=cbk.code and c.clgbranch=cbr.code and cbr.bankcode=c.bankcode and cbk.citycode=" & iCityCode & _
                          " and cbr.citycode=" & iCityCode & " and b.citycode=" & iCityCode & _
                          " and c.trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "'")

            If intClgTp = 6 Then
                sSQL.Append(" and c.returnindicator=1 and c.vouchertype=" & EnumClass.VoucherTypesEnum.ClearingVoucher & " and c.vouchertakenfrom=" & EnumClass.VoucherTakenFromEnum.Customer)
            Else
                sSQL.Append(" and (c.returnindicator=0 or c.returnindicator is null)")
            End If

            ' Not_Posted keeps status 0, with null treated as 0, and Returned keeps status 2. Any
            ' other value adds no status filter.
            If intPst_Cr = EnumClass.ClearingPostCreditEnum.Not_Posted Then
                sSQL.Append(" and " & GetIsNullForSQL() & "(c.status,0)=0")
            ElseIf intPst_Cr = EnumClass.ClearingPostCreditEnum.Returned Then
                sSQL.Append(" and " & GetIsNullForSQL() & "(c.status,0)=2")
            End If

            ' Clearing type 99 adds no type filter, so all types are totalled. Because 99 is not
            ' 6, return-flagged rows are still excluded.
            If intClgTp <> 99 Then sSQL.Append(" and c.clgtype=" & intClgTp)

            If BranchCode <> 0 Then sSQL.Append("  and c.BranchCode = " & BranchCode)
            sSQL.Append(" group by c.branchcode,c.trndate,c.clgtype,b.name")

            sSQL.Append(" order by c.branchcode,c.trndate,c.clgtype")

            GetBranchWiseTotalListForPost_Cr = OpenDataTable(sSQL.ToString, TableName, True)
        Catch exp As Exception
            ' Any failure returns Nothing instead of rethrowing, so callers must check for Nothing
            ' before reading rows.
            GetBranchWiseTotalListForPost_Cr = Nothing
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Totals locked (locktrn=1), authorised rows by branch, transaction date and clearing type for
    ''' branches in iCityCode. Not_Posted and Returned also filter on status 0 or 2 and exclude
    ''' return-flagged rows. Other values leave both status and return state unfiltered.
    ''' </summary>
    Public Function GetBranchWiseLockTransactionsList(ByVal iCityCode As Short, ByVal EnForPosting_Cr As EnumClass.ClearingPostCreditEnum) As DataTable
        Dim sSQL As String
        Try
            'Branch master criteria applied to avoid unnecessary records
            sSQL = "select c.branchcode,b.name,c.trndate,c.clgtype,sum(c.amount) as totalamount,count(c.amount) as totalvouchers" & _
                 " from clearingtransactions c,branchmaster b where b.code=c.branchcode and c.locktrn=1 and c.authorised=1 and b.citycode=" & iCityCode
            If EnForPosting_Cr = EnumClass.ClearingPostCreditEnum.Not_Posted Then
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(c.status,0)=0 and (c.returnindicator=0 or c.returnindicator is null)"
            ElseIf EnForPosting_Cr = EnumClass.ClearingPostCreditEnum.Returned Then
                sSQL = sSQL & " and " & GetIsNullForSQL() & "(c.status,0)=2 and (c.returnindicator=0 or c.returnindicator is null)"
            End If

            sSQL = sSQL & " group by c.branchcode,b.name,c.trndate,c.clgtype" & _
                    " order by c.branchcode,c.trndate,c.clgtype"

            GetBranchWiseLockTransactionsList = OpenDataTable(sSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBranchWiseLockTransactionsList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists crdr=2 cheque transactions of one branch that have clearing details, between two dates
    ''' and two amounts. Each row carries account, clearing bank and branch names, operator and
    ''' supervisor codes, and placeholder columns: empty particulars and descriptions, clgtype 1 and
    ''' returnindicator 0. The source table is chosen by comparing the dates with the branch's
    ''' working date.
    ''' </summary>
    Public Function GetListForSpecifiedCritierias(ByVal lgBranchCode As Integer _
            , ByVal vFDate As Object, ByVal vTDate As Object, ByVal lgChqNo As Integer _
            , ByVal crFAmount As Decimal, ByVal crTAmount As Decimal _
            , ByVal iClgBk As Short, ByVal iClgBr As Short) As DataTable
        ' The working date and both range dates are Objects, so the comparisons below are
        ' late-bound.
        Dim vWorkingDt As Object = GetWorkingDate(lgBranchCode)
        Dim sSQL As String, sCond As String
        Dim rstClgTrnDtls As DataTable
        Dim sTable As String = ""
        Try

            'Select from the respective daily, month tables or the monthly view for report performance
            If vWorkingDt = vFDate AndAlso vWorkingDt = vTDate Then
                sTable = "(" & "select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator" _
                & ",supervisor" _
                & " from DailyTransactions)"

            ElseIf (vWorkingDt <> vFDate AndAlso vWorkingDt = vTDate) Then

                ' A different month or year jumps to SkipMonth. Its own same-month test fails the
                ' same way and jumps to SkipMonthView, so a range across months always reads
                ' monthlytrnview.
                If CDate(vFDate).Month = CDate(vTDate).Month Then
                    If CDate(vFDate).Year = CDate(vTDate).Year Then

                        sTable = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator" _
                                    & ",supervisor" _
                                    & " from DailyTransactions " _
                                    & " union all " _
                                    & " select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator" _
                                    & ",supervisor" _
                                    & " from " & GetTrnMonthTableName(CDate(vTDate), True) & " ) "
                    Else : GoTo SkipMonth
                    End If
                Else : GoTo SkipMonth
                End If

            Else
SkipMonth:
                If CDate(vFDate).Month = CDate(vTDate).Month Then
                    If CDate(vFDate).Year = CDate(vTDate).Year Then
                        sTable = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator" _
                                                & ",supervisor" _
                                                & " from " & GetTrnMonthTableName(CDate(vTDate), True) & " ) "
                    Else : GoTo SkipMonthView
                    End If
                Else
' Also reached by GoTo from the month and year checks above when the range spans more than one
' month.
SkipMonthView:
                    'Monthly views applied
                    sTable = "( select trndate,chequenumber,amount,status,auto,crdr,acno,branchcode,actype,operator" _
                    & ",supervisor" _
                    & " from monthlytrnview ) "
                End If
            End If

            'Generate the query
            sSQL = "select c.trndate,a.acno,a.name,c.chequenumber,c.amount,'' as particulars,trd.bankcode clgBankCode,cb.name as cbkname," _
& "trd.branch clgBrCode,cbr.name as cbrname,'' as statdesc,'' as clgdesc,c.status,1 clgtype,0 returnindicator, u.Alphacode as operator ,u1.alphacode as supervisor ,a.CurrencyCode,at.alphacode " _
& " from " & sTable & " c" _
& " inner join trnclgdetails trd on c.auto = trd.auto and c.trndate = trd.trndate and c.crdr = 2 " _
& " left outer join clearingbanks cb on trd.bankcode=cb.code " _
& " left outer join clearingbranches cbr on trd.branch=cbr.code and cb.citycode=cbr.citycode and cbr.bankcode=cb.code " _
& " left outer join branchmaster b on b.code=c.branchcode and b.citycode=cb.citycode and b.citycode=cbr.citycode" _
& " , accounts a,accounttype at,users u , users u1 where c.acno=a.acno and c.branchcode=" & lgBranchCode _
& " and a.actype=at.code and a.currencycode=at.currencycode and c.actype=at.code" _
& " and u.code = c.operator and u1.code = c.supervisor and c.actype=a.actype and a.currencycode=at.currencycode "


            ' Both the date and amount bounds are inclusive, and the amount range is always
            ' applied. With crTAmount 0, for example, only rows with amounts from crFAmount up to
            ' 0 can match.
            sCond = " and c.trndate between '" & GetDateStringForSQL(CDate(vFDate), False) & "' and '" _
            & GetDateStringForSQL(CDate(vTDate), False) & "' and c.amount between " & crFAmount & " and " & crTAmount

            ' Cheque number, clearing bank and clearing branch filter only when positive, so 0
            ' leaves each one open.
            If lgChqNo > 0 Then sCond = sCond & " and c.chequenumber=" & lgChqNo
            If iClgBk > 0 Then sCond = sCond & " and trd.bankcode=" & iClgBk
            If iClgBr > 0 Then sCond = sCond & " and trd.branch=" & iClgBr
            sSQL = sSQL & sCond
            sSQL = sSQL & " order by c.trndate "

            rstClgTrnDtls = OpenDataTable(sSQL, TableName, True)

            GetListForSpecifiedCritierias = rstClgTrnDtls
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForSpecifiedCritierias", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Trims each comma-separated part, parses it as a Long with the invariant culture and joins
    ''' the parts again; for example " 3, 07" becomes "3,7". An empty string or any empty or
    ''' non-numeric part makes Long.Parse throw, so only integer text reaches the SQL.
    ''' </summary>
    Private Shared Function ToIntegerList(ByVal sList As String) As String
        Dim parts() As String = sList.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Long.Parse(parts(i).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function


#End Region

End Class
