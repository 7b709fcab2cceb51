' Builds the data for a supplementary transaction report and lists deposits opened with rejected
' entries. GetSuppleRSNew first copies one day's transactions into a temporary work table whose
' name is unique to the call. When the branch's SingleChqSlipTotalEntry flag is 1, it folds
' clearing-slip batches in that table into one row per batch. It then runs a single report query
' over the work table, assembled from optional filter fragments, and removes the work table in its
' Finally block. GetInvalidOpenedDeposits runs one query against DailyTransactions and does not
' use the work table.
Option Explicit On

Imports System.Data.OracleClient
Imports LanvovexCKBarcode128.VSTLCKBarcode128

Partial Public Class dBranchDayEnd
    Inherits DataCommon


    ''' <summary>
    ''' Handler signature that receives one text message.
    ''' </summary>
    Public Delegate Sub NotifyMessageEventHandler(ByVal pMessage As String)

#Region "Transaction 29-07-2011"


#Region "Reports Subroutines"

    ''' <summary>
    ''' Returns one row per authorised, non-zero transaction on pDate that passes the filters.
    ''' pBrCode of Nothing, 0 or 9999 covers all branches. Both mFromType and mTotype must be
    ''' non-zero for the account-type range to apply. pCrDr limits rows to debits, credits or both.
    ''' The flags add voucher-type and voucher-source exclusions.
    ''' </summary>
    Public Function GetSuppleRSNew(ByVal pDate As Date, ByVal pCrDr As Enums.EnumClass.eSupplimentryOpt, Optional ByVal pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal mFromType As Integer = 0, Optional ByVal mTotype As Integer = 0, Optional ByVal mGenVoucher As Int16 = 0, Optional ByVal trnasctionType As Int16 = 0, Optional ByVal mGenIntVoucher As Int16 = 0, Optional ByVal blnOnlySystemGen As Boolean = False, Optional ByVal blnExcludeSysGen As Boolean = False, Optional ByVal pNoCHGVouchers As Boolean = False, Optional ByVal pNoATMVouchers As Boolean = False, Optional ByVal pNoInterBrVouchers As Boolean = False) As DataTable
        Dim mCrDrCondition As String
        Dim mBrCodeCondition As String
        Dim mCurrencyCondition As String
        Dim mAcTypeCondition As String
        Dim mGenIntVchCondition As String
        Dim mVchCondition As String = String.Empty
        Dim pdate1 As Date
        Dim pTable As DataTable
        Dim newIOBTable As String = String.Empty
        Dim sRQ As String

        Dim mIsNewIOBClearing As Int16
        Dim mClearingTable As DataTable

        Try
            Dim lDBR As New dBranchMaster
            ' The branch row is read only for its SingleChqSlipTotalEntry value; a value of 1
            ' turns on the clearing-slip batch consolidation further down.
            mClearingTable = lDBR.GetRecord(pBrCode, Nothing)

            ' Rows.Count is used as a Boolean, so any row counts as true. With no row,
            ' mIsNewIOBClearing keeps its default of 0 and consolidation stays off; Val also
            ' yields 0 for an empty field.
            If mClearingTable.Rows.Count Then
                mIsNewIOBClearing = CShort(Val(mClearingTable.Rows(0)("SingleChqSlipTotalEntry").ToString))
            End If
            ' Only the flag is needed, so the branch table is emptied and released at once.
            mClearingTable.Rows.Clear()
            mClearingTable.Clear()
            mClearingTable.Dispose()
            mClearingTable = Nothing

            pTable = New DataTable
            mCrDrCondition = ""

            ' The branch's working date decides the source table below. A pDate equal to it reads
            ' DailyTransactions; any other date reads history. Without a branch, the working date
            ' for code 9999 is used.
            If IsNothing(pBrCode) = False Then
                pdate1 = GetWorkingDate(CLng(pBrCode))
            Else
                pdate1 = GetWorkingDate(CLng(9999))
            End If
            If IsDBNull(pdate1) Then Return pTable
            ' Both bounds must be non-zero. For example, 10 and 20 give " and d.AcType between 10
            ' and 20". If either is 0 the variable stays Nothing and adds nothing to the SQL.
            If mFromType <> 0 And mTotype <> 0 Then
                mAcTypeCondition = " and d.AcType between " & mFromType & " and " & mTotype
            End If
            ' Nothing, 0 and 9999 all mean every branch and leave this fragment empty; 105 gives "
            ' and d.BranchCode = 105". Later filters are appended to this string so that they
            ' share its place in the WHERE clause.
            If IsNothing(pBrCode) OrElse pBrCode = 0 OrElse pBrCode = 9999 Then
                mBrCodeCondition = ""
            Else
                mBrCodeCondition = " and d.BranchCode = " & pBrCode
            End If

            If pCurrencyCode = "" Then
                mCurrencyCondition = ""
            Else
                ' The code is upper-cased and its single quotes are doubled before it is embedded.
                ' For example, "inr" becomes " and UPPER(t.currencycode) = 'INR' ".
                mCurrencyCondition = " and UPPER(t.currencycode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If

            ' Setting both blnOnlySystemGen and blnExcludeSysGen appends two conditions that
            ' cannot both hold, so the report comes back empty.
            If blnOnlySystemGen = True Then
                mBrCodeCondition = mBrCodeCondition & " and d.systemgenerated = 1 "
            End If

            If blnExcludeSysGen = True Then
                mBrCodeCondition = mBrCodeCondition & " and (d.systemgenerated = 0 or d.systemgenerated is null) "
            End If


            Dim newTrnTable As String
            'For history transactions fetch
            If pDate <> pdate1 Then
                newTrnTable = GetTrnMonthTableName(pDate, True)

                If Trim(newTrnTable) = "" Then
                    newTrnTable = "MonthlyTransactions"
                End If

            Else
                newTrnTable = "DailyTransactions"
            End If

            ' Eight hex characters of a new GUID plus a time stamp make the work-table name
            ' distinct per call, so reports running at the same time do not share a table. On SQL
            ' Server the "#" prefix makes it a session-local temporary table; other databases get
            ' an ordinary table that Finally drops.
            Dim mGuid As Guid = Guid.NewGuid()
            Dim mtmpStr As String = mGuid.ToString.Replace("-", "").Substring(0, 8)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                newIOBTable = "#tmpSupple" & Now.ToString("ddMMyyyyhhmmssff") & mtmpStr
            Else
                newIOBTable = "tmpSupple" & mtmpStr & Now.ToString("hhmmssff")
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then


                ' Oracle builds the work table with CREATE TABLE AS SELECT, using the
                ' DailyTransactions column list and filtering only on the date. Branch and auto
                ' filtering happen later in the report query.
                Me.ExecuteQuery("Create Table " & newIOBTable & " as Select " & GetFieldNames("DailyTransactions") & " From " & newTrnTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "'", True, 180)

                ' The first update groups clearing slips by batch, account and date. It writes
                ' each group's total into the work-table row whose auto equals the group's highest
                ' dailyauto, and blanks that row's particulars, cheque number and cheque date. The
                ' outer "d.auto in" filter matters: an Oracle correlated SET with no matching row
                ' would set those columns to null on every other row.
                If mIsNewIOBClearing = 1 Then
                    'For New IOB function to get the latest or last instrument details of inward clearing
                    sRQ = "Update " & newIOBTable & " d set (amount,particulars,chequenumber,chequedate)= (Select csSum.ClgBal,null,null,null" _
                    & " from (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto," _
                    & "Sum(c.Amount) as ClgBal from clearingslipbooking c," & newIOBTable & " d2 where  c.acno=d2.acno and c.Dailytrndate = d2.Trndate" _
                    & " And c.dailyauto = d2.auto and c.branchcode=d2.branchcode  group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum" _
                    & " where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto)" _
                    & " where d.auto in " _
                    & " (Select d1.auto from " & newIOBTable & " d1, (select c.acno, c.Dailytrndate," _
                    & " max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal" _
                    & " from clearingslipbooking c," & newIOBTable & " d2 where  c.acno=d2.acno" _
                    & " and c.Dailytrndate = d2.Trndate And c.dailyauto = d2.auto and c.branchcode=d2.branchcode " _
                    & " group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum where csSum.acno=d1.acno" _
                    & " and csSum.Dailytrndate = d1.Trndate And csSum.dailyauto = d1.auto) "
                    Me.ExecuteQuery(sRQ, True, 180)

                    'Clearing entries bounced on a future date have auto instead of dailyauto in branchglpl, which creates issues in the clearing closing process
                    sRQ = "Update " & newIOBTable & " d set d.status=(select 1 from clearingslipbooking cs " _
                    & " where d.auto = cs.dailyauto and cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode  " _
                    & " and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate" _
                    & " and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto))  where d.auto in  " _
                    & " (select d1.auto  " _
                    & " from " & newIOBTable & "  d1, clearingslipbooking cs  " _
                    & " where d1.auto = cs.dailyauto and cs.acno = d1.acno and cs.dailytrndate = d1.trndate and cs.branchcode=d1.branchcode  " _
                    & " and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate" _
                    & " and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto)) "
                    ' Slip rows that are not the highest dailyauto of their batch get status 1,
                    ' and the report keeps only status 0 or null. Example: slips with dailyauto
                    ' 101, 102 and 103 for 500, 300 and 200 leave a single row, 103, carrying
                    ' 1000.
                    Me.ExecuteQuery(sRQ, True, 180)
                End If

            Else

                'Do not change. Build on the clearingslipbooking==> branchglpl mechanism. 
                'If IOB clearing takes place from clearing closing this is not at all necessary

                'Condition for EODStrtEnd.frmEODAlwaysAll and Only On Branch Report 
                If pBrCode <> 0 And pBrCode <> 9999 Then
                    ' For one branch, rows whose branchcode or transactioncode equals the branch
                    ' are copied, so inter-branch entries that touch the branch from either side
                    ' are included. SELECT INTO creates the # table, and auto > 0 skips
                    ' non-positive autos.
                    sRQ = "Select " & GetFieldNames("DailyTransactions") & " Into " & newIOBTable & " From " & newTrnTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and (branchcode = " & pBrCode & " or transactioncode = " & pBrCode & " ) and auto > 0"
                    Me.ExecuteQuery(sRQ, False, 180)
                Else
                    'Condition for Branch Report Date Wise for All Branch Code 
                    Me.ExecuteQuery("Select " & GetFieldNames("DailyTransactions") & " Into " & newIOBTable & " From " & newTrnTable & " where trndate='" & GetDateStringForSQL(pDate, False) & "' and auto > 0", False, 180)
                End If
                ' The primary key requires Auto, TrnDate and BranchCode to be unique within the
                ' copied rows. If duplicates exist this statement fails, and the exception is
                ' rethrown through the Catch block.
                Me.ExecuteQuery(" alter table " & newIOBTable & " add constraint PK_" & newIOBTable & " primary key(Auto, TrnDate, BranchCode)", False, 180)
                ' These indexes cover the columns that the report's WHERE clause, joins and
                ' correlated subqueries filter and join on within the work table.
                Me.ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & newIOBTable & "_Main ON " & newIOBTable & "(VoucherTakenFrom ASC,Authorised ASC,CrDr ASC,Type ASC,AcType ASC,BranchCode ASC,TrnDate ASC,Amount ASC,Auto ASC,Acno ASC,DepositNumber ASC,Operator ASC,Supervisor ASC) INCLUDE ( Particulars,ChequeNumber) ", False, 180)
                Me.ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & newIOBTable & "_Sub ON " & newIOBTable & " (BranchCode ASC,AcType ASC,TrnDate ASC," & vbTab & "Type ASC,Auto ASC,Amount ASC,Acno ASC,VoucherTakenFrom ASC,Authorised ASC,CrDr ASC,DepositNumber ASC,Operator ASC,Supervisor ASC) INCLUDE ( Particulars,ChequeNumber) ", False, 180)
                Me.ExecuteQuery(" CREATE NONCLUSTERED INDEX ix_" & newIOBTable & "_tmpIx ON " & newIOBTable & " (Auto asc,Acno asc,TrnDate asc,BranchCode asc) ", False, 180)

                ' This is the same batch consolidation as the Oracle branch, written as T-SQL
                ' UPDATE…FROM joins. A join-based update touches only matched rows, so no outer IN
                ' filter is needed.
                If (mIsNewIOBClearing = 1) Then
                    sRQ = "Update d set d.amount=csSum.ClgBal, particulars=null,chequenumber=null,chequedate=null " _
                    & " from " & newIOBTable & " d, (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal" _
                    & " from clearingslipbooking c," & newIOBTable & " d2 where   c.acno=d2.acno and c.Dailytrndate = d2.Trndate" _
                    & " And c.dailyauto = d2.auto and c.branchcode=d2.branchcode  group by c.BatchAuto,c.Acno,c.Dailytrndate) csSum " _
                    & " where csSum.acno=d.acno and csSum.Dailytrndate = d.Trndate And csSum.dailyauto = d.auto and d.auto > 0 "
                    ' This sets each batch's last slip row to the batch total and clears its
                    ' cheque details; the next statement then hides the batch's other slip rows.
                    Me.ExecuteQuery(sRQ, False, 180)
                    'Clearing entries bounced on a future date have auto instead of dailyauto in branchglpl, which creates issues in clearing closing
                    sRQ = "Update d set d.status=1 from " & newIOBTable & " d, clearingslipbooking cs  " _
                    & " where d.auto = cs.dailyauto and cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode " _
                    & " and cs.dailyauto not in (select MAX(cs1.dailyauto) from clearingslipbooking cs1 where cs.DailyTrnDate=cs1.DailyTrnDate" _
                    & " and cs.BranchCode=cs1.BranchCode and cs.BatchAuto=cs1.BatchAuto) and d.auto > 0 "
                    Me.ExecuteQuery(sRQ, False, 180)
                End If
            End If

            ' The crdr codes split into credits 1 to 3 and debits 4 to 6, as the DCash…CTrn
            ' columns below show. Each fragment ends with "and" because the next piece of the
            ' query begins directly with the TrnDate condition.
            If pCrDr = Enums.EnumClass.eSupplimentryOpt.DebitSupplimentry Then
                mCrDrCondition = " and d.crdr between 4 and 6 and"
            ElseIf pCrDr = Enums.EnumClass.eSupplimentryOpt.CreditSupplimentry Then
                mCrDrCondition = " and d.crdr between 1 and 3 and"
            Else
                mCrDrCondition = " and "
            End If
            Dim mTransaction As String = String.Empty
            ' Type 1, and any value without a Case here, adds no account-type restriction. Type 4
            ' keeps only vouchers whose VoucherTakenFrom is 402.
            Select Case trnasctionType
                Case 1
                    mTransaction = "" 'It will get ALL Account Types

                Case 2
                    mTransaction = " and T.isborrowertype=1"

                Case 3
                    mTransaction = " and (T.isborrowertype=1 or d.AcType=T.borroweractype)"
                Case 4
                    mTransaction = " and D.VoucherTakenFrom = " & 402

            End Select
            ' With mGenVoucher = 1, only types below 26 remain. mGenIntVoucher removes types 21
            ' and 26, which are also among the types the interest-voucher subqueries count.
            If mGenVoucher = 1 Then
                mVchCondition = " and d.Type < 26 "
            Else
                mVchCondition = " "
            End If

            If mGenIntVoucher = 1 Then
                mVchCondition = mVchCondition & " and d.Type not in (21,26) "
            End If
            If pNoCHGVouchers Then
                mVchCondition = mVchCondition & " and d.vouchertakenfrom <> 1039 "
            End If
            If pNoATMVouchers Then
                mVchCondition = mVchCondition & " and d.vouchertakenfrom <> 1008 "
            End If
            ' Requiring branchcode to equal transactioncode drops rows in which the two branches
            ' differ.
            If pNoInterBrVouchers Then
                mVchCondition = mVchCondition & " and d.Branchcode = d.transactioncode "
            End If

            Dim pSql As String
            ' In the Oracle query, name, receipt number, interest rate and operator codes come
            ' from scalar subqueries, and the last two apply only to basetype 6. The six D/C
            ' columns put the amount under exactly one crdr heading. The eight subqueries count
            ' and total system vouchers (vouchertakenfrom 999, authorised, status 0, AcType > 2)
            ' for types 3, 21 and 26, and separately type 15, each split into credit and debit.
            ' Those totals repeat on every row of the same account type and currency. ClearBalance
            ' comes from accountmaster through an outer join.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                'FOR ORACLE
                pSql = "Select distinct UPPER(T.CurrencyCode) CurrencyCode, d.auto,d.acno,d.acno as acn,d.AcType as AccountType," _
                & "(select name from Accounts A Where A.acno = d.acno) Name ," _
                & " case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) Else '' end as receiptnumber," _
                & " case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber) end as InterestRate," _
                & "T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber," _
                & " (select alphacode from users where code = d.operator) as Opr, (select alphacode from users where code = d.supervisor) as SPR," _
                & " case when crdr=4 then amount else 0 end DCash," _
                & " case when crdr=5 then amount else 0 end DClg," _
                & "case when crdr=6 then amount else 0 end DTrn," _
                & " case when crdr=1 then amount else 0 end CCash," _
                & "case when crdr=2 then amount else 0 end CClg," _
                & " case when crdr=3 then amount else 0 end CTrn,d.depositnumber,t.basetype,d.vouchertakenfrom," _
                & "(Select nvl(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3" _
                & " or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," _
                & "(Select nvl(sum(amount),0) from " & newIOBTable & " dt,Accounts A" _
                & " Where dt.acno=a.acno and dt.actype=a.actype and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21" _
                & " or dt.type=26) and dt.authorised=1 and dt.AcType>2) as crinttot," _
                & "(Select nvl(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21" _
                & " or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drintvch," _
                & "(Select nvl(sum(amount),0)  from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and (dt.type=3 or dt.type=21" _
                & " or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drinttot," _
                & "(Select nvl(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as CrChgvch," _
                & "(Select nvl(sum(amount),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as crchgtot," _
                & "(Select nvl(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as drchgvch," _
                & "(Select nvl(sum(amount),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and UPPER(a.currencycode)=UPPER(am.currencycode) and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and nvl(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as drchgtot,d.Particulars  ,ACM.ClearBalance" _
                & " From " & newIOBTable & " D,AccountType T,Accounts AM left outer join accountmaster ACM on AM.acno = ACM.Acno," _
                & "TransactionType Tr Where D.Acno=AM.Acno" _
                & " And T.Code=AM.Actype And D.AcType=AM.AcType And UPPER(AM.CurrencyCode)=UPPER(T.CurrencyCode) And d.AcType=t.code And d.Type=Tr.Code and" _
                & " d.amount<>0 and nvl(d.Status,0)=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) and d.authorised=1 " & mBrCodeCondition _
                & mCurrencyCondition & mAcTypeCondition _
                & mCrDrCondition & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " & mVchCondition & mTransaction _
                & "  order by  t.basetype,d.AcType,CurrencyCode,d.acno,d.auto"

            Else
                ' The SQL Server query has the same columns, plus auto > 0, and compares currency
                ' codes without UPPER. ClearBalance depends on the date. On the working date it is
                ' taken from branchglpl for basetype 1, or from accountmaster otherwise. For an
                ' earlier date it is the latest Balances row on or before trndate, then the
                ' earliest row after it, then the current figure. Example: balances on the 3rd and
                ' 10th with a report on the 5th give the 3rd's closing.
                pSql = "Select distinct T.CurrencyCode, d.auto,d.acno,d.acno as acn,d.AcType as AccountType, am.Name" _
                & " , case when t.basetype=6 then (select receiptnumber from depositmaster dm where dm.acno = d.acno and dm.depositnumber = d.depositnumber)" _
                & " Else '' end as receiptnumber, case when t.basetype=6 then (select InterestRate from depositmaster dm where dm.acno = d.acno" _
                & " and dm.depositnumber = d.depositnumber) end as InterestRate ,T.alphacode,T.accountname,d.crdr,d.Amount,d.ChequeNumber," _
                & " (select alphacode from users where code = d.operator) as Opr, (select alphacode from users where code = d.supervisor) as SPR," _
                & " DCash=case when crdr=4 then amount else 0 end, DClg=case when crdr=5 then amount else 0 end," _
                & "DTrn=case when crdr=6 then amount else 0 end, CCash=case when crdr=1 then amount else 0 end," _
                & "CClg=case when crdr=2 then amount else 0 end, CTrn=case when crdr=3 then amount else 0 end,d.depositnumber,t.basetype,d.vouchertakenfrom," _
                & "(Select isnull(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno" _
                & " and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0" _
                & " and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as Crintvch," _
                & "(Select isnull(sum(amount),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno" _
                & " and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0" _
                & " and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as crinttot," _
                & "(Select isnull(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno" _
                & " and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0" _
                & " and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drintvch," _
                & "(Select isnull(sum(amount),0)  from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno" _
                & " and dt.actype=a.actype and a.currencycode=am.currencycode and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0" _
                & " and (dt.type=3 or dt.type=21 or dt.type=26) and dt.authorised=1 and dt.AcType>2) as drinttot," _
                & "(Select isnull(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and a.currencycode=am.currencycode and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as CrChgvch," _
                & "(Select isnull(sum(amount),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and a.currencycode=am.currencycode and dt.crdr<4 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as crchgtot," _
                & "(Select isnull(count(*),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and a.currencycode=am.currencycode and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as drchgvch," _
                & "(Select isnull(sum(amount),0) from " & newIOBTable & " dt,Accounts A Where dt.acno=a.acno and dt.actype=a.actype" _
                & " and a.currencycode=am.currencycode and dt.crdr>3 And Dt.AcType=d.AcType and dt.vouchertakenfrom=999 and IsNull(dt.Status,0)=0 and dt.type=15" _
                & " and dt.authorised=1 and dt.AcType>2) as drchgtot,d.Particulars " _
                & IIf(pDate = pdate1, " ,case am.basetype when 1 then (select closingbalance from branchglpl where acno=d.acno and branchcode=d.branchcode)" _
                                    & " else (select clearbalance from accountmaster where acno=d.acno) end", _
                " ,case am.basetype when 1" _
                & " then isnull((Select top 1 closingbalance from Balances" _
                & " where acno=d.acno and trndate<=d.trndate order by trndate desc)," _
                & "isnull((Select top 1 closingbalance from Balances" _
                & " where acno=d.acno and trndate>d.trndate order by trndate),(select closingbalance from branchglpl where acno=d.acno and branchcode=d.branchcode))) " _
                & "else isnull((Select top 1 closingbalance from Balances" _
                & " where acno=d.acno and trndate<=d.trndate order by trndate desc)," _
                & "isnull((Select top 1 closingbalance from Balances " _
                & "where acno=d.acno and trndate>d.trndate order by trndate),(select clearbalance from accountmaster where acno=d.acno))) end ") _
                & " As ClearBalance From " & newIOBTable & " D,AccountType T,Accounts AM," _
                & "TransactionType Tr " _
                & "Where D.Acno=AM.Acno" _
                & " And T.Code=AM.Actype And D.AcType=AM.AcType And AM.CurrencyCode=T.CurrencyCode And d.AcType=t.code And d.Type=Tr.Code and" _
                & " d.amount<>0 and IsNull(d.Status,0)=0 and ((t.basetype<6 and d.type between 1 and 25) or (t.basetype=6 and d.type between 1 and 26)) and d.authorised=1 " _
                & mBrCodeCondition & mCurrencyCondition & mAcTypeCondition _
                & mCrDrCondition & " d.TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                & mVchCondition & mTransaction & " and d.auto  > 0 order by  t.basetype,d.AcType,T.CurrencyCode,d.acno,d.auto "

            End If
            ' Executes the assembled query and returns its rows under this object's TableName.
            pTable = (OpenDataTable(pSql, TableName, True))
            Return pTable
        Catch ex As Exception
            ' Any failure, including a failure to create the work table, is wrapped and rethrown
            ' under the name GetSuppleRS.
            Throw LANVOVEXError(ex, "GetSuppleRS", gModuleName, True)
        Finally
            ' Return has already evaluated pTable, so clearing the local here does not affect the
            ' table handed to the caller. The cleanup below runs on both success and failure.
            ' Non-SQL Server databases drop the ordinary work table. On SQL Server the # table
            ' belongs to the connection's session, so the connection is closed instead.
            If Not pTable Is Nothing Then pTable = Nothing
            If DBType <> Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                Me.DropTableExist(newIOBTable, True)
            Else
                Me.cnClose()
            End If
        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Lists deposits of one branch opened on pDate where the deposit is not status 9 and the
    ''' scheme nature is 'F'. The matching credit row (crdr &lt; 4, type &lt; 26, same amount,
    ''' trndate equal to the deposit or dateofdeposit date) must have a non-zero reject code or
    ''' status 1.
    ''' </summary>
    Public Function GetInvalidOpenedDeposits(ByVal lgBranchId As Integer, ByVal pDate As Date) As DataTable
        Dim sRQ As String
        Try
            ' An unset Date equals Nothing, so passing it makes the query use the branch's working
            ' date.
            If pDate = Nothing Then pDate = GetWorkingDate(lgBranchId)
            sRQ = " select d.Acno,D.Depositnumber,t.amount from dailytransactions t,depositmaster d," _
            & " accounttype at  where t.acno=d.acno and (t.depositnumber = d.depositnumber ) " _
            & " and d.status <> 9 and  (" & GetIsNullForSQL() & "(t.rejectcode ,0) <> 0 " _
            & " or t.status = 1)  and ( t.trndate =d.depositdate or  t.trndate =d.dateofdeposit)" _
            & " and t.trndate = '" & GetDateStringForSQL(pDate, False) & "' and d.branchcode = " & lgBranchId _
            & " and t.amount = d.depositamount and t.crdr < 4  and d.scheme=at.code and at.SchemeNature='F' and t.type<26"
            ' An empty table name is passed, and any exception is wrapped and rethrown under this
            ' method's name.
            Return OpenDataTable(sRQ, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidOpenedDeposits", gModuleName, True)
        End Try
    End Function

End Class
