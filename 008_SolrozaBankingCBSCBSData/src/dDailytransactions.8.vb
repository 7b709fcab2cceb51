' Lists the transfer batches (scrolls) of one branch that can be picked for deletion, and offers
' two small status-update helpers. The list query first checks the branch's department-wise
' authorisation setting, which can add a department filter or end the search early. It then builds
' an inner query, chosen by database type and bank nature, that sums each scroll's crdr 3 and crdr
' 6 amounts and its remittance commission plus exchange. Shared filters for cashier option, node
' and batch ranges, and delete flag are added to that inner query. The outer query joins users for
' AlphaCode and keeps balanced or unbalanced scrolls. When no batch range is given, a second query
' for department-to-department cash transfers is joined with UNION ALL, and the whole result is
' ordered by scrollid.
Option Strict Off
Option Explicit On

Imports OracleClient
Imports System.Web
Imports LanvovexCKBarcode128
Imports CrystalDecisions

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports System.Transactions

Imports System.Security.Cryptography
Imports Solroza.Banking.CBS.Enums

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region " Search Functions "

    ''' <summary>
    ''' Returns one row per scroll with scrollid, cramt, dramt, entrynode, operator, cmexch,
    ''' alphacode and CorrectionAuthoriser. iInd 1 keeps rows that are not delete-flagged, iInd 2
    ''' keeps flagged rows, and any other value skips the flag test. pSpr is the user code used for
    ''' the department lookup. A zero pFromNode or pFromBatchNo turns that range filter off.
    ''' </summary>
    Public Function GetListForTransferBatchDeletion(ByVal iInd As Short, ByVal pTrnDate As Date, ByVal pBranchId As Integer, ByVal pFromNode As Integer, ByVal pToNode As Integer, ByVal pFromBatchNo As Integer, ByVal pToBatchNo As Integer, Optional ByVal pSpr As Integer = 0, Optional ByVal pBatchOption As Short = 0) As DataTable

        Dim strsql As String
        Dim sqlstr As String
        ' sendsql filters the outer derived table (alias tb) and sendsql2 filters the inner rows
        ' (alias dl). They are built side by side so both levels get the same node and batch
        ' limits.
        Dim sendsql As String = ""
        Dim sendsql2 As String = ""
        Dim loDt As New DataTable
        Dim intDep As Integer
        Dim lobr As New dBranchMaster
        ' Holds the department restriction. It names the users alias u, so it can only be appended
        ' to the outer query and to the second query's outer query.
        Dim loCashIn As String = ""
        Try
            ' Reads Rows(0) directly, so the branch must exist in the branch master.
            Dim lodt1 As DataTable = lobr.GetRecord(pBranchId, Nothing)
            If (Not IsDBNull(lodt1.Rows(0).Item("UserDeptWiseAutho"))) Then
                ' Only when the branch has UserDeptWiseAutho = 1 is the user's department looked
                ' up. A user with no department (0 or null) gets an empty DataTable with no
                ' columns, and no query runs. For example, department 4 gives " and
                ' u.userdeptcode=4 ".
                If (lodt1.Rows(0).Item("UserDeptWiseAutho") = 1) Then
                    intDep = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If intDep > 0 Then
                        loCashIn = " and u.userdeptcode=" & intDep & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Example: pFromNode 3 with pToNode 0 gives "EntryNode=3", and pToNode 7 gives
            ' "EntryNode Between 3 And 7". pToNode is ignored when pFromNode is 0.
            If pFromNode > 0 Then
                If pToNode = 0 Then
                    sendsql = " And tb.EntryNode=" & pFromNode
                    sendsql2 = " And dl.EntryNode=" & pFromNode
                Else
                    sendsql = " And tb.EntryNode Between " & pFromNode & " And " & pToNode
                    sendsql2 = " And dl.EntryNode Between " & pFromNode & " And " & pToNode
                End If
            End If

            ' Same pattern for ScrollId, appended after any node clause. For example, batch 10 to
            ' 0 filters on ScrollId=10 only.
            If pFromBatchNo > 0 Then
                If pToBatchNo = 0 Then
                    sendsql = sendsql & " And tb.ScrollId=" & pFromBatchNo
                    sendsql2 = sendsql2 & " And dl.ScrollId=" & pFromBatchNo
                Else
                    sendsql = sendsql & " And tb.ScrollId Between " & pFromBatchNo & " And " & pToBatchNo
                    sendsql2 = sendsql2 & " And dl.ScrollId Between " & pFromBatchNo & " And " & pToBatchNo
                End If
            End If

            ' Each branch leaves the statement open inside the inner WHERE of dailytransactions
            ' dl, so the clauses appended below extend that WHERE until the GROUP BY closes the
            ' derived table. Oracle uses nvl and "expr alias" column syntax, while the other
            ' branches use "alias=expr" with the null function from GetIsNullForSQL.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode,tb.operator,tb.cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u,(select distinct scrollid,nvl((select nvl(sum(d.CurrencyAmount),0) from dailytransactions d Where d.ScrollID = dl.scrollid and d.crdr = 3 and d.authorised = 1 and d.status = 0 and d.type<26 and (d.systemgenerated is null Or d.systemgenerated=0 or d.transactioncode<>d.branchcode) and ((d.acno not in (select hoaccountnumber from branchhoaccounts) and nvl(d.fundstrf,0)=1) or nvl(d.fundstrf,0)=0) and d.transactioncode=dl.transactioncode and d.CurrencyAmount>0),0) cramt, nvl((select nvl(sum(d.CurrencyAmount),0) from dailytransactions d where d.scrollid=dl.scrollid and d.crdr=6 and ((d.acno not in (select hoaccountnumber from branchhoaccounts) and nvl(d.fundstrf,0)=1) or nvl(d.fundstrf,0)=0) and d.authorised=1 and nvl(d.status,0)=0 and d.type<26 and (d.systemgenerated is null Or d.systemgenerated=0 or d.transactioncode<>d.branchcode) and d.transactioncode=dl.transactioncode and d.CurrencyAmount>0),0) dramt, nvl((select sum(nvl(rm.commission,0)+ nvl(rm.exchange,0)) from trnremitdetails rm where rm.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and rm.branchcode=dl.transactioncode and rm.auto in(select auto from dailytransactions ds where ds.transactioncode=dl.transactioncode and ds.scrollid=dl.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=1 and nvl(ds.status,0)=0)),0) cmexch , dl.entrynode,dl.operator,dl.transactioncode,CorrectionAuthoriser from dailytransactions dl where dl.entrynode is not null and  crdr in (3,6) and authorised=1 and nvl(status,0)=0 and scrollid >0 and dl.transactioncode=" & pBranchId & " and dl.vouchertakenfrom not in ( " & FundsTakenFrom.BatchTransfer & "," & FundsTakenFrom.RemitPaid & ") and dl.type<26 and (dl.systemgenerated is null Or dl.systemgenerated=0 or dl.transactioncode<>dl.branchcode)"
            Else
                ' The Ixlarex variant also counts system-generated rows when vouchertakenfrom is
                ' 1060, in both the sums and the outer row filter. Its commission and exchange
                ' subquery leaves out VoucherType 4 and 20.
                If (getBankNature() = Enums.EnumClass.BankNatureEnum.Ixlarex) Then
                    strsql = "select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode, tb.operator,tb.cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u, (select distinct scrollid,cramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) from  dailytransactions d Where d.ScrollID = dl.scrollid and  d.crdr = 3 and d.authorised = 1 and d.status = 0 and (" & GetIsNullForSQL() & "(d.systemgenerated,0)=0 or (" & GetIsNullForSQL() & "(d.systemgenerated,0)=1 and d.vouchertakenfrom = 1060)) and  ((d.acno not in (select hoaccountnumber from branchhoaccounts) and " & GetIsNullForSQL() & "(d.fundstrf,0)=1)  or " & GetIsNullForSQL() & "(d.fundstrf,0)=0) and  d.transactioncode=dl.transactioncode and d.CurrencyAmount>0),0),  dramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) from dailytransactions d  where d.scrollid=dl.scrollid and d.crdr=6 and  ((d.acno not in (select hoaccountnumber from branchhoaccounts) and " & GetIsNullForSQL() & "(d.fundstrf,0)=1)  or " & GetIsNullForSQL() & "(d.fundstrf,0)=0) and  d.authorised=1 and " + GetIsNullForSQL() + "(d.status,0)=0 and (" & GetIsNullForSQL() & "(d.systemgenerated,0)=0 or (" & GetIsNullForSQL() & "(d.systemgenerated,0)=1 and d.vouchertakenfrom = 1060)) and d.transactioncode=dl.transactioncode  and d.CurrencyAmount>0),0),  cmexch=" & GetIsNullForSQL() & "((select sum(" & GetIsNullForSQL() & "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0)) from  trnremitdetails rm where rm.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and rm.branchcode=dl.transactioncode  and rm.auto in(select auto from dailytransactions ds where ds.transactioncode=dl.transactioncode  and ds.scrollid=dl.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=1 and ds.VoucherType not in(4,20) and " & GetIsNullForSQL() & "(ds.status,0)=0)),0),  dl.entrynode,dl.operator,dl.transactioncode,CorrectionAuthoriser from  dailytransactions dl where dl.entrynode is not null and   crdr in (3,6) and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and scrollid >0  and dl.transactioncode=" & pBranchId & " and dl.vouchertakenfrom not in ( " & FundsTakenFrom.BatchTransfer & "," & FundsTakenFrom.RemitPaid & ") and ((dl.systemgenerated  is null or dl.systemgenerated =0) or (dl.systemgenerated =1 and dl.vouchertakenfrom = 1060))"
                ElseIf (getBankNature() = Enums.EnumClass.BankNatureEnum.Obnelio) Then
                    ' The Obnelio variant drops HO accounts regardless of fundstrf. Its crdr 3 sum
                    ' leaves out VoucherType 2 rows whose matching trnremitdetails row has
                    ' printstatus 1. It writes isnull literally, which is why it is reachable only
                    ' on the non-Oracle path.
                    strsql = "select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode, tb.operator,tb.cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u, (select distinct scrollid,cramt=" & GetIsNullForSQL() & _
                        "((select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) from  dailytransactions d Where d.ScrollID = dl.scrollid and  d.crdr = 3 and d.authorised = 1 and d.status = 0 and " & GetIsNullForSQL() & "(d.systemgenerated,0)=0 and  ((d.acno not in (select hoaccountnumber from branchhoaccounts))) and  d.transactioncode=dl.transactioncode and d.CurrencyAmount>0 " & _
                        "and (d.VoucherType <> 2 or (d.VoucherType = 2 and d.auto not in(select auto from trnremitdetails where  trndate = d.trndate and acno =d.acno and branchcode = d.branchcode and isnull(printstatus ,0)=1))) and isnull(d.type,0) < 26),0),  dramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d.CurrencyAmount),0) from dailytransactions d  where d.scrollid=dl.scrollid and d.crdr=6 and  ((d.acno not in (select hoaccountnumber from branchhoaccounts))) and  d.authorised=1 and " + GetIsNullForSQL() + "(d.status,0)=0 and " & GetIsNullForSQL() & "(d.systemgenerated,0)=0 and d.transactioncode=dl.transactioncode  and d.CurrencyAmount>0 and isnull(d.type,0) < 26),0),  cmexch=" & GetIsNullForSQL() & _
                        "((select sum(" & GetIsNullForSQL() & "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0)) from  trnremitdetails rm where rm.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and rm.branchcode=dl.transactioncode  and rm.auto in(select auto from dailytransactions ds where ds.transactioncode=dl.transactioncode  and ds.scrollid=dl.scrollid and (ds.crdr=3 or ds.crdr=6) and ds.authorised=1 and " & GetIsNullForSQL() & "(ds.status,0)=0)),0),  dl.entrynode,dl.operator,dl.transactioncode,CorrectionAuthoriser from  dailytransactions dl where dl.entrynode is not null and   crdr in (3,6) and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and scrollid >0  and dl.transactioncode=" & pBranchId & " and dl.vouchertakenfrom not in ( " & FundsTakenFrom.BatchTransfer & "," & FundsTakenFrom.RemitPaid & ") and (dl.systemgenerated  is null or dl.systemgenerated =0)"
                Else
                    ' The default variant sums Amount rather than CurrencyAmount and excludes
                    ' accounts matching either hoaccountnumber or BrHOAcno. Its cmexch joins
                    ' remittances to the scroll's rows by Auto and trndate instead of using
                    ' pTrnDate and branch.
                    strsql = "select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode, tb.operator,tb.cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser  from users u,(select distinct scrollid, cramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d.Amount),0) from dailytransactions d Where d.ScrollID=dl.scrollid and d.crdr=3 and d.authorised=1 and d.status=0 and d.type<26 and  not exists (select hoaccountnumber  from branchhoaccounts h where (h.hoaccountnumber =d.acno or h.BrHOAcno =d.Acno) and hoaccountnumber is not null)),0), dramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d.Amount),0) from dailytransactions d where d.scrollid=dl.scrollid and d.crdr=6 and d.authorised=1 and d.status=0 and d.type<26 and not exists (select hoaccountnumber  from branchhoaccounts h where (h.hoaccountnumber =d.acno or h.BrHOAcno =d.Acno) and hoaccountnumber is not null)),0), cmexch=" & GetIsNullForSQL() & "((select sum(" & GetIsNullForSQL() & _
                    "(rm.commission,0)+" & GetIsNullForSQL() & "(rm.exchange,0)) from trnremitdetails rm, dailytransactions ds  where ds.scrollid=dl.scrollid  and ds.Auto=rm.Auto and rm.trndate=ds.trndate and (ds.crdr=3 or ds.crdr=6) and ds.authorised=1 and ds.status=0),0), dl.entrynode,dl.operator,dl.transactioncode,CorrectionAuthoriser from dailytransactions dl where dl.entrynode is not null and crdr in (3,6) and authorised=1 and status=0 and scrollid >0 and dl.transactioncode=" & pBranchId & " and dl.vouchertakenfrom not in ( " & FundsTakenFrom.BatchTransfer & "," & FundsTakenFrom.RemitPaid & ") and dl.type<26 and (dl.systemgenerated  is null or dl.systemgenerated =0 or dl.transactioncode<>dl.branchcode)"
                End If
            End If
            ' Added to the inner query whatever database type or bank nature was chosen.
            strsql = strsql & " and (dl.cashieroption is null or dl.cashieroption=0 or dl.cashieroption not in (5,8,12,13)) "

            If sendsql2 <> "" Then
                ' Goes into the inner WHERE, so it limits which dl rows form each scroll before
                ' grouping.
                strsql = strsql & sendsql2
            End If

            ' The delete-flag test is placed before GROUP BY, so it decides which dl rows make up
            ' each listed scroll.
            If iInd = 1 Then
                strsql &= " And (dl.deleteflag is Null or dl.deleteflag=0)"
            ElseIf iInd = 2 Then
                strsql &= " And dl.deleteflag=1"
            End If

            ' Closes the derived table tb. Grouping on these five columns yields one row per
            ' branch, scroll, node, operator and correction authoriser.
            strsql = strsql & " group by transactioncode,scrollid, entrynode,operator,CorrectionAuthoriser) tb"

            ' The inner join to users supplies AlphaCode and drops scrolls whose operator has no
            ' users row.
            strsql = strsql & " where u.code = tb.operator and tb.entrynode is not null "

            ' Example: cramt 1000, dramt 1050 and cmexch 50 give (1000-1050)+50 = 0, so that
            ' scroll is listed for option 0 and hidden for option 1. Any other pBatchOption adds
            ' no balance test.
            If pBatchOption = 0 Then
                strsql = strsql & " and (tb.cramt - tb.dramt)+tb.cmexch = 0 "
            ElseIf pBatchOption = 1 Then
                strsql = strsql & " and (tb.cramt - tb.dramt)+tb.cmexch <> 0 "
            End If

            If sendsql <> "" Then
                ' Applied again to the outer tb columns. The inner dl filter alone is not what the
                ' outer WHERE sees.
                strsql = strsql & sendsql
            End If
            strsql = strsql & loCashIn
            sqlstr = ""

            ' The department-to-department query is added only when both batch numbers are 0.
            ' Neither the node range nor pBatchOption is applied to it, and its own WHERE keeps
            ' only unbalanced scrolls. cmexch is fixed at 0 so its columns line up with the first
            ' query.
            If pFromBatchNo = 0 And pToBatchNo = 0 Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Counts only rows with the DepToDeptCashTrf voucher type taken from
                    ' DeptToDept, on both the dl rows and the summed d rows.
                    sqlstr = " select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode,  tb.operator,0 as cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u,  (select distinct dl.scrollid,nvl((select nvl(sum(CurrencyAmount),0) from  dailytransactions d where d.scrollid=dl.scrollid and  d.crdr = 3 and d.authorised = 1 and d.status = 0 and  ((d.acno not in (select hoaccountnumber from branchhoaccounts))) and  d.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and d.vouchertakenfrom=" & FundsTakenFrom.DeptToDept & " and d.transactioncode=dl.transactioncode and d.CurrencyAmount>0),0) cramt," & _
                                     " NVL((select nvl(sum(CurrencyAmount),0) from dailytransactions d where d.scrollid=dl.scrollid and d.crdr = 6 and d.authorised = 1 and d.status = 0 and ((d.acno not in (select hoaccountnumber from branchhoaccounts)) ) and d.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and d.vouchertakenfrom=" & FundsTakenFrom.DeptToDept & " and d.transactioncode=dl.transactioncode and d.amount>0),0) dramt, dl.operator,dl.entrynode,dl.transactioncode,CorrectionAuthoriser from dailytransactions dl where dl.entrynode is not null and  crdr in (3,6) and authorised=1 and nvl(status,0)=0 and scrollid > 0 and dl.transactioncode=" & pBranchId & " and dl.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and dl.vouchertakenfrom=" & FundsTakenFrom.DeptToDept
                Else
                    ' The Obnelio form repeats the printed-remittance exclusion used in its main
                    ' query. The other non-Oracle form excludes both HO account columns.
                    If (getBankNature() = Enums.EnumClass.BankNatureEnum.Obnelio) Then
                        sqlstr = " select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode,  tb.operator,0 as cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u,  (select distinct dl.scrollid,cramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(CurrencyAmount),0) from  dailytransactions d where d.scrollid=dl.scrollid and  d.crdr = 3 and d.authorised = 1 and d.status = 0 and  ((d.acno not in (select hoaccountnumber from branchhoaccounts))) and  d.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and d.vouchertakenfrom=" & FundsTakenFrom.DeptToDept & " and d.transactioncode=dl.transactioncode and (d.VoucherType <> 2 or (d.VoucherType = 2 and d.auto not in(select auto from trnremitdetails where  trndate = d.trndate and acno =d.acno and branchcode = d.branchcode and isnull(printstatus ,0)=1))) and d.CurrencyAmount>0),0),"
                    Else
                        sqlstr = " select tb.scrollid,tb.cramt,tb.dramt,tb.entrynode,  tb.operator,0 as cmexch,u.AlphaCode as alphacode,tb.CorrectionAuthoriser from users u,  (select distinct dl.scrollid,cramt=" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(CurrencyAmount),0) from  dailytransactions d where d.scrollid=dl.scrollid and  d.crdr = 3 and d.authorised = 1 and d.status = 0 and  ((not exists (select hoaccountnumber  from branchhoaccounts h where (h.hoaccountnumber =d.acno or h.BrHOAcno =d.Acno) and hoaccountnumber is not null))) and  d.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and d.vouchertakenfrom=" & FundsTakenFrom.DeptToDept & " and d.transactioncode=dl.transactioncode and d.CurrencyAmount>0),0),"
                    End If
                    ' Shared non-Oracle tail holding the dramt sum and the inner FROM/WHERE. It
                    ' uses isnull literally, as in the Obnelio branch.
                    sqlstr = sqlstr & " dramt=isnull((select isnull(sum(CurrencyAmount),0) from dailytransactions d where d.scrollid=dl.scrollid and d.crdr = 6 and d.authorised = 1 and d.status = 0 and ((not exists (select hoaccountnumber  from branchhoaccounts h where (h.hoaccountnumber =d.acno or h.BrHOAcno =d.Acno) and hoaccountnumber is not null)) ) and d.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and d.vouchertakenfrom=" & FundsTakenFrom.DeptToDept & " and d.transactioncode=dl.transactioncode and d.amount>0),0), dl.operator,dl.entrynode,dl.transactioncode,CorrectionAuthoriser from dailytransactions dl where dl.entrynode is not null and  crdr in (3,6) and authorised=1 and IsNull(status,0)=0 and scrollid > 0 and dl.transactioncode=" & pBranchId & " and dl.vouchertype=" & FundsTransferType.DepToDeptCashTrf & " and dl.vouchertakenfrom=" & FundsTakenFrom.DeptToDept
                End If
                ' Same delete-flag rule as the main query, so both parts of the union agree on
                ' iInd.
                If iInd = 1 Then
                    sqlstr &= " and (dl.deleteflag is Null or dl.deleteflag=0)"
                ElseIf iInd = 2 Then
                    sqlstr &= " and dl.deleteflag=1"
                End If
                ' Closes the second derived table and keeps scrolls where cramt differs from
                ' dramt.
                sqlstr = sqlstr & " group by transactioncode,scrollid,entrynode,operator,CorrectionAuthoriser)tb where u.code=tb.operator and tb.cramt-tb.dramt<>0 and tb.entrynode is not null"
                sqlstr = sqlstr & loCashIn
            End If
            If sqlstr <> "" Then
                ' UNION ALL keeps duplicates. A scroll can therefore appear in both parts, and the
                ' column order of both SELECT lists must stay identical.
                strsql = strsql & " UNION ALL " & sqlstr
            End If

            ' The ORDER BY applies to the combined result, so it sorts rows from both parts
            ' together.
            strsql = strsql & " order by scrollid"

            loDt = OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            ' Any failure, including a missing branch row, is wrapped by LANVOVEXError with this
            ' method's name and rethrown. The caller never gets a partial table.
            Throw LANVOVEXError(ex, "GetListForTransferBatchDeletion", g_modName, True)
        End Try
        Return loDt
    End Function

    ''' <summary>
    ''' Sets status 1 on the trnloandetails rows matching the date, DailyAuto and branch. It returns
    ''' True whenever the update raises no error, even when no row matched.
    ''' </summary>
    Public Function MarkTrnLoanDetailsStatus(ByVal pTrnDate As Date, ByVal pDailyAuto As Integer, ByVal pBranchId As Integer) As Boolean
        Try
            ' The date is written with SQLDATEFORMAT(False) and usCulture, so the literal does not
            ' depend on the server's current culture.
            Dim lsql As String = "update trnloandetails set status = 1 where Trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and DailyAuto=" & pDailyAuto & " And BranchCode=" & pBranchId
            ExecuteQuery(lsql, True, 180)
            Return True
        Catch ex As Exception
            ' Errors are wrapped under the label "UpdateBalance", so logs show that name rather
            ' than this method's.
            Throw LANVOVEXError(ex, "UpdateBalance", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Marks every depositmaster row with this account number and deposit number as
    ''' DepositStatusEnum.Closed. It returns True whenever the update raises no error, including
    ''' when nothing matched.
    ''' </summary>
    Public Function MarkDepositAsClosed(ByVal iAcno As Double, ByVal iDepositNumber As Short) As Boolean
        Try
            ' iAcno is a Double placed straight into the statement text, so the account number
            ' reaches SQL as the Double's string form.
            Dim lsql As String = "update depositmaster set status = " & DepositStatusEnum.Closed & " where acno = " & iAcno & " and depositnumber = " & iDepositNumber
            ExecuteQuery(lsql, True, 180)
            Return True
        Catch ex As Exception
            ' Failures are wrapped with this method's name and rethrown, so False is never
            ' returned.
            Throw LANVOVEXError(ex, "MarkDepositAsClosed", g_modName, True)
        End Try
    End Function

#End Region

End Class
