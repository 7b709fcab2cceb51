' Builds the supplementary transaction listing for one date as a DataTable, optionally narrowed to
' a branch, currency, account-type range, credit or debit side and voucher category. GetSuppleRS
' first reads the branch setting that decides whether clearing-slip batches collapse into one
' line. It then copies that date's rows from the daily or the monthly transaction table into a
' uniquely named scratch table. On Oracle the scratch table is an ordinary table that the Finally
' block drops; on SQL Server it is a session temporary table given a key and indexes, and the
' connection is closed instead. The final query joins the scratch rows to accounts, account types
' and transaction types, and adds per-account-type counts and totals taken from the same scratch
' table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Common.basGenFunctions
Imports Solroza.Banking.CBS.Common.basGeneral
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Common.basTrnCommon
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VstlCKBarcode128

Partial Public Class dBranchDayEnd
    Inherits DataCommon

#Region "Records Retrival"

    ''' <summary>
    ''' Returns the authorised, non-zero, unsuppressed transactions of pDate. pBrCode of Nothing, 0
    ''' or 9999 means no branch filter, and an empty pCurrencyCode means no currency filter.
    ''' mFromType and mTotype give an inclusive account-type range, used only when both are
    ''' non-zero. The two system-generated flags add their filters independently, so setting both
    ''' makes the two conditions combine.
    ''' </summary>
    Public Function GetSuppleRS(ByVal pDate As Date, ByVal pCrDr As eSupplimentryOpt, Optional ByVal pBrCode As Object = Nothing, _
           Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromType As Integer = 0, Optional ByVal mTotype As Integer = 0, Optional ByVal mGenVoucher As Int16 = 0, Optional ByVal trnasctionType As Int16 = 0, Optional ByVal mGenIntVoucher As Int16 = 0, Optional ByVal blnOnlySystemGen As Boolean = False, Optional ByVal blnExcludeSysGen As Boolean = False) As DataTable
        Dim rsR As DataTable
        Dim sqlStr As String
        Dim dt As DataTable
        Dim workingDate As Date
        Dim strSql As String
        Dim BranchCodeStr, CurrencyStr, AcTypeStr, VoucherType, trnTableName, tmpTableName As String
        Dim strTransactionType As String = ""
        tmpTableName = ""
        Try
            ' Taken from the branch record's SingleChqSlipTotalEntry column. It stays 0 when the
            ' branch has no record, and Val also turns a null or blank value into 0, which leaves
            ' clearing-slip rows as they are.
            Dim MgeneratesinglevoucherPerRecord As Int16
            With New dBranchMaster
                dt = .GetRecord(pBrCode)
            End With
            If dt.Rows.Count <> 0 Then
                MgeneratesinglevoucherPerRecord = Val(dt.Rows(0).Item("SingleChqSlipTotalEntry").ToString())
            End If
            ' The branch table is needed only for that one setting, so it is cleared and released
            ' before the scratch table is built.
            dt.Rows.Clear()
            dt.Clear()
            dt.Dispose()
            dt = Nothing
            rsR = New DataTable
            Dim strCrDr As String = ""
            ' With no branch given, the working date is taken for code 9999, the same code that
            ' later means all branches.
            If Not IsNothing(pBrCode) Then
                workingDate = GetWorkingDate(pBrCode)
            Else
                workingDate = GetWorkingDate(9999)
            End If

            If Not IsDBNull(workingDate) Then
                ' If either bound is zero, AcTypeStr stays Nothing, which joins into the SQL text
                ' as an empty string.
                If mFromType <> 0 And mTotype <> 0 Then
                    AcTypeStr = " and d.AcType between " & mFromType & " and " & mTotype
                End If
                If IsNothing(pBrCode) Then
                    BranchCodeStr = ""
                Else
                    ' pBrCode is an Object compared late-bound under Option Strict Off, so both a
                    ' numeric and a numeric-string code work here. A value of 5, for example,
                    ' gives " and d.BranchCode = 5".
                    If pBrCode = 0 OrElse pBrCode = 9999 Then
                        BranchCodeStr = ""
                    Else
                        BranchCodeStr = " and d.BranchCode = " & pBrCode
                    End If
                End If
                If pCurrencyCode = "" Then 'used for Bank Main currencycode not required while branch day end
                    CurrencyStr = ""
                Else
                    ' The value is upper-cased to match the UPPER(t.currencycode) on the left, and
                    ' any single quote is doubled so the value stays inside one SQL string
                    ' literal.
                    CurrencyStr = " and UPPER(t.currencycode) = '" & pCurrencyCode.ToUpper().Replace("'", "''") & "' "
                End If
                ' These system-generated conditions ride on BranchCodeStr, so they apply even when
                ' no branch filter was set.
                If blnOnlySystemGen = True Then
                    BranchCodeStr = BranchCodeStr & " and d.systemgenerated = 1 "
                End If
                If blnExcludeSysGen = True Then
                    BranchCodeStr = BranchCodeStr & " and (d.systemgenerated = 0 or d.systemgenerated is null) "
                End If
                ' A date other than the current working date is read from the monthly table named
                ' by GetTrnMonthTableName. If that name comes back blank, it falls back to
                ' MonthlyTransactions; the working date itself reads DailyTransactions.
                If pDate <> workingDate Then
                    trnTableName = GetTrnMonthTableName(pDate, True)
                    If Trim(trnTableName) = "" Then trnTableName = "MonthlyTransactions"
                Else
                    trnTableName = "DailyTransactions"
                End If

                Dim UZ As Guid
                Dim str As String
                UZ = Guid.NewGuid()
                ' The first 8 hex characters of a new GUID, combined with a timestamp, keep
                ' concurrent callers from colliding on one scratch table name.
                str = UZ.ToString.Replace("-", "").Substring(0, 8)

                ' On SQL Server the # prefix makes a session-local temporary table. On Oracle the
                ' name is 9 + 8 + 8 = 25 characters, within the traditional 30-character
                ' identifier limit.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    tmpTableName = "#tmpSupple" & Now.ToString("ddMMyyyyhhmmssff") & str
                Else
                    tmpTableName = "tmpSupple" & str & Now.ToString("hhmmssff")
                End If
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The column list of DailyTransactions is used even when the source is a
                    ' monthly table, so the later queries see one layout. This copy takes every
                    ' branch of the date; the branch filter is applied only in the final query
                    ' through BranchCodeStr.
                    ExecuteQuery("Create Table " & tmpTableName & " as Select " & dbHelper.GetFieldNames("DailyTransactions") & " From " & trnTableName & " where trndate='" & GetDateStringForSQL(pDate, False) & "'", True, 180)
                    If MgeneratesinglevoucherPerRecord = 1 Then
                        ' Collapses each clearing-slip batch. Rows are grouped by BatchAuto, Acno
                        ' and date, and only the row with the highest dailyAuto gets the batch
                        ' total, with its particulars and cheque details cleared. The outer
                        ' "d.auto in" restriction stops the correlated SET from writing nulls into
                        ' unmatched rows. For example, a batch on rows 101, 102 and 103 worth 500,
                        ' 300 and 200 leaves row 103 at 1000.
                        strSql = "Update " & tmpTableName & " d set (amount,particulars,chequenumber,chequedate)= (Select csSum.ClgBal,null,null,null from (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal from clearingslipbooking c," & tmpTableName & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode  group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto) where d.auto in  (Select d1.auto from " & tmpTableName & " d1, (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal from clearingslipbooking c," & tmpTableName & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode  group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d1.acno and csSum.Dailytrndate = d1.Trndate And csSum.dailyauto = d1.auto) "
                        ExecuteQuery(strSql, True, 180)
                        ' Marks every other row of each batch with status 1, for example rows 101
                        ' and 102 above. The final query keeps only status 0 or null, so those
                        ' rows drop out and their amounts are not counted twice.
                        strSql = "Update " & tmpTableName & " d set d.status=(select 1 from clearingslipbooking cs  where d.auto = cs.dailyauto and cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode   and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto))  where d.auto in   (select d1.auto   from " & tmpTableName & "  d1, clearingslipbooking cs   where d1.auto = cs.dailyauto and cs.acno = d1.acno and cs.dailytrndate = d1.trndate and cs.branchcode=d1.branchcode   and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto)) "
                        ExecuteQuery(strSql, True, 180)
                    End If
                Else
                    ' On SQL Server the branch filter is applied while copying. It matches either
                    ' branchcode or transactioncode to pBrCode, and auto > 0 excludes non-positive
                    ' keys from the start.
                    If (pBrCode <> 0) And (pBrCode <> 9999) Then
                        ExecuteQuery("Select " & dbHelper.GetFieldNames("DailyTransactions") & " Into " & tmpTableName & " From " & trnTableName & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and (branchcode = " & pBrCode & " or transactioncode = " & pBrCode & " ) and auto > 0", False, 180)
                    Else
                        ExecuteQuery("Select " & dbHelper.GetFieldNames("DailyTransactions") & " Into " & tmpTableName & " From " & trnTableName & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and auto > 0", False, 180)
                    End If
                    ' The primary key requires (Auto, TrnDate, BranchCode) to be unique among the
                    ' copied rows; duplicates would make this statement fail. The three indexes
                    ' support the correlated subqueries on AcType and VoucherTakenFrom and the
                    ' joins on Auto, Acno, TrnDate and BranchCode.
                    ExecuteQuery(" alter table " & tmpTableName & " add constraint PK_" & tmpTableName & " primary key(Auto, TrnDate, BranchCode)", False, 180)
                    ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & tmpTableName & "_Main ON " & tmpTableName & "(VoucherTakenFrom ASC,Authorised ASC,CrDr ASC,Type ASC,AcType ASC,BranchCode ASC,TrnDate ASC,Amount ASC,Auto ASC,Acno ASC,DepositNumber ASC,Operator ASC,Supervisor ASC) INCLUDE ( Particulars,ChequeNumber) ", False, 180)
                    ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & tmpTableName & "_Sub ON " & tmpTableName & " (BranchCode ASC,AcType ASC,TrnDate ASC,	Type ASC,Auto ASC,Amount ASC,Acno ASC,VoucherTakenFrom ASC,Authorised ASC,CrDr ASC,DepositNumber ASC,Operator ASC,Supervisor ASC) INCLUDE ( Particulars,ChequeNumber) ", False, 180)
                    ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & tmpTableName & "_tmpIx ON " & tmpTableName & " (Auto asc,Acno asc,TrnDate asc,BranchCode asc) ", False, 180)
                    If MgeneratesinglevoucherPerRecord = 1 Then
                        ' SQL Server form of the batch collapse above, written as an UPDATE with a
                        ' joined derived table. Only rows matching the batch's maximum dailyAuto
                        ' receive the summed amount.
                        strSql = "Update d set d.amount=csSum.ClgBal, particulars=null,chequenumber=null,chequedate=null  from " & tmpTableName & " d, (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal from clearingslipbooking c," & tmpTableName & " d2 where   c.acno=d2.acno and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode  group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum  where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto and d.auto > 0 "
                        ExecuteQuery(strSql, False, 180)
                        ' Suppresses the non-final rows of each batch with status 1, the same as
                        ' the Oracle branch.
                        strSql = "Update d set d.status=1 from " & tmpTableName & " d, clearingslipbooking cs   where d.auto = cs.dailyauto and cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode  and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto) and d.auto > 0 "
                        ExecuteQuery(strSql, False, 180)
                    End If
                End If
                ' crdr values 1 to 3 are credits and 4 to 6 are debits, as the CCash/CClg/CTrn and
                ' DCash/DClg/DTrn columns show. Each option ends in "and" because the date
                ' condition is appended directly after it.
                If pCrDr = eSupplimentryOpt.DebitOnly Then
                    strCrDr = " and d.crdr between 4 and 6 and"
                ElseIf pCrDr = eSupplimentryOpt.CreditOnly Then
                    strCrDr = " and d.crdr between 1 and 3 and"
                Else
                    strCrDr = " and "
                End If
                ' Any value other than 2, 3 or 4, including the default 0, adds no condition, the
                ' same as case 1.
                Select Case trnasctionType
                    Case 1
                        strTransactionType = ""
                    Case 2
                        strTransactionType = " and T.isborrowertype=1"
                    Case 3
                        strTransactionType = " and (T.isborrowertype=1 or d.AcType=T.borroweractype)"
                    Case 4
                        strTransactionType = " and D.VoucherTakenFrom = " & 402
                End Select

                ' The two voucher flags add up. With both set, the condition becomes Type < 26 and
                ' not 21, since 26 is already excluded.
                If mGenVoucher = 1 Then
                    VoucherType = " and d.Type < 26 "
                Else
                    VoucherType = " "
                End If
                If mGenIntVoucher = 1 Then
                    VoucherType = VoucherType & " and d.Type not in (21,26) "
                End If
                ' Oracle form. Currency codes are compared through UPPER, and ClearBalance comes
                ' from a left join to accountmaster, so accounts without a master row still appear
                ' with a null balance. The six DCash to CTrn columns put each amount into exactly
                ' one column by crdr. The eight subqueries count and total scratch rows of the
                ' same AcType and currency. They are split by credit (crdr < 4) or debit (crdr >
                ' 3) and by type group, either 3, 21 and 26 or 15, always restricted to
                ' vouchertakenfrom 999, authorised, unsuppressed and AcType above 2. Because these
                ' totals repeat on every row of an account type, a consumer should read them once
                ' per type.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    sqlStr = "Select distinct UPPER(T.CurrencyCode) CurrencyCode, " & _
                             "d.auto,d.acno,d.acno as acn,d.AcType as AccountType," & _
                             "(select name from Accounts A Where A.acno = d.acno) Name , " & _
                             "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " & _
                             "case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) end as InterestRate," & _
                             "T.alphacode,T.accountname," & _
                             "d.crdr,d.Amount,d.ChequeNumber, " & _
                             "(select alphacode from users where code = d.operator) as Opr, " & _
                             "(select alphacode from users where code = d.supervisor) as SPR, " & _
                             "case when crdr=4 then amount else 0 end DCash, case when crdr=5 then amount else 0 end DClg," & _
                             "case when crdr=6 then amount else 0 end DTrn, case when crdr=1 then amount else 0 end CCash," & _
                             "case when crdr=2 then amount else 0 end CClg, case when crdr=3 then amount else 0 end CTrn," & _
                             "d.depositnumber,t.basetype,d.vouchertakenfrom,(Select nvl(count(*),0) from " & tmpTableName & " dt,Accounts A " & _
                             "Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 " & _
                             "and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," & _
                             "(Select nvl(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) " & _
                             "and dt.authorised=1 and dt.AcType>2) as crinttot," & _
                             "(Select nvl(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) " & _
                             "and dt.authorised=1 and dt.AcType>2) as drintvch,(Select nvl(sum(amount),0)  from " & tmpTableName & " dt,Accounts A " & _
                             "Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) " & _
                             "and dt.authorised=1 and dt.AcType>2) as drinttot," & _
                             "(Select nvl(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as CrChgvch," & _
                             "(Select nvl(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as crchgtot," & _
                             "(Select nvl(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgvch," & _
                             "(Select nvl(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgtot," & _
                             "d.Particulars  ,ACM.ClearBalance " & _
                             "From " & tmpTableName & " D,AccountType T,Accounts AM left outer join accountmaster ACM on AM.acno = ACM.Acno" & _
                             ",TransactionType Tr " & _
                             "Where D.Acno=AM.Acno And T.Code=AM.Actype And D.AcType=AM.AcType And UPPER(AM.CurrencyCode)=UPPER(T.CurrencyCode) " & _
                             "And d.AcType=t.code And d.Type=Tr.Code and d.amount<>0 and nvl(d.Status,0)=0 " & _
                             "and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " & _
                             "and d.authorised=1 " & BranchCodeStr & CurrencyStr & AcTypeStr & strCrDr & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & VoucherType & strTransactionType & _
                             "  order by  t.basetype,d.AcType,CurrencyCode,d.acno,d.auto"
                Else
                    ' SQL Server form. It compares currency codes without UPPER, takes Name
                    ' straight from Accounts, and keeps only auto > 0. For the working date,
                    ' ClearBalance is the branchglpl closing balance when the account basetype is
                    ' 1, and otherwise accountmaster's clearbalance. For an earlier date it uses
                    ' the latest Balances row on or before the transaction date, then the earliest
                    ' row after it, and only then the current balance.
                    sqlStr = "Select distinct T.CurrencyCode, " & _
                             "d.auto,d.acno,d.acno as acn,d.AcType as AccountType, " & _
                             "am.Name , " & _
                             "case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber, " & _
                             "case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) end as InterestRate ," & _
                             "T.alphacode,T.accountname," & _
                             "d.crdr,d.Amount,d.ChequeNumber, " & _
                             "(select alphacode from users where code = d.operator) as Opr, " & _
                             "(select alphacode from users where code = d.supervisor) as SPR, " & _
                             "DCash=case when crdr=4 then amount else 0 end, DClg=case when crdr=5 then amount else 0 end," & _
                             "DTrn=case when crdr=6 then amount else 0 end, CCash=case when crdr=1 then amount else 0 end," & _
                             "CClg=case when crdr=2 then amount else 0 end, CTrn=case when crdr=3 then amount else 0 end," & _
                             "d.depositnumber,t.basetype,d.vouchertakenfrom,(Select isnull(count(*),0) from " & tmpTableName & _
                             " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," & _
                             "(Select isnull(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as crinttot," & _
                             "(Select isnull(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drintvch," & _
                             "(Select isnull(sum(amount),0)  from " & tmpTableName & " dt,Accounts A " & _
                             "Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drinttot," & _
                             "(Select isnull(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as CrChgvch," & _
                             "(Select isnull(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as crchgtot," & _
                             "(Select isnull(count(*),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgvch," & _
                             "(Select isnull(sum(amount),0) from " & tmpTableName & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And " & _
                             "Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15 and dt.authorised=1 and dt.AcType>2) as drchgtot," & _
                             "d.Particulars " & IIf(pDate = workingDate, " ,case am.basetype when 1 then (select closingbalance from branchglpl where acno=d.acno and branchcode=d.branchcode) else (select clearbalance from accountmaster where acno=d.acno) end", " ,case am.basetype when 1 then isnull((Select top 1 closingbalance from Balances where acno=d.acno and trndate<=d.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=d.acno and trndate>d.trndate order by trndate),(select closingbalance from branchglpl where acno=d.acno and branchcode=d.branchcode))) else isnull((Select top 1 closingbalance from Balances where acno=d.acno and trndate<=d.trndate order by trndate desc),isnull((Select top 1 closingbalance from Balances where acno=d.acno and trndate>d.trndate order by trndate),(select clearbalance from accountmaster where acno=d.acno))) end ") & " As ClearBalance " & _
                             "From " & tmpTableName & " D,AccountType T,Accounts AM,TransactionType Tr " & _
                             "Where D.Acno=AM.Acno And T.Code=AM.Actype And D.AcType=AM.AcType And AM.CurrencyCode=T.CurrencyCode " & _
                             "And d.AcType=t.code And d.Type=Tr.Code and d.amount<>0 and IsNull(d.Status,0)=0 " & _
                             "and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) " & _
                             "and d.authorised=1 " & BranchCodeStr & CurrencyStr & AcTypeStr & strCrDr & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & VoucherType & strTransactionType & _
                             " and d.auto  > 0 order by  t.basetype,d.AcType,T.CurrencyCode,d.acno,d.auto "
                End If

                ' TableName names the returned DataTable, and rows arrive in basetype, account
                ' type, currency, account and auto order.
                rsR = OpenDataTable(sqlStr, TableName, True)
            End If
            ' The function result now holds the table, so clearing rsR in Finally does not affect
            ' what the caller receives.
            GetSuppleRS = rsR

        Catch ex As Exception
            ' The exception is wrapped with the method and module name and rethrown; the Finally
            ' block still runs first, so the scratch table is dropped or the connection closed on
            ' failure too.
            Throw LANVOVEXError(ex, "GetSuppleRS", gModuleName, True)
        Finally
            If Not rsR Is Nothing Then rsR = Nothing
            ' Oracle's scratch table is a real table and must be dropped explicitly. On SQL Server
            ' the # table belongs to the session, so the connection is closed instead.
            If DBType <> DataBaseTypeEnum.SQLSERVER Then
                DropTableExist(tmpTableName, True)
            Else
                cnClose()
            End If
        End Try
    End Function

#End Region

End Class
