' Reads and updates rows of the daily transaction table and related tables by building SQL text,
' with dialect branches for Oracle and other databases, and runs it through the inherited helpers
' OpenDataTable, ExecuteQuery and ExecuteScalar. Any exception is rethrown through LANVOVEXError,
' tagged with a method label and g_modName. The queries cover net credits received into NPA
' accounts, including cleared cheques; unprinted forex credits and their printed flag; lookups for
' duplicate amounts, pending deposit entries and batches; the credit account behind a reversed
' entry; and new TOD history rows. The branch code, trndate and auto columns returned by the forex
' list are the same key that the two flag-update methods match on.
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Transactions
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Imports Solroza.Banking.CBS.ReportEnums

Partial Public Class dDailytransactions : Inherits DataCommon

#Region "Interest/PostingNPA"

    ''' <summary>
    ''' Returns one row per account with acno, name, basetype, currencycode and a positive cramt. It
    ''' excludes accounts with status 9 and accounts whose interestmaster lastdtrec equals pTrnDate.
    ''' In the Oracle and default branches the dailytransactions part has no date condition, so it
    ''' covers whatever rows that table holds; pTrnDate limits only the clearing part (by
    ''' creditdate) and the interestmaster exclusion.
    ''' </summary>
    Public Function GetAmountRecdInNPAAccountsWithClg(ByVal pTrnDate As Object, Optional ByVal IsNPALive As Boolean = True) As DataTable
        Dim strSql As String
        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The inner query groups by crdr, so each account and crdr pair puts its sum into
                ' creditamt (crdr 1 to 3) or debitamt (crdr 4 to 6). The outer query nets these
                ' per account. For example, crdr 1 totalling 500, crdr 4 totalling 200 and a
                ' cleared credit of 100 give cramt 400, which is kept; a net of zero or less is
                ' dropped by the HAVING clause. Only this branch excludes voucher source 182.
                strSql = "select a1.acno,a1.name,a1.basetype,a1.currencycode, " _
                       & "nvl(sum(a1.creditamt),0)-" _
                       & "nvl(sum(a1.debitamt),0) cramt  From  ( " _
                       & " select d.acno,a.name,a.basetype,a.currencycode, case when d.crdr=1 or d.crdr = 2 or d.crdr=3 then sum(d.amount) else 0 end creditamt, " _
                       & "case when d.crdr=4 or d.crdr = 5 or d.crdr=6 then sum(d.amount) else 0 end debitamt from dailytransactions d,accounts a,accountmaster am " _
                       & " where d.Acno = a.Acno And a.Acno = am.Acno And nvl(a.Status,0) <> 9 "

                ' With IsNPALive set, only accounts whose accountmaster npacode is above zero are
                ' included; when it is False, every account not in status 9 qualifies.
                If IsNPALive Then
                    strSql &= " and am.npacode>0  "
                End If

                strSql &= " and a.actype=d.actype " _
                & " and nvl(d.status,0)=0 and d.authorised=1 and d.crdr in (1,3,4,6) " _
                & " and am.acno not in(select acno from interestmaster where  lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') and d.vouchertakenfrom <> " & 182 _
                    & " group by d.acno,a.name,a.basetype,a.currencycode,d.crdr " _
                & " union all " _
                & " select c.acno,a.name,a.basetype,a.currencycode, sum(c.amount) as creditamt ,0 as debitamt " _
                    & "From trnclgdetails t,clearingtransactions c ,accounts a where  t.acno =c.acno and t.creditdate ='" & GetDateStringForSQL(pTrnDate) & "' and " _
                    & "  NVL(t.returnindicator,0)=0 and t.branchcode=c.branchcode and t.auto =c.valueauto and " _
                    & " t.trndate = c.valuedate And t.branchcode = c.branchcode And a.acno = c.acno And a.acno = t.acno " _
                    & " and t.acno not  in(select acno from interestmaster  where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " _
                    & " group by c.acno,a.name, a.basetype, a.currencycode " _
                & " )a1 " _
                & " group by a1.acno,a1.name,a1.basetype,a1.currencycode " _
                & " Having (nvl(Sum(a1.creditamt), 0) - nvl(Sum(a1.debitamt), 0)) > 0 " _
                & " order by a1.acno"
            ElseIf getBankNature = 11 Then 'SQL Bank

                ' For bank nature 11 the amount is worked out per account and date. Authorised,
                ' live credits with crdr 1 or 3, of type below 26 and not type 15, are summed, and
                ' same-day authorised credits of type above 26 on that account are subtracted. For
                ' example, 1000 of type 10 less 300 of type 30 gives 700. Rows from voucher source
                ' 26 count only when the account has a debit of type 21 to 26 on that date. Both
                ' parts of the union are fixed to pTrnDate, so grouping by trndate still yields
                ' one row per account.
                strSql = "select B.acno,a.name,a.basetype,a.currencycode,SUM(B.AMOUNT) AS cramt from  " _
                        & " (select m.acno,m.trndate," _
                        & "SUM(m.amount) - isnull((select isnull(SUM(amount),0) as amount  from dailytransactions a where a.TrnDate = m.trndate and a.acno=m.acno and a.Authorised=1  " _
                        & " and a.Status=0 and a.Type >26 and a.CrDr < 4  group by a.Acno,a.TrnDate ),0) as amount  " _
                        & " from dailytransactions m " _
                        & " where TrnDate ='" & GetDateStringForSQL(pTrnDate) & "' " _
                        & " and m.Authorised=1 and m.Status=0 and m.Type <26 and m.type <> 15 and m.CrDr in(1,3) " _
                        & " and (m.vouchertakenfrom <> 26 or (m.vouchertakenfrom=26 and TrnDate in " _
                        & "(select trndate from dailytransactions   " _
                        & " where Acno = m.acno and crdr >3 and Status =0 and type between 21 and 26 and trndate =m.trndate ))) " _
                        & "  and m.acno not in(select acno from interestmaster where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " _
                        & "  group by m.Acno,m.TrnDate " _
                        & " union all  " _
                        & " select c.acno,t.CREDITDATE AS trndate,sum(c.amount) as Amount From trnclgdetails t,clearingtransactions c ,accounts a " _
                        & " where  t.acno =c.acno and t.creditdate ='" & GetDateStringForSQL(pTrnDate) & "' " _
                         & " and    isnull(t.returnindicator, 0) = 0 And t.branchcode = c.branchcode " _
                          & "  And t.auto = c.valueauto  and t.trndate = c.valuedate " _
                         & " And t.branchcode = c.branchcode And a.acno = c.acno And a.acno = t.acno " _
                         & "  and t.acno not  in(select acno from interestmaster  where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " _
                            & "group by c.acno,T.CREDITDATE " _
                            & ") B, accounts a,accountmaster am " _
                        & " where B.Acno = a.Acno And a.Acno = am.Acno And IsNull(a.Status,0) <> 9  "
                If IsNPALive Then
                    strSql &= " and am.npacode>0  "
                End If
                ' Only this branch restricts results to basetype 4 and 5. The column list matches
                ' the other branches, so callers can read cramt whichever dialect runs.
                strSql &= "and a.basetype in(4,5)" _
                        & " group by B.acno,B.TrnDate,a.name,a.basetype,a.currencycode " _
                        & " having SUM(B.AMOUNT) >0 " _
                        & " order by b.Acno," _
                        & "b.TrnDate "

            Else
                ' Uses the alias=expression form and IsNull instead of nvl. Apart from that it has
                ' the same netting as the Oracle branch, minus the voucher source 182 exclusion.
                strSql = "select a1.acno,a1.name,a1.basetype,a1.currencycode,cramt=isnull(sum(a1.creditamt),0)-isnull(sum(a1.debitamt),0)  From  ( " _
                        & " select d.acno,a.name,a.basetype,a.currencycode, " _
                       & "creditamt=case when d.crdr=1 or d.crdr = 2 or d.crdr=3 then sum(d.amount) else 0 end, " _
                       & "debitamt=case when d.crdr=4 or d.crdr = 5 or d.crdr=6 then sum(d.amount) else 0 end  " _
                        & "from dailytransactions d,accounts a,accountmaster am " _
                        & " where d.Acno = a.Acno And a.Acno = am.Acno And IsNull(a.Status,0) <> 9 "

                If IsNPALive Then
                    strSql &= " and am.npacode>0  "
                End If

                strSql &= " and a.actype=d.actype " _
                    & " and IsNull(d.status,0)=0 and d.authorised=1 and d.crdr in (1,3,4,6) " _
                    & " and am.acno not in(select acno from interestmaster where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " _
                    & " group by d.acno,a.name,a.basetype,a.currencycode,d.crdr " _
                    & " union all " _
                    & " select c.acno,a.name,a.basetype,a.currencycode, sum(c.amount) as creditamt ,0 as debitamt " _
                        & "From trnclgdetails t,clearingtransactions c ,accounts a where  t.acno =c.acno and t.creditdate ='" & GetDateStringForSQL(pTrnDate) & "' and " _
                        & "  isnull(t.returnindicator,0)=0 and t.branchcode=c.branchcode and t.auto =c.valueauto and " _
                        & " t.trndate = c.valuedate And t.branchcode = c.branchcode And a.acno = c.acno And a.acno = t.acno " _
                        & " and t.acno not  in(select acno from interestmaster  where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " _
                        & " group by c.acno,a.name, a.basetype, a.currencycode " _
                    & " )a1 " _
                    & " group by a1.acno,a1.name,a1.basetype,a1.currencycode " _
                    & " Having (IsNull(Sum(a1.creditamt), 0) - IsNull(Sum(a1.debitamt), 0)) > 0 " _
                    & " order by a1.acno"
            End If
            Return OpenDataTable(strSql, "NPARecdAmount")

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAmountRecdInNPAAccountsWithClg", g_modName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Lists unprinted, non-cancelled credits for one account. These are rows with crdr 1, plus
    ''' rows with crdr 3 from voucher source 13 whose branchcode differs from their transactioncode.
    ''' The inner joins to transactiontype and users add the type name and the operator's alpha
    ''' code, and they drop any row without a match in those tables.
    ''' </summary>
    Public Function GetListForForexPayment(ByVal pBranchCode As Long, ByVal pAcno As Double) As DataTable
        Try
            Dim strSql As String
            strSql = "select d.branchcode,d.trndate,d.auto,d.amount,d.particulars,d.currencycode,d.currencyamount,d.currencyrate," _
                & "d.type as trntype, t.name as trndescr,d.operator,u.alphacode as useralpha " _
                & "from dailytransactions d,transactiontype t,users u where d.Type = t.Code And d.Operator = u.Code and " _
                & "((d.acno=" & pAcno & " and d.crdr=1) or (d.acno=" & pAcno & " and d.crdr=3 and d.branchcode<>d.transactioncode and d.vouchertakenfrom=13)) " _
                & " and (printedinpassbook is null or printedinpassbook=0) and (d.status = 0 or d.status is null)"
            ' A branch code of zero or below leaves the list across all branches.
            If pBranchCode > 0 Then
                strSql &= " and d.branchcode=" & pBranchCode
            End If
            ' Ordering by branchcode, trndate and auto sorts on the same three columns that
            ' identify a row for the update methods.
            strSql &= " order by d.branchcode,d.trndate,d.auto"
            Return OpenDataTable(strSql, "ForexList")
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListForForexPayment", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sets printedinpassbook to 1 on the single row keyed by branch, date and auto. It returns
    ''' True whenever no exception occurs, even if no row matched.
    ''' </summary>
    Public Function UpdatePrintedPassBookFlag_Forex(ByVal pBranchCode As Long, ByVal pTrnDate As Date, ByVal pAutoNo As Long) As Boolean
        Try
            Dim strSql As String = "update dailytransactions" _
                    & " set printedinpassbook=1" _
                    & " where branchcode=" & pBranchCode & " and trndate='" _
                    & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' and auto=" & pAutoNo
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpDatePrintedPassBookFlag_Forex", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pAutoNos holds records separated by "|", each with four "^"-separated fields: the flag value
    ''' to store, the branch code, a date parsed by CDate, and the auto number. Val turns a
    ''' non-numeric field into 0 rather than failing.
    ''' </summary>
    Public Function MarkPrintedFlagFromForex_Payment(ByVal pAutoNos As String) As Boolean
        Try

            Dim strAutoNo As Object = Split(pAutoNos, "|")
            Dim strArr
            ' The loop stops at UBound minus 1, so the segment after the last "|" is never
            ' processed. Input therefore needs a trailing "|". For example, "1^5^D^77|" splits
            ' into two parts and only the first is applied.
            For i As Integer = 0 To UBound(strAutoNo) - 1
                strArr = Split(strAutoNo(i), "^")
                Dim strSql As String = "update dailytransactions set printedinpassbook=" _
                    & Val(strArr(0)) & " where branchcode=" _
                    & Val(strArr(1)) & " and trndate='" _
                    & CDate(strArr(2)).ToString(SQLDATEFORMAT, usCulture) & "' and auto=" & Val(strArr(3))
                ' Each record is updated by its own ExecuteQuery call with a 180-second timeout.
                ExecuteQuery(strSql, True, 180)
            Next
            Return True
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "MarkPrintedFlagFromForex_Payment", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Finds live rows (status 0 or null) on the account with the same amount, crdr and type,
    ''' whether authorised or not. The authorised column comes back so the two states can be told
    ''' apart. The match has no branch or date condition.
    ''' </summary>
    Public Function GetAcnoTransInQueHavingSameAmt(ByVal pTrnBrCode As Long, ByVal pAcno As Double, _
                                                   ByVal pTrnAmount As Decimal, ByVal pCrDr As Integer, ByVal pTrnType As Integer) As DataTable
        Try
            Dim strSql As String
            strSql = "select auto,acno,crdr,amount,particulars,authorised from dailytransactions " _
                & "where acno=" & pAcno & " and amount=" & pTrnAmount & " and crdr=" & pCrDr _
                & " and type=" & pTrnType & " and (status =0 or status is null) "

            Return OpenDataTable(strSql, "CheckSameTrn")
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcnoTransInQueHavingSameAmt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns entries for one deposit number of an account at a branch that are still unauthorised
    ''' with status 0. On Oracle only the two flag columns come back; other databases also return
    ''' every column through *.
    ''' </summary>
    Public Function GetFDRDAutho(ByVal pTrnBrCode As Long, ByVal pAcno As Double, ByVal pDepNo As Integer) As DataTable
        Try
            Dim strSql As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select  Authorised , Status  from   Dailytransactions where   Acno = " & pAcno & " and DepositNumber = " & pDepNo & _
                     " and authorised = 0 and status = 0 and BranchCode = " & pTrnBrCode & ""
            Else
                strSql = "select  Authorised , Status , * from   Dailytransactions where   Acno = " & pAcno & " and DepositNumber = " & pDepNo & _
                      " and authorised = 0 and status = 0 and BranchCode = " & pTrnBrCode & ""
            End If
            Return OpenDataTable(strSql, "CheckSameTrn")
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetAcnoTransInQueHavingSameAmt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Searches by TDBatchNumber and branch in the current table by default. A Date parameter left
    ''' as Nothing equals Date.MinValue, so if either date is omitted, or both are equal, no date
    ''' filter is added.
    ''' </summary>
    Public Function GetBatchNo(ByVal pTrnBrCode As Integer, ByVal pBatch As Double, Optional ByVal pTrnDate As Date = Nothing, Optional ByVal pWorkingDate As Date = Nothing) As DataTable
        Try

            Dim strSql As String, strTable As String = "", strTrnDate As String = ""
            strTable = TableName
            If pTrnDate <> CDate(Nothing) AndAlso pWorkingDate <> CDate(Nothing) AndAlso pTrnDate <> pWorkingDate Then
                ' When the transaction date differs from the working date, the monthly table is
                ' used. Its name is Trn followed by MonthName's abbreviated month and the
                ' four-digit year, and a trndate condition is added because that table holds a
                ' whole month.
                strTable = "Trn" & MonthName(pTrnDate.Month, True) & pTrnDate.Year
                strTrnDate = " and TrnDate = '" & GetDateStringForSQL(pTrnDate) & "' "
            End If

            strSql = dbHelper.GetSelectQuery(strTable) & " where  " _
                & " TDBatchNumber  = " & pBatch & " " _
                & " and BranchCode = " & pTrnBrCode & strTrnDate

            ' The DataTable is named after whichever table was queried.
            Return OpenDataTable(strSql, strTable)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetBatchNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Locates the original entry by branch, trndate and auto in the month table for pOrgTrnDate,
    ''' takes its scrollid, and returns the account of a credit-side row (crdr below 4) in the same
    ''' scroll. No ORDER BY is given, so when several credit rows share the scroll, which one comes
    ''' first is up to the database.
    ''' </summary>
    Public Function GetCrAcnoForLoan_Int_Chg_PenalReversal(ByVal pBranchId As Integer, ByVal pOrgTrnDate As Date, ByVal pOrgRecNo As Integer) As Double
        Try
            Dim dtAcno As DataTable
            Dim strSql As String
            Dim strTable As String = GetTrnMonthTableName(pOrgTrnDate, True)


            ' Oracle has no TOP, so the query is wrapped and limited with rownum below 2.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "Select * from(select a.acno from " & strTable & "  a,"
                strSql &= "(select m.scrollid,m.crdr,m.acno from " & strTable & "  m " _
                      & "where branchcode=" & pBranchId & " and"
                strSql &= " trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                  & "' and auto=" & pOrgRecNo & ") b"
                strSql &= " where a.branchcode=" & pBranchId _
                & " and trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                & "' and a.scrollid=b.scrollid "
                strSql &= " and a.crdr<4 ) where rownum < 2"


            ElseIf (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                ' When the BankShortName setting is RCBL (case-insensitive), the original entry's
                ' own account is excluded, so a different credit account in the scroll is
                ' returned.
                strSql = "select top 1 a.acno from " & strTable & "  a,"
                strSql &= "(select m.scrollid,m.crdr,m.acno from " & strTable & "  m " _
                      & "where branchcode=" & pBranchId & " and"
                strSql &= " trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                  & "' and auto=" & pOrgRecNo & ") b"
                strSql &= " where a.branchcode=" & pBranchId _
                & " and trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                & "' and a.scrollid=b.scrollid "
                strSql &= " and a.crdr<4 and a.acno<> b.acno "

            Else
                strSql = "select top 1 a.acno from " & strTable & "  a,"
                strSql &= "(select m.scrollid,m.crdr,m.acno from " & strTable & "  m " _
                      & "where branchcode=" & pBranchId & " and"
                strSql &= " trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                  & "' and auto=" & pOrgRecNo & ") b"
                strSql &= " where a.branchcode=" & pBranchId _
                & " and trndate='" & pOrgTrnDate.ToString(SQLDATEFORMAT, usCulture) _
                & "' and a.scrollid=b.scrollid "
                strSql &= " and a.crdr<4"
            End If

            ' A null or empty result gives 0, which callers receive as "no account found".
            dtAcno = OpenDataTable(strSql, "TempMonth") : If dtAcno Is Nothing Then Return 0
            If dtAcno.Rows.Count = 0 Then Return 0
            ' The first column of the first row is converted implicitly to Double on return.
            Return dtAcno.Rows(0).Item(0)

        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetCrPLAcnoForLoan_Int_Chg_PenalReversal", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Adds one trntodhistory row linking an account's limit and credit line to a transaction given
    ''' by its auto number, branch and date. It returns True only when the insert reports at least
    ''' one affected row.
    ''' </summary>
    Public Function InsertSBCATODEntry(ByVal pTrnAuto As Long, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, _
                ByVal pAcno As Double, ByVal pLimitNo As Short, ByVal pCustCrLineNo As Short, ByVal pOpr As Integer, _
                ByVal pTerminalID As Integer, ByVal pStatus As Byte, ByVal pAuthorised As Byte) As Boolean
        Try
            Dim strSql As String, lCount As Integer, lAutoNo As Long
            ' The next auto is the current maximum plus one, using the dialect's null function so
            ' that an empty table yields 1. The following check also turns a 0 result into 1.
            strSql = "select " & GetIsNullForSQL() & "(max(auto),0)+1 from trntodhistory"
            lAutoNo = ExecuteScalar(strSql, True)
            If lAutoNo = 0 Then lAutoNo = 1

            strSql = "insert into trntodhistory(auto,acno,limitno," _
                & "custcrlineno,trnautono,trnbranchcode,trndate," _
                & "operator,terminalid,status,authorised)"
            strSql &= " values(" & lAutoNo & "," & pAcno & "," & pLimitNo & "," & pCustCrLineNo & "," & pTrnAuto _
                & "," & pBranchCode & ",'" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "'," & pOpr _
                & "," & pTerminalID & "," & pStatus & "," & pAuthorised & ")"
            lCount = ExecuteQuery(strSql, True, 180)
            If lCount > 0 Then Return True Else Return False
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertSBCATODEntry", g_modName)
        End Try
    End Function

End Class
