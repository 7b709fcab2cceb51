' Builds and runs SQL against the daily transaction table and related tables. It covers
' per-operator work summaries, supervisor passing lists, token and cashier deposit lookups,
' untallied transfer batches, and auto-number lists by scroll or TD batch. Each method
' concatenates its filters into one string and picks the SQL dialect through DBType or
' GetIsNullForSQL. The query runs through OpenDataTable, or ExecuteQuery for the temporary table.
' Any exception is rethrown through LANVOVEXError with the method name and g_modName. Some methods
' return Nothing instead of an empty table when no rows match, while the scroll and batch lookups
' return the table as it comes back, so callers must know which kind they call.
#If GCCORECONFIG = "0" Then
Imports Solroza.CBS.Common
#End If
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Partial Public Class dDailytransactions
    Inherits DataCommon
    ''' <summary>
    ''' Returns, per operator, terminal and branch, counts of credit and debit postings in the date
    ''' range, joined with counts of customers opened, accounts opened and recorded corrections. The
    ''' counts come from workingsummaryuser, from the month transaction table, or from both,
    ''' depending on how fromDate and toDate relate to workingDate.
    ''' </summary>
    Public Function WorkingSummary(ByVal iBranchCode As Integer, ByVal UserWise As Boolean, ByVal workingDate As Date, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal groupNm As String = "", Optional ByVal subGroupNm As String = "") As DataTable
        Dim dt As New DataTable
        Dim strSQL As New StringBuilder
        Dim strSQL3 As New StringBuilder
        Dim sql As String
        Dim sqlste As String = ""
        Dim strTempTableName As String = ""
        Const m_MthdName As String = "WorkingSummary"
        sql = ""
        Try
            Dim sqlmont As String = ""
            ' The month aggregate is built only when the range starts before the working date. Its
            ' table name comes from fromDate alone. When fromDate equals workingDate, strSQL3
            ' stays empty.
            If fromDate <> workingDate Then
                sqlmont = GetTrnMonthTableName(fromDate, True)
                strSQL3.Append(" select branchCode, operator, entrynode, ")
                ' crdr codes 1, 2 and 3 feed the credit columns and 4, 5 and 6 feed the debit
                ' columns. Each correlated subquery counts rows for the same operator, node and
                ' branch within the range. Example: operator 7 on node 3 with two crdr=1 rows and
                ' one crdr=4 row gives crcash 2, TotalCredit 2, drcash 1, TotalDebit 1 and Total
                ' 3.
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 1 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as crcash,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc  where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 2 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as crclg,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 3 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as crtrans,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr in (1,2,3) and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as TotalCredit,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 4 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as drcash,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 5 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as drclg,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr = 6 and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as drtrans,")
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.crdr in (4,5,6) and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as TotalDebit,")
                ' Total counts every row of the group whatever its crdr, so it can exceed
                ' TotalCredit plus TotalDebit if other crdr values exist.
                strSQL3.Append("  (select count(auto) from " & sqlmont & " dcc where dcc.operator = d.operator and dcc.entrynode = d.entrynode and dcc.branchcode=d.branchcode and dcc.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') as Total ")
                strSQL3.Append(" from " & sqlmont & " d ")
                ' Rows with no node or no operator form no group, so their postings never reach
                ' any count.
                strSQL3.Append(" where entrynode is not null and operator is not null ")
                strSQL3.Append("  and d.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' ")
                strSQL3.Append(" group by branchcode, operator, entrynode ")
            End If
            ' A range of only the working date reads workingsummaryuser alone. A range that starts
            ' earlier but ends on the working date adds the month aggregate. Any other range uses
            ' the month aggregate only.
            If fromDate = workingDate And toDate = workingDate Then
                sqlste = "workingsummaryuser"
            ElseIf fromDate <> workingDate AndAlso toDate = workingDate Then
                ' The union needs workingsummaryuser to return the same twelve columns in the same
                ' order as strSQL3. UNION also drops rows that are exact duplicates across the two
                ' sources.
                sqlste = "(" & strSQL3.ToString & " union select * from workingsummaryuser )"
            Else
                sqlste = "(" & strSQL3.ToString & ")"
            End If
            ' Correction counts are staged in a temporary table so both joins below can read it.
            ' DBType 2 creates a permanent table that the Finally block drops, and DBType 1 uses a
            ' session-local # table. Only these two values create the table.
            Select Case DBType
                Case 2
                    ' The name joins the 12-hour hhmmss time, a random 0 to 999 and the literal
                    ' 1111. Example: at 02:05:09 with Rnd 0.4567 the name is
                    ' OprWorkSummary0205094561111.
                    strTempTableName = "OprWorkSummary" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & 1111
                    ' DISTINCT on batchid, operator, corrdate and tablecode makes several change
                    ' rows from one batch count once. The joins read tablecode 50 as customer
                    ' corrections and 3, 4, 93, 112 and 133 as account corrections.
                    sql = " create table " & strTempTableName & " as select distinct batchid,operator,corrdate,tablecode from changehistory where tablecode in (50,3,4,93,112,133) and corrdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"
                    ExecuteQuery(sql, True, 180)
                Case 1
                    strTempTableName = "#OprWorkSummary" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & 1111
                    sql = " select distinct batchid,operator,corrdate,tablecode into  " & strTempTableName & " from changehistory where tablecode in (50,3,4,93,112,133) and corrdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"
                    ExecuteQuery(sql, False, 180)
            End Select
            ' Both branches build the same columns and joins. UserWise orders by alphacode only,
            ' and the other branch also orders by entrynode.
            If UserWise Then

                ' Terminals is outer-joined so a node with no terminal row still appears, with a
                ' null nodeaddress. Users is comma-joined and tied to the summary by the WHERE
                ' clause. The left joins that follow attach to users through u.code.
                strSQL.Append("SELECT w.operator,u.name UserName, u.alphacode, w.entrynode,t.nodeaddress, crcash, crclg, crtrans, TotalCredit, drcash, drclg, drtrans, TotalDebit, Total,custopencount,custcorrcount,acopencount,accorrcount FROM " & sqlste & "  w left outer join terminals t on w.entrynode = t.code, users u  ")

                ' These are left joins, so an operator with no opened customers, opened accounts
                ' or corrections gets null in that column, not zero.
                strSQL.Append("left outer join  (select operator,count(operator) custopencount from customer where opendate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                strSQL.Append(" group by operator) custopen on u.code = custopen.operator ")
                strSQL.Append(" left outer join (select operator,count(operator) custcorrcount from " & strTempTableName & " where tablecode=50 group by operator) custcorr on u.code = custcorr.operator ")

                strSQL.Append(" left outer join (select operator,count(operator) acopencount   from accounts where openingdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' group by operator ) acopen on u.code = acopen.operator ")
                strSQL.Append(" left outer join (select operator,count(operator) accorrcount from " & strTempTableName & " where tablecode in (3,4,93,112,133) group by operator) accorr on u.code = accorr.operator ")
                ' The group filter is an inner join, so users not mapped to the group drop out
                ' entirely. Quotes are doubled before embedding. A blank subgroup or "ALL" leaves
                ' the subgroup unrestricted.
                If groupNm.Trim.Length > 0 Then
                    strSQL.Append("inner join usergroupmapping ug on u.code = ug.code and ug.groupname='" & Replace(groupNm.Trim, "'", "''") & "' ")
                    If subGroupNm.Trim.Length > 0 AndAlso subGroupNm.Trim <> "ALL" Then
                        strSQL.Append(" and subgroupname='" & Replace(subGroupNm.Trim, "'", "''") & "' ")
                    End If
                End If
                strSQL.Append(" where w.operator = u.code and w.branchcode = " & iBranchCode)
                strSQL.Append(" order by alphacode")
            Else

                ' Same query as the UserWise branch, differing only in the ORDER BY at the end.
                strSQL.Append("SELECT w.operator,u.name UserName, u.alphacode, w.entrynode,t.nodeaddress, crcash, crclg, crtrans,TotalCredit, drcash, drclg, drtrans, TotalDebit, Total,custopencount,custcorrcount,acopencount,accorrcount FROM " & sqlste & " w left outer join terminals t on w.entrynode = t.code, users u  ")

                strSQL.Append("left outer join  (select operator,count(operator) custopencount from customer where opendate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                strSQL.Append(" group by operator) custopen on u.code = custopen.operator ")
                strSQL.Append(" left outer join (select operator,count(operator) custcorrcount from " & strTempTableName & " where tablecode=50 group by operator) custcorr on u.code = custcorr.operator ")
                strSQL.Append(" left outer join (select operator,count(operator) acopencount   from accounts where openingdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' group by operator ) acopen on u.code = acopen.operator ")
                strSQL.Append(" left outer join (select operator,count(operator) accorrcount from " & strTempTableName & " where tablecode in (3,4,93,112,133) group by operator) accorr on u.code = accorr.operator ")
                If groupNm.Trim.Length > 0 Then
                    strSQL.Append("inner join usergroupmapping ug on u.code = ug.code and ug.groupname='" & Replace(groupNm.Trim, "'", "''") & "' ")
                    If subGroupNm.Trim.Length > 0 AndAlso subGroupNm.Trim <> "ALL" Then
                        strSQL.Append(" and subgroupname='" & Replace(subGroupNm.Trim, "'", "''") & "' ")
                    End If
                End If
                strSQL.Append(" where w.operator = u.code and w.branchcode = " & iBranchCode)
                strSQL.Append(" order by alphacode, w.entrynode ")
            End If

            ' The temporary table's name is passed as the second argument of OpenDataTable.
            dt = OpenDataTable(strSQL.ToString, strTempTableName, True)

            ' No rows gives Nothing rather than an empty table, so callers must test for Nothing.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return Nothing
            End If

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        Finally
            ' Only the DBType 2 table is dropped here, because the # table belongs to the session.
            ' Any drop error is swallowed so it cannot replace the result or the exception already
            ' being thrown.
            If DBType = 2 AndAlso strTempTableName.Length > 0 Then
                Try
                    ExecuteQuery(" drop table " & strTempTableName, True, 180)
                Catch
                End Try
            End If

            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads supervisor passing counts for one branch, from Passingsummaryuser_Net when UserWise
    ''' and from Passingsummary_Net otherwise. Errors are reported under the name PassingSummary.
    ''' </summary>
    Public Function PassingSummaryNet(ByVal iBranchCode As Integer, ByVal UserWise As Boolean) As DataTable
        Dim dt As New DataTable
        Dim sqlste As String = ""
        Dim sql As String
        Const m_MthdName As String = "PassingSummary"
        sql = ""
        Try
            If UserWise Then
                ' An empty entrynode column is added so both shapes carry that column, though it
                ' sits last here and third in the other branch.
                sql = "SELECT w.supervisor, u.alphacode, crcash, crclg, crtrans, TotalCredit, drcash, drclg, drtrans, TotalDebit, Total,'' as entrynode FROM Passingsummaryuser_Net w , users u  where w.supervisor = u.code"
                sql += " and w.branchcode = " & iBranchCode
                sql += " order by alphacode"
            Else
                sql = "SELECT w.supervisor, u.alphacode, w.entrynode, crcash, crclg, crtrans,TotalCredit, drcash, drclg, drtrans, TotalDebit, Total FROM Passingsummary_Net w , users u  where w.supervisor = u.code"
                sql += " and w.branchcode = " & iBranchCode
                sql += " order by alphacode, w.entrynode "
            End If
            ' No rows gives Nothing, not an empty table.
            dt = OpenDataTable(sql, TableName, True)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return Nothing
            End If

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    '-------------------------------PassingSummary(BranchWise)-------------------------------------'
    Public Function PassingSummary(ByVal iBranchCode As Integer, ByVal iUserID As Integer) As DataTable
        ' Lists the day's passing rows where the user is either operator or supervisor, ordered by
        ' auto, with a CR or DR label added.
        Dim dt, PassData As New DataTable
        Dim DR As DataRow
        Dim sqlste As String = ""
        Dim sql As String
        Const m_MthdName As String = "PassingSummary"
        sql = ""
        Try


            ' CrDrDesc is seeded as the literal 'CR' so the column exists as text before the loop
            ' rewrites it.
            sql = "SELECT Auto, Acno, Name, CrDr, 'CR' as CrDrDesc, TrnType, Amount, OPRALPHA, SPRALPHA FROM PassingSummary"
            sql += " where branchcode = " & iBranchCode & " and (operator = " & iUserID & " or supervisor = " & iUserID & ") "

            sql += " order by auto "
            dt = OpenDataTable(sql, TableName, True)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return Nothing
            End If

            For Each DR In dt.Rows
                ' crdr 1 to 3 is a credit and 4 upward a debit. Example: crdr 2 gives CR and crdr
                ' 5 gives DR.
                If DR("crdr") < 4 Then DR("crdrdesc") = "CR" Else If DR("crdr") > 3 Then DR("crdrdesc") = "DR"
            Next

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    '-------------------------------------------------------------------

    Public Function GetMultipleDrRecordsByTokenID(ByVal iBranchId As Integer, ByVal vTrnDate As DateTime, ByVal strTokenID As String, ByRef DenominationStat As EnumClass.DenominationStatusEnum, ByRef TrnAuthoStat As EnumClass.TransactionAuthoriseEnum, Optional ByVal dt As DataTable = Nothing) As DataTable
        ' Selects debit (crdr 4) postings of type 18 for one token on one date whose denomination
        ' flag equals DenominationStat and whose status is null or 0. Accounts and accounttype are
        ' joined on both account type and currency code. The ByRef parameters are only read.
        Dim sql As String
        Const m_MthdName As String = "GetMultipleDrRecordsByTokenID"
        Try
            sql = "select d.auto,d.acno,a.name,d.particulars,d.chequenumber, " & _
               "d.chequedate,d.amount,d.authorised,d.scrollid,d.cashierauto,d.denominationflag,at.alphacode,a.currencycode,d.currencyrate,d.currencyamount from  " & _
               "dailytransactions d,accounts a,accounttype at where  " & _
               "a.actype=at.code and a.currencycode=at.currencycode and d.actype=at.code and d.acno=a.acno and d.denominationflag=" & DenominationStat & _
                " and  " & GetIsNullForSQL() & "(d.status,0)=0 and d.crdr=4 and d.type=18 and d.branchcode=" & _
                iBranchId & " and d.trndate='" & GetDateStringForSQL(vTrnDate, False) & "' " & _
               " and d.tokenid='" & Replace(strTokenID, "'", "''") & "'"
            ' 99 means no authorisation filter. Any other value must match d.authorised exactly.
            If TrnAuthoStat <> 99 Then sql += " and d.authorised=" & TrnAuthoStat
            sql += " order by d.auto"

            ' The optional dt supplied by the caller is passed to OpenDataTable together with the
            ' query.
            Return OpenDataTable(sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists credit cash (crdr 1) postings of type 18 that came from VoucherTakenFrom 13 with the
    ''' given cashier auto number, joined to the account name and transaction type name.
    ''' </summary>
    Public Function GetListForMultipleDepTakenFromCashier(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal lngCashierAuto As Integer, ByRef TrnAuthoStat As EnumClass.TransactionAuthoriseEnum) As DataTable
        Dim sql As String
        Const m_MthdName As String = "GetListForMultipleDepTakenFromCashier"
        Try
            ' vTrnDate is converted with CDate, so a value that is not a date throws and the error
            ' is wrapped below.
            sql = "select d.auto as recno,a.acno,a.name,d.amount,t.name as trntype," & _
            "d.depositNumber,  d.particulars,d.tdbatchnumber from accounts a,dailytransactions d,transactiontype t " & _
            " where a.acno=d.acno and t.code=d.type and " & GetIsNullForSQL() & "(d.status,0)=0  and d.branchcode=" & iBranchId & _
            " and d.trndate='" & GetDateStringForSQL(CDate(vTrnDate), False) & "'  and d.cashierauto=" & lngCashierAuto & " and d.vouchertakenfrom=" & 13 & " and d.type=18 and d.crdr=1"
            ' As above, 99 skips the authorisation filter.
            If TrnAuthoStat <> 99 Then sql += " and d.authorised=" & TrnAuthoStat
            sql += " order by d.auto"
            Return OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists unauthorised transfer scrolls for a branch, with credit and debit totals per scroll
    ''' and the operator's alpha code. Errors are reported under the name
    ''' GetListForMultipleDepTakenFromCashier.
    ''' </summary>
    Public Function GetUnTalliedTransferBatchLst(ByVal lgBranchId As Integer) As DataTable
        Dim dt As New DataTable
        Const m_MthdName As String = "GetListForMultipleDepTakenFromCashier"
        Try
            Dim strSql As String
            ' The Oracle form wraps each scalar subquery in MAX so it is legal beside the GROUP
            ' BY, and it uses nvl. The other form uses alias= syntax and isnull.
            If DBType = 2 Then
                ' cramt sums currencyamount of crdr 3 rows and dramt sums amount of crdr 6 rows
                ' across the whole scroll, whatever the operator or node. Grouping by crdr gives a
                ' mixed scroll two groups with equal totals, and DISTINCT then merges them into
                ' one row.
                strSql = "select distinct scrollid, max((select sum(currencyamount) from dailytransactions d  where d.scrollid=dl.scrollid and d.crdr=3 and " & _
                        " d.authorised=0 and nvl(d.status,0)=0 and d.branchcode=dl.branchcode)) as cramt, max((select sum(amount) from dailytransactions d " & _
                        " where d.scrollid=dl.scrollid and d.crdr=6 and  d.authorised=0 and nvl(d.status,0)=0 and d.branchcode=dl.branchcode)) as dramt, 0 as diff," & _
                        "dl.entrynode,max((select alphacode from users where code=dl.operator)) as doperator, 0 as TrsfBatchEnum  ,dl.operator as operatorid " & _
                        " from dailytransactions dl  " & _
                        " where   crdr in (3,6) and authorised=0 and nvl(status,0)=0 and scrollid >0  and dl.VoucherTakenFrom<>13 and dl.VoucherTakenFrom<>1056  and dl.branchcode=" & lgBranchId & " group by branchcode,scrollid,crdr,entrynode,operator  " & _
                        " order by scrollid"
            Else
                strSql = "select distinct scrollid,cramt=(select sum(currencyamount) " & _
                    " from dailytransactions d where d.scrollid=dl.scrollid and d.crdr=3  and d.authorised=0 and isnull(d.status,0)=0 and d.branchcode=dl.branchcode), " & _
                    "dramt=(select sum(amount) from dailytransactions d  where d.scrollid=dl.scrollid and d.crdr=6 and d.authorised=0 " & _
                    " and isnull(d.status,0)=0 and d.branchcode=dl.branchcode), cast(0 as decimal) as diff,dl.entrynode, " & _
                    "doperator=(select alphacode from users where code=dl.operator), 0 as TrsfBatchEnum " & _
                    ",dl.operator as operatorid" & _
                    " from dailytransactions dl " & _
                    " where crdr in (3,6) and authorised=0 and isnull(status,0)=0 and scrollid >0  and dl.VoucherTakenFrom<>13" & _
                    " and dl.VoucherTakenFrom<>1056  and dl.branchcode=" & lgBranchId & " group by branchcode,scrollid,crdr,entrynode,operator " & _
                    " order by scrollid"
            End If

            dt = OpenDataTable(strSql, TableName, True)

            ' No rows gives Nothing, not an empty table.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns auto numbers and voucher details of transfer postings (crdr 3 or 6) in one scroll on
    ''' one date. Unlike most methods here, an empty table is returned as is.
    ''' </summary>
    Public Function GetAutoNoListByScrollID(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal lgScrollID As Integer, ByVal tAuthoStat As EnumClass.TransactionAuthoriseEnum, Optional ByVal blnExcludeInterestApp As Boolean = False) As DataTable
        Dim dt As New DataTable
        Const m_MthdName As String = "GetAutoNoListByScrollID"
        Try
            Dim sql As String
            ' When getBankNature() returns 11 there is no branch filter, so matching scroll rows
            ' of every branch come back. Otherwise lgBranchId is compared with transactioncode,
            ' not branchcode.
            If getBankNature() = 11 Then
                sql = "select auto,crdr,VoucherType,VoucherTakenFrom,branchcode,tdbatchnumber from dailytransactions where " & _
                      GetIsNullForSQL() & "(status,0)=0 and crdr in (3,6)  and scrollid=" & lgScrollID & " and trndate='" & _
                      GetDateStringForSQL(vTrnDate, False) & "'"
            Else
                sql = "select auto,crdr,VoucherType,VoucherTakenFrom,branchcode,tdbatchnumber from dailytransactions where " & _
                      GetIsNullForSQL() & "(status,0)=0 and crdr in (3,6) and transactioncode=" & lgBranchId & _
                      " and scrollid=" & lgScrollID & " and trndate='" & GetDateStringForSQL(vTrnDate, False) & "'"
            End If
            ' Only 1 or 0 adds an authorised filter. Any other value returns both states.
            If tAuthoStat = 1 Then
                sql += " and authorised=1"
            ElseIf tAuthoStat = 0 Then
                sql += " and authorised=0"
            End If
            ' Rows with VoucherTakenFrom 201 are dropped. A null value counts as 0, so those rows
            ' are kept.
            If blnExcludeInterestApp Then
                sql += " And " & GetIsNullForSQL() & "(VoucherTakenFrom,0)<>201"
            End If
            sql += " order by auto"
            dt = OpenDataTable(sql, TableName, True)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same as the non-11 path of GetAutoNoListByScrollID, and errors are reported under that name.
    ''' </summary>
    Public Function GetAutoNoListByScrollIDFORGLPLApproval(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal lgScrollID As Integer, ByVal tAuthoStat As EnumClass.TransactionAuthoriseEnum, Optional ByVal blnExcludeInterestApp As Boolean = False) As DataTable
        Dim dt As New DataTable
        Const m_MthdName As String = "GetAutoNoListByScrollID"
        Try
            Dim sql As String
            sql = "select auto,crdr,VoucherType,VoucherTakenFrom,branchcode,tdbatchnumber from dailytransactions where " & _
                 GetIsNullForSQL() & "(status,0)=0 and crdr in (3,6) and transactioncode=" & lgBranchId & _
                 " and scrollid=" & lgScrollID & " and trndate='" & GetDateStringForSQL(vTrnDate, False) & "'"
            If tAuthoStat = 1 Then
                sql += " and authorised=1"
            ElseIf tAuthoStat = 0 Then
                sql += " and authorised=0"
            End If
            If blnExcludeInterestApp Then
                ' Here the exclusion flag also narrows the result to debit rows (crdr 6, given the
                ' 3 or 6 filter) on account types 1 or 2.
                sql += " And " & GetIsNullForSQL() & "(VoucherTakenFrom,0)<>201 and crdr >3 and actype in(1,2)"
            End If
            sql += " order by auto"
            dt = OpenDataTable(sql, TableName, True)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns auto numbers for one TD batch on one date, matching lgBranchId against
    ''' transactioncode, with no crdr restriction and without the tdbatchnumber column.
    ''' </summary>
    Public Function GetAutoNoListByTDBatchNumber(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal lgTDBatchNumber As Integer, ByVal tAuthoStat As EnumClass.TransactionAuthoriseEnum, ByVal OnlyDeletedRecords As Boolean, Optional ByVal blnExcludeInterestApp As Boolean = False) As DataTable
        Dim sql As String
        Const m_MthdName As String = "GetAutoNoListByTDBatchNumber"
        Try
            sql = "Select Auto,CrDr,VoucherType,VoucherTakenFrom,branchcode From Dailytransactions Where TransactionCode=" & lgBranchId & _
                  " And TDBatchNumber=" & lgTDBatchNumber & " And Trndate='" & GetDateStringForSQL(vTrnDate, False) & "'"

            If tAuthoStat = 1 Then
                sql += " And Authorised=1"
            ElseIf tAuthoStat = 0 Then
                sql += " And Authorised=0"
            End If

            ' The result holds either deleted rows (status 1) or live rows (status null or 0).
            ' Rows with any other status are never returned.
            If OnlyDeletedRecords = True Then
                sql += " And " & GetIsNullForSQL() & "(Status,0)=1"
            Else
                sql += " And " & GetIsNullForSQL() & "(Status,0)=0"
            End If
            ' As in the scroll lookup, VoucherTakenFrom 201 is excluded and null counts as 0.
            If blnExcludeInterestApp Then
                sql += " And " & GetIsNullForSQL() & "(VoucherTakenFrom,0)<>201"
            End If
            sql += " Order By Auto"
            Return OpenDataTable(sql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, m_MthdName, g_modName, True)
        End Try
    End Function
End Class
