' Builds day-end supplementary voucher listings for a branch, and per-account-type charge voucher
' totals, from string-built SQL that differs between Oracle and other databases. GetSuppleBothSide
' copies one date's transactions into a temporary table. The source is the daily table or a month
' table, depending on the branch's working date. It can collapse clearing-slip batches into one
' row, then selects detail rows with debit/credit split columns and per-account-type interest and
' charge summaries. For the credit side it can union deposit cheque credits grouped per collecting
' agent. The temporary table must live through that whole sequence and is removed in Finally;
' GetTodaysChrgsVchRS reads DailyTransactions directly.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Configuration

Imports System.Data.OleDb


Partial Public Class dBranchDayEnd
    Inherits DataCommon


    ''' <summary>
    ''' Get Cash and Non cash Crdr daily Vouch 
    ''' </summary>
    ''' <param name="pDate"></param>
    ''' <param name="pBrCode"></param>
    ''' <param name="pCurrencyCode"></param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetSuppleBothSide(ByVal pDate As Date, ByVal pCrDr As eSupplimentryOpt, _
                                      Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromType As Integer = 0, Optional ByVal mTotype As Integer = 0, Optional ByVal mGenVoucher As Short = 0, _
                                      Optional ByVal trnasctionType As Short = 0, Optional ByVal mGenIntVoucher As Short = 0, _
                                      Optional ByVal blnOnlySystemGen As Boolean = False, Optional ByVal blnExcludeSysGen As Boolean = False) As DataTable
        ' Every SQL fragment below ends or begins with its own spaces and "and" joints, so
        ' changing one piece means checking how it glues to its neighbours in the final
        ' concatenation.
        Dim strSQL As String
        Dim retDataTable As DataTable
        Dim strCondition As String
        Dim strCrDrCondition As String
        Dim strTrnType As String = String.Empty
        Dim Di As Short
        Dim tmpTableName As String = String.Empty
        Dim mTable As String
        Dim tmpSupplePrefix As String = ""
        Dim strGenVch As String = ""

        Try

            Dim d As Date
            Dim blnSiti = False

            Dim objBr As New dBranchMaster
            Dim dtBranchMaster As DataTable = objBr.GetRecord(pBrCode, Nothing)
            If dtBranchMaster.Rows.Count <> 0 Then
                ' Val turns an empty or DBNull-derived string into 0, so only a stored value of
                ' exactly 1 turns on the clearing-slip collapsing further down.
                Di = Val(dtBranchMaster.Rows.Item(0).Item("SingleChqSlipTotalEntry").ToString)
            End If
            dtBranchMaster.Rows.Clear()
            dtBranchMaster.Clear()
            dtBranchMaster.Dispose()
            dtBranchMaster = Nothing

            If Not IsNothing(pBrCode) Then
                ' The branch's working date decides below which table holds pDate's transactions.
                d = GetWorkingDate(CLng(pBrCode))
            Else
                d = GetWorkingDate(9999)
            End If
            If IsDBNull(d) Then GoTo Barabar

            If IsNothing(pBrCode) Then
                strCondition = ""
            Else
                ' The alias d is shared by the main query's temp table and the depositmaster table
                ' in the union's inner query, so the same fragment filters both.
                strCondition = " and d.BranchCode = " & pBrCode
            End If
            ' Example: working date 15th, pDate 10th reads the month table for the 10th; pDate
            ' equal to the working date reads DailyTransactions. A blank month-table name falls
            ' back to MonthlyTransactions.
            If d <> pDate Then
                mTable = GetTrnMonthTableName(pDate, True)
                If Trim(mTable) = "" Then
                    mTable = "MonthlyTransactions"
                End If
            Else
                mTable = "DailyTransactions"
            End If

            If DBType = DataBaseTypeEnum.SqlServer Then
                ' The # prefix makes this a SQL Server local temporary table, visible only to the
                ' session that created it and discarded when that connection closes. Other
                ' databases get an ordinary table that Finally must drop.
                tmpSupplePrefix = "#tmpSupple"
                ' The timestamp suffix (12-hour clock plus hundredths of a second) gives each call
                ' its own table name.
                tmpTableName = tmpSupplePrefix & Now.ToString("ddMMyyyyhhmmssff")
            Else
                tmpSupplePrefix = "tmpSupple"
                tmpTableName = tmpSupplePrefix & Now.ToString("ddMMyyyyhhmmssff")
            End If

            If DBType = DataBaseTypeEnum.Oracle Then

                ' Oracle copies every branch's rows for the date, including any auto value; the
                ' branch filter is applied only later, through strCondition in the final query.
                ExecuteQuery("Create Table " & tmpTableName & " as Select " & dbHelper.GetFieldNames("DailyTransactions") & " From " & mTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "'", True, 180)

                ' When Di is 1, each clearing-slip batch is reduced to a single row carrying the
                ' batch total. Example: slips with dailyauto 101, 102 and 103 for 500, 300 and 200
                ' on one account leave row 103 with amount 1000, while rows 101 and 102 get status
                ' 1. Since the main query requires d.Status=0, those two rows drop out.
                If Di = 1 Then

                    ' Oracle has no UPDATE ... FROM, so the new values come from a correlated
                    ' subquery. The outer WHERE repeats the join so only rows with a matching
                    ' batch group are touched; other rows would otherwise get nulls from the empty
                    ' subquery. Particulars and cheque fields are cleared because the row now
                    ' stands for several slips.
                    Dim UpdateSQL As String = "Update " & tmpTableName & " d set (amount,particulars,chequenumber,chequedate)= " & _
                      "(Select csSum.ClgBal,null,null,null from " & _
                      "(select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal " & _
                      "from clearingslipbooking c," & tmpTableName & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode " & _
                      " group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto) " & _
                      "where d.auto in  (Select d1.auto from " & tmpTableName & " d1, " & _
                      "(select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal " & _
                      "from clearingslipbooking c," & tmpTableName & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode " & _
                      " group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d1.acno and csSum.Dailytrndate = d1.Trndate And csSum.dailyauto = d1.auto) "

                    ExecuteQuery(UpdateSQL, True, 180)

                    ' Marks slip rows whose dailyauto is not the batch maximum. The maximum here
                    ' is taken per BatchAuto, branch and date, not per account. The repeated WHERE
                    ' again keeps unmatched rows from being set to null.
                    UpdateSQL = "Update " & tmpTableName & " d set d.status=(select 1 from clearingslipbooking cs  where d.auto = cs.dailyauto and cs.acno = d.acno " & _
                       "and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode  " & _
                       " and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto)) " & _
                       " where d.auto in   " & _
                       "(select d1.auto   " & _
                       "from " & tmpTableName & "  d1, clearingslipbooking cs   " & _
                       "where d1.auto = cs.dailyauto and cs.acno = d1.acno and cs.dailytrndate = d1.trndate and cs.branchcode=d1.branchcode  " & _
                       " and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto)) "
                    ExecuteQuery(UpdateSQL, True, 180)
                End If
            Else
                ' A branch code of 0 or 9999 copies all branches. Any other code copies rows whose
                ' branchcode or transactioncode equals it. Only auto > 0 rows are copied on this
                ' path.
                If pBrCode <> 0 And pBrCode <> 9999 Then
                    ' SELECT INTO creates the temp table in the current session. Calls on this
                    ' path pass False where Oracle passes True, and every later statement must run
                    ' on the same session to see the # table.
                    ExecuteQuery("Select " & dbHelper.GetFieldNames("DailyTransactions") & " Into " & tmpTableName & " From " & mTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and (branchcode = " & _
                                 pBrCode & " or transactioncode = " & pBrCode & " ) and auto > 0", False, 180)
                Else
                    ExecuteQuery("Select " & dbHelper.GetFieldNames("DailyTransactions") & " Into " & tmpTableName & " From " & mTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and auto > 0", False, 180)
                End If
                If Di = 1 Then
                    ' SQL Server form of the batch total: the row holding the batch's maximum
                    ' dailyAuto for that account takes the summed slip amount.
                    Dim UpdateSQL As String = "Update d set d.amount=csSum.ClgBal, particulars=null,chequenumber=null,chequedate=null from " & tmpTableName & " d, " & _
                      "(select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal " & _
                      "from clearingslipbooking c," & tmpTableName & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode" & _
                      " group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto and d.auto > 0 "
                    ExecuteQuery(UpdateSQL, False, 180)
                    ' Flags every slip row that is not the batch's last one with status 1, which
                    ' hides it from the final query's d.Status=0 filter.
                    UpdateSQL = "Update d set d.status=1 from " & tmpTableName & " d, clearingslipbooking cs  where d.auto = cs.dailyauto and cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode " & _
                       "and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto) and d.auto > 0 "
                    ExecuteQuery(UpdateSQL, False, 180)
                End If
            End If

            ' crdr values 1 to 3 are the credit columns (CCash, CClg, CTrn) and 4 to 6 the debit
            ' columns (DCash, DClg, DTrn) in the select list. Each branch ends with "and" so the
            ' TrnDate condition appended after it joins correctly.
            If pCrDr = eSupplimentryOpt.CashCrdr Then
                strCrDrCondition = " and d.crdr between 4 and 6 and"
            ElseIf pCrDr = eSupplimentryOpt.CompensationCrdr Then
                strCrDrCondition = " and d.crdr between 1 and 3 and"
            ElseIf pCrDr = eSupplimentryOpt.CrdrBoth Then
                strCrDrCondition = " and "
            End If

            ' Values outside 1 to 4, including the default 0, leave strTrnType empty, the same as
            ' 1. Option 3 also admits rows whose account type equals the type's borrower account
            ' type.
            Select Case trnasctionType
                Case 1
                    strTrnType = ""
                Case 2
                    strTrnType = " and T.isborrowertype=1"
                Case 3
                    strTrnType = " and (T.isborrowertype=1 or d.AcType=T.borroweractype)"
                Case 4
                    strTrnType = " and D.VoucherTakenFrom = " & VoucherTakenFromEnum.AuthKey

            End Select

            ' These filters accumulate. Type 26 is only reachable for basetype 6 rows, so
            ' mGenVoucher=1 removes those. mGenIntVoucher=1 removes type 21 alone.
            If mGenVoucher = 1 Then
                strGenVch = " and d.Type < 26"
            Else
                strGenVch = " "
            End If

            If mGenIntVoucher = 1 Then
                strGenVch += " and d.Type <> 21"
            End If

            If blnOnlySystemGen Then
                strGenVch += " and d.systemgenerated = 1 "
            End If

            ' A null systemgenerated counts as not system generated. Setting both this flag and
            ' blnOnlySystemGen leaves no row able to match.
            If blnExcludeSysGen Then
                strGenVch += " and (d.systemgenerated = 0 or d.systemgenerated is null) "
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                ' The Oracle query uses decode to put each amount into exactly one of six
                ' debit/credit columns. Receipt number and interest rate are looked up from
                ' depositmaster only for basetype 6. Distinct removes duplicate rows that the
                ' joins might produce.
                strSQL = "Select Distinct d.CurrencyCode,d.Particulars,d.auto,d.acno," & _
                                "d.acno as acn,d.AcType as AccountType, (select name from Accounts A Where A.acno = d.acno) as Name , " & _
                                " decode(t.basetype,6 ,(select receiptnumber from depositmaster dm " & _
                                "           where dm.acno = d.acno and dm.depositnumber = d.depositnumber)    ,'') as receiptnumber, "
                ' The eight scalar subqueries are counted over the whole temp table per account
                ' type, not per row, so every row of a type repeats the same totals. They are
                ' restricted to vouchertakenfrom 999, status 0, authorised, AcType above 2 and
                ' date-wide rows. Interest uses types 3, 21 and 26, charges type 15, credits
                ' crdr<4 and debits crdr>3.
                strSQL = strSQL & " case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) end as InterestRate ," & _
                                " T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber," & _
                                "(select alphacode from users where code = d.operator) as Opr, " & _
                                "(select alphacode from users where code = d.supervisor) as SPR, " & _
                                " decode (crdr,4,amount, " & _
                                " 0) as DCash, " & _
                                " decode(crdr,5 ,amount , 0) as DClg,  decode(crdr,6 ,amount , 0) as DTrn , " & _
                                " decode(crdr,1 ,amount , 0) as CCash ,  decode(crdr,2 ,amount , 0) as CClg, " & _
                                " decode(crdr,3 ,amount , 0) as CTrn , d.depositnumber,t.basetype,d.vouchertakenfrom," & _
                                "(Select nvl(count(*),0) from " & tmpTableName & " dt Where dt.crdr<4 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," & _
                                "(Select nvl(sum(amount),0) from " & tmpTableName & " dt Where dt.crdr<4 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as crinttot," & _
                                "(Select nvl(count(*),0) from " & tmpTableName & " dt Where dt.crdr>3 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drintvch," & _
                                "(Select nvl(sum(amount),0) " & _
                                " from " & tmpTableName & " dt Where dt.crdr>3 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drinttot," & _
                                "(Select nvl(count(*),0) from " & tmpTableName & " dt Where dt.crdr<4 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as CrChgvch," & _
                                "(Select nvl(sum(amount),0) from " & tmpTableName & " dt Where dt.crdr<4 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as crchgtot," & _
                                "(Select nvl(count(*),0) from " & tmpTableName & " dt Where dt.crdr>3 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgvch," & _
                                "(Select nvl(sum(amount),0) from " & tmpTableName & " dt Where dt.crdr>3 And Dt.AcType=d.AcType " & _
                                "and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgtot  ,AM.ClearBalance From " & _
                                tmpTableName & " D left outer join AccountType T on d.AcType=t.code left outer join AccountMaster AM on D.acno = AM.Acno " & _
                                "Where d.amount<>0 and d.AcType  between " & mFromType & "  and " & mTotype & "  and d.Status=0 " & _
                                "and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26))" & _
                                " and d.authorised=1 " & strCondition & strCrDrCondition & " d.TrnDate = '" & _
           pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and (d.vouchertype <> " & VoucherTypesEnum.Cheque & " or (d.crdr > 3 and d.vouchertype = " & VoucherTypesEnum.Cheque & ")) " & strGenVch & strTrnType

                ' Credit cheque vouchers are excluded from the first part by the vouchertype
                ' condition. This union adds deposit-scheme ('D') credit cheques back, summed per
                ' branch, agent, particulars and currency. Each group is reported against the
                ' agent's collection account with crdr 3 and the amount in the ctrn column.
                If (pCrDr = eSupplimentryOpt.CrdrBoth Or pCrDr = eSupplimentryOpt.CompensationCrdr) Then
                    ' Oracle has no TOP, so the first matching 'D' account type's code, alphacode,
                    ' name and basetype come from a rownum < 2 subquery. Which row is first is not
                    ' ordered.
                    strSQL = strSQL & "Union All select a.CurrencyCode, a.Particulars,a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " & _
                    "(select * from (select  code from accounttype where schemenature = 'D') where rownum < 2) as AccountType, s.name as Name, " & _
                    "'' as receiptnumber, 0 as InterestRate,(select * from (select alphacode from accounttype where schemenature = 'D') where rownum < 2) as alphacode, (select * from (select AccountName from accounttype where schemenature = 'D') where rownum < 2) as accountName, 3 as Crdr, " & _
                      " a.amount, 0 as Chequenumber, '' as opr, '' as SPR, 0 as dcash, 0 as dclg, 0 as drtn, 0 as ccash, 0 as cclg, a.amount as ctrn, " & _
                      "0 as depositnumber, (select * from (select basetype from accounttype where schemenature = 'D') where rownum < 2) as basetype, 0 as vouchertakenfrom, " & _
                      "0 as crintvch, 0 as crinttot, 0 as drintvch, 0 as drinttot, 0 as crchgvch, 0 as crchgtot, 0 as drchgvch, 0 as drchgtot   ,am.ClearBalance From ( " & _
                      "select max(t.auto) as Auto, d.branchcode, d.agent,t.Particulars, sum(t.amount) as Amount, count(*) as tvch, t.CurrencyCode from " & _
                      mTable & " t, depositmaster d where t.branchcode = d.branchcode and t.acno = d.acno " & _
                      "and t.depositnumber = d.depositnumber and t.Status = 0 And t.Authorised = 1 And t.Type < 26 And " & _
                      "t.CrDr < 4 and t.vouchertype = " & VoucherTypesEnum.Cheque & strCondition
                    ' CompensationCrdr restricts the union to crdr 1 to 3. CrdrBoth's bare " and "
                    ' only joins the next condition.
                    If pCrDr = eSupplimentryOpt.CompensationCrdr Then
                        strSQL = strSQL & " and t.crdr between 1 and 3 and "
                    Else
                        strSQL = strSQL & strCrDrCondition
                    End If
                    strSQL = strSQL & " t.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and t.actype in (select code from accounttype where schemenature = 'D') " & _
                                " group by d.branchcode, d.agent,t.Particulars, t.CurrencyCode ) a, dailyagent g, accounts s left outer join AccountMaster AM on s.acno = AM.Acno " & _
                            " Where a.BranchCode = g.BranchCode And a.agent = g.Code  and g.collectionaccount = s.acno "

                End If
                ' Oracle sorts on the output column aliases, which both halves of the union share.
                strSQL = strSQL & " order by basetype,AccountType,acno,auto"
                ' Oracle passes True here as in its ExecuteQuery calls, because its temp table is
                ' an ordinary table that survives between connections.
                retDataTable = OpenDataTable(strSQL, TableName, True)
            Else
                ' Same columns as the Oracle query, written with T-SQL alias=expression and CASE.
                ' isnull replaces nvl in the summary subqueries.
                strSQL = "Select Distinct d.CurrencyCode,d.Particulars, d.auto,d.acno," & _
                            "d.acno as acn,d.AcType as AccountType,Name = (select name from Accounts A Where A.acno = d.acno), case when t.basetype=6 then " & _
                            "(select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) " & _
                                "Else '' end as receiptnumber, " & _
                            "case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) end" & _
                                " as InterestRate,T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber, " & _
                            "(select alphacode from users where code = d.operator) as Opr, " & _
                            "(select alphacode from users where code = d.supervisor) as SPR, " & _
                            "DCash=case when crdr=4 then amount else 0 end, " & _
                            "DClg=case when crdr=5 then amount else 0 end," & _
                            "DTrn=case when crdr=6 then amount else 0 end, " & _
                            "CCash=case when crdr=1 then amount else 0 end," & _
                            "CClg=case when crdr=2 then amount else 0 end, " & _
                            "CTrn=case when crdr=3 then amount else 0 end," & _
                            "d.depositnumber,t.basetype,d.vouchertakenfrom," & _
                                "(Select isnull(count(*),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," & _
                                "(Select isnull(sum(amount),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as crinttot," & _
                                "(Select isnull(count(*),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drintvch," & _
                                "(Select isnull(sum(amount),0) " & _
                                " from " & tmpTableName & " dt" & _
                                " Where dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drinttot," & _
                                "(Select isnull(count(*),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as CrChgvch," & _
                                "(Select isnull(sum(amount),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as crchgtot," & _
                                "(Select isnull(count(*),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgvch," & _
                                "(Select isnull(sum(amount),0) from " & tmpTableName & " dt" & _
                                " Where dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and dt.Status=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgtot  ,AM.ClearBalance " & _
                            "From " & tmpTableName & " D left outer join AccountType T on d.AcType=t.code left outer join AccountMaster AM on D.acno = AM.Acno " & _
                            "Where d.amount<>0 and d.AcType  between " & mFromType & "  and " & mTotype & " and d.Status=0 " & _
                            "and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26))" & _
                            " and d.authorised=1 "
                ' Concatenating "" turns a missing BankShortName setting into an empty string so
                ' ToUpper cannot fail on Nothing.
                Dim picky As String = ConfigurationManager.AppSettings("BankShortName") & ""
                If picky.ToUpper = "ALNERIO" Then blnSiti = True
                ' For the one configured bank short name, credit cheque vouchers stay in the
                ' detail rows. The grouped agent union below is then skipped, so those cheques are
                ' not listed twice.
                If blnSiti = True Then
                    strSQL = strSQL & strCondition & strCrDrCondition & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & strGenVch & strTrnType & " "
                Else
                    strSQL = strSQL & strCondition & strCrDrCondition & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and (d.vouchertype <> " & VoucherTypesEnum.Cheque & " or (d.crdr > 3 and d.vouchertype = " & VoucherTypesEnum.Cheque & ")) " & strGenVch & strTrnType & " "
                End If

                If (pCrDr = eSupplimentryOpt.CrdrBoth Or pCrDr = eSupplimentryOpt.CompensationCrdr) And blnSiti = False Then
                    ' SQL Server form of the agent union. It reads the temp table, so on this path
                    ' the branch/transactioncode and auto > 0 copy filters also apply to it.
                    strSQL = strSQL & "Union All select a.CurrencyCode,a.Particulars,a.auto, g.collectionaccount as Acno,g.collectionaccount as acn, " & _
                    "(select top 1 code from accounttype where schemenature = 'D') as AcType, s.name as Name, " & _
                    "'' as receiptnumber, 0 as InterestRate,(select top 1 alphacode from accounttype where schemenature = 'D') as alphacode, (select top 1 AccountName from accounttype where schemenature = 'D') as accountName, 3 as Crdr, " & _
                      " a.amount, 0 as Chequenumber, '' as opr, '' as SPR, 0 as dcash, 0 as dclg, 0 as drtn, 0 as ccash, 0 as cclg, a.amount as ctrn, " & _
                      "0 as depositnumber, (select top 1 basetype from accounttype where schemenature = 'D') as basetype, 0 as vouchertakenfrom, " & _
                      "0 as crintvch, 0 as crinttot, 0 as drintvch, 0 as drinttot, 0 as crchgvch, 0 as crchgtot, 0 as drchgvch, 0 as drchgtot   ,am.ClearBalance From ( " & _
                      "select max(t.auto) as Auto, d.branchcode, d.agent,t.Particulars, sum(t.amount) as Amount, count(*) as tvch, t.CurrencyCode from " & _
                                        tmpTableName & " t, depositmaster d where t.branchcode = d.branchcode and t.acno = d.acno " & _
                                        "and t.depositnumber = d.depositnumber and t.Status = 0 And t.Authorised = 1 And t.Type < 26 And " & _
                                        "t.CrDr < 4 and t.vouchertype = " & VoucherTypesEnum.Cheque & strCondition
                    ' Same crdr handling as the Oracle union: a bare " and " for CrdrBoth, an
                    ' explicit credit range for CompensationCrdr.
                    If pCrDr = eSupplimentryOpt.CompensationCrdr Then
                        strSQL = strSQL & " and t.crdr between 1 and 3 and "
                    Else
                        strSQL = strSQL & strCrDrCondition
                    End If
                    strSQL = strSQL & " t.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and t.actype in (select code from accounttype where schemenature = 'D') " & _
                                " group by d.branchcode, d.agent,t.Particulars,t.CurrencyCode ) a, dailyagent g, accounts s left outer join AccountMaster AM on s.acno = AM.Acno " & _
                            " Where a.BranchCode = g.BranchCode And a.agent = g.Code  and g.collectionaccount = s.acno "

                End If


                strSQL = strSQL & "order by t.basetype,d.AcType,d.acno,d.auto"
                ' False keeps the same session as the SELECT INTO so the # table is still visible
                ' to this query.
                retDataTable = OpenDataTable(strSQL, TableName, False)
            End If
Barabar:
            ' The rows are already in the returned DataTable when Finally removes the temp table.
            Return retDataTable
        Catch ex As Exception
            ' Failures anywhere, including the SQL statements, reach the caller wrapped with this
            ' method's name.
            Throw LANVOVEXError(ex, "GetSuppleBothSide", gModuleName, True)
        Finally
            ' Non-SQL Server databases drop the ordinary temp table explicitly. On SQL Server,
            ' closing the connection ends the session and discards the # table.
            If DBType <> DataBaseTypeEnum.SqlServer Then
                DropTableExist(tmpTableName, True)
            Else
                cnClose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Get Today's Charges Voucher of RS type
    ''' </summary>
    ''' <param name="pBrCode">Branch Code passing as a parameter</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetTodaysChrgsVchRS(Optional ByVal pBrCode As Object = Nothing) As DataTable
        ' Lists, per account type, today's authorised charge vouchers (type 15, vouchertakenfrom
        ' 999) from DailyTransactions only, with credit and debit counts and sums.
        Dim Sql As String
        Dim retDataTable As DataTable
        Dim strCondition As String
        Dim strSubCondition As String = ""

        Try
            If IsNothing(pBrCode) Then
                strCondition = ""
            Else
                ' CLng makes a non-numeric branch code fail here, and the error reaches the caller
                ' wrapped by LANVOVEXError.
                strCondition = " and dt.BranchCode = " & CLng(pBrCode)
                ' The same branch filter goes into every scalar subquery through strSubCondition,
                ' so the totals cover only that branch, not just the grouped rows.
                strSubCondition = " and d.BranchCode = " & CLng(pBrCode)
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' A null status is treated as 0 here by nvl/IsNull. The outer query lists types
                ' above 1 but the subqueries require AcType above 2, so a type 2 group is listed
                ' with all four totals 0.
                Sql = "Select dt.AcType, (Select nvl(count(*),0) from DailyTransactions d Where d.crdr<4 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as CrVchTot," & _
                      "(Select nvl(sum(amount),0) from DailyTransactions d Where d.crdr<4 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as crchgtot," & _
                      "(Select nvl(count(*),0) from DailyTransactions d Where d.crdr>3 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as DrVchTot," & _
                      "(Select nvl(sum(amount),0) from DailyTransactions d Where d.crdr>3 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and nvl(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as drchgtot from DailyTransactions Dt where nvl(dt.Status,0)=0 and dt.Type=15 and dt.authorised=1 and AcType>1 and dt.vouchertakenfrom=999 " & strCondition & " group by dt.AcType"
            Else
                ' SQL Server form of the same query, using IsNull in place of nvl. Grouping by
                ' AcType gives one row per type even when several vouchers exist.
                Sql = "Select dt.AcType, (Select isnull(count(*),0) from DailyTransactions d Where d.crdr<4 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as CrVchTot," & _
                      "(Select isnull(sum(amount),0) from DailyTransactions d Where d.crdr<4 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as crchgtot," & _
                      "(Select isnull(count(*),0) from DailyTransactions d Where d.crdr>3 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as DrVchTot," & _
                      "(Select isnull(sum(amount),0) from DailyTransactions d Where d.crdr>3 And Dt.AcType=d.AcType and d.vouchertakenfrom=999 and IsNull(d.Status,0)=0 and d.Type=15 and d.authorised=1 and d.AcType>2" & strSubCondition & ") as drchgtot from DailyTransactions Dt where IsNull(dt.Status,0)=0 and dt.Type=15 and dt.authorised=1 and AcType>1 and dt.vouchertakenfrom=999 " & strCondition & " group by dt.AcType"
            End If
            ' No matching vouchers yields an empty table rather than zero-filled rows, since rows
            ' come only from the grouped outer query.
            retDataTable = OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysChrgsVchRS", gModuleName, True)
        End Try
        Return retDataTable
    End Function


End Class
