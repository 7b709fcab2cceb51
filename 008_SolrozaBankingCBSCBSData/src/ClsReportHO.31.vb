' Builds the transaction report data behind GetLCTRRepDataGB by staging the selected month's
' transactions in scratch tables and then joining them to account and customer details. The single
' function builds SQL fragments for currency, exclusions, direction and transaction type, copies
' the matching transactions into a temporary table, and keeps only the rows at or above the amount
' threshold, or below it. The function then reads the enriched rows back as a DataTable. A second
' scratch table of batch numbers lets transfer legs be classed as cash when their batch also holds
' a cash leg. Both scratch tables are dropped in the Finally block, so they exist only for the
' length of one call.
Imports System.Data.OracleClient
Imports System.IO
Imports System.math
Imports System.Configuration


Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Imports C1.C1Excel.C1XLBook
Imports C1.C1Excel
Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' CRDR picks the side: 1 gives deposits only, 2 gives withdrawals only, and any other value
    ''' gives both joined by a Union, after 4, 5 and 6 are remapped below. TrnType 1 to 4 chooses
    ''' cash, clearing, transfer or all. rdbBelow keeps amounts under dblAmt instead of at or above
    ''' it. rptsel 1 applies no voucher-source filter.
    ''' </summary>
    Public Function GetLCTRRepDataGB(ByVal rptsel As Integer, ByVal FDate As Date, ByVal TDate As Date, ByVal dblAmt As Double, ByVal FAcNo As Double, ByVal TAcNo As Double, ByVal CRDR As Integer, ByVal TrnType As Integer, ByVal Curr As String, ByVal mBranchCode As Long, ByVal workingdate As Date, ByVal pCustType As Integer, ByVal rdbBelow As Boolean) As DataTable
        Dim Sql As String = ""
        Dim trnsql As String = ""
        Dim AcNoNotSql As String = ""
        Dim pTrnTable As String = ""
        Dim dtTts As DataTable
        Dim dt, dtRes As DataTable
        Dim dtResult As DataTable
        Dim TrnMonthTable As String
        Dim CrSql, DrSql, CrDrSql, CurrSql, BrnrptSql, TrnTypeSql As String
        Dim PCrSql, PDrSql As String
        Dim IntoSql, CreateTableSql As String
        IntoSql = ""
        CreateTableSql = ""
        CurrSql = ""
        BrnrptSql = ""
        TrnTypeSql = ""
        PDrSql = ""
        CrDrSql = ""
        PCrSql = ""
        DrSql = ""
        CrSql = ""
        dtRes = New DataTable
        Dim tmpTDBatchTable As String = ""
        Try
            Dim dctEmpRow As DataColumn
            ' Transactions are read only from the month table that GetTrnMonthTableName gives for
            ' FDate. TDate only narrows the trndate range within that table.
            TrnMonthTable = GetTrnMonthTableName(FDate, True)
            ' The value "ALL" skips the currency filter. Any other value is upper-cased and has
            ' its quotes doubled before it is embedded, so a code such as O'X becomes 'O''X'.
            If Curr.ToUpper <> "ALL" Then
                CurrSql = " and UPPER(A.Currencycode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
            End If
            ' CurrSql holds every filter shared by both sides. It leaves out account types 1 and
            ' 2, journal-voucher credits, and any account listed as a teller GL account.
            CurrSql = CurrSql & " and t.actype <> 1 and t.actype <> 2 and t.vouchertype <> " & VoucherTypesEnum.JournalVoucherCredit & " "
            CurrSql = CurrSql & " and t.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno is not null) "

            ' Only a bank-nature installation also leaves out transfer accounting entries and the
            ' accounts listed in LCTRExcludeAcNo.
            If getBankNature() = BankNatureEnum.Bank Then
                CurrSql = CurrSql & " and t.vouchertakenfrom <> " & VoucherTakenFromEnum.TransferAccountingEntry & " "
                CurrSql = CurrSql & " and t.AcNo not in (select AcNo from LCTRExcludeAcNo where AcNo is not null) "
            End If

            ' The name joins the 12-hour time down to hundredths of a second with a random 0–999.
            ' For example, 02:15:07.43 with a Rnd of 0.5 gives tmpTDBatch02150743500, so
            ' concurrent runs rarely share a name.
            tmpTDBatchTable = "tmpTDBatch" & Now.ToString("hhmmssff") & Int(Rnd() * 1000)

            ' The table records each batch and date that contains a cash leg (CrDr 1 or 4). It is
            ' grouped so that each combination appears once. Oracle needs CREATE TABLE AS, while
            ' the other database type uses SELECT INTO.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery("create table " & tmpTDBatchTable & " as select TDBatchNumber,trndate,crdr from " & TrnMonthTable & " t1 where t1.CrDr in (1,4) group by TDBatchNumber,trndate,crdr", True, 180)
            Else
                ExecuteQuery("select TDBatchNumber,trndate,crdr into " & tmpTDBatchTable & " from " & TrnMonthTable & " t1 where t1.CrDr in (1,4) group by TDBatchNumber,trndate,crdr", True, 180)
            End If

            ' This index serves the correlated subqueries below, which look up TDBatchNumber,
            ' trndate and crdr for every transaction row.
            ExecuteQuery("Create Index ix_" & tmpTDBatchTable & " on " & tmpTDBatchTable & " (TDBatchNumber,trndate,crdr)", True, 180)

            ' Options 4 to 6 narrow the side to cheque withdrawals, transfer credits or transfer
            ' debits. They then reset CRDR to 2 or 1, so the query below builds only one side.
            Select Case CRDR
                Case 4
                    CurrSql = CurrSql & " and t.ChequeNumber > 0"
                    CRDR = 2
                Case 5
                    CurrSql = CurrSql & " and t.VoucherType = " & VoucherTypesEnum.TransferCredit
                    CRDR = 2
                Case 6
                    CurrSql = CurrSql & " and t.VoucherType = " & VoucherTypesEnum.TransferDebit
                    CRDR = 1
            End Select

            ' Any rptsel other than 1 restricts rows to voucher source 401. The trailing "and"
            ' joins this text to the account-range condition that follows it in the WHERE clause.
            If rptsel = 1 Then
                BrnrptSql = " "
            Else
                BrnrptSql = " t.Vouchertakenfrom = 401 and "
            End If
            ' Naming note: CrDrSql, DrSql and TrnTypeSql describe the deposit side (crdr 1–3),
            ' while PCrSql, CrSql and PDrSql describe the withdrawal side (crdr 4–6).
            If TrnType = 1 Then
                CrDrSql = "1 as CrDr"
                PCrSql = "4 as CrDr"
                ' Cash covers plain cash rows plus transfer rows (3 or 6) whose batch on the same
                ' date also holds a cash leg of the same direction. For example, a crdr 3 row in
                ' batch 55 counts as cash if batch 55 that day has a crdr 1 row.
                TrnTypeSql = " and ( t.crdr=1 or (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 )))   "
                PDrSql = " and ( t.crdr=4 or (t.crdr=6 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 4 )))   "
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    DrSql = "cast('Cash Deposits' as nvarchar2(2000)) as Particulars"
                    CrSql = "cast('Cash Withdrawals' as nvarchar2(2000)) as Particulars"
                Else
                    DrSql = "'Cash Deposits' as Particulars"
                    CrSql = "'Cash Withdrawals' as Particulars"
                End If

            ElseIf TrnType = 2 Then
                ' Clearing is a direct crdr match (2 or 5) and needs no batch lookup.
                CrDrSql = "2 as CrDr"
                PCrSql = "5 as CrDr"
                TrnTypeSql = " and t.crdr = 2 "
                PDrSql = " and t.crdr = 5 "
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    DrSql = "cast('Clearing Deposits' as nvarchar2(2000)) as Particulars"
                    CrSql = "cast('Clearing Withdrawals' as nvarchar2(2000)) as Particulars"
                Else
                    DrSql = "'Clearing Deposits' as Particulars"
                    CrSql = "'Clearing Withdrawals' as Particulars"
                End If
            ElseIf TrnType = 3 Then
                CrDrSql = "3 as CrDr"
                PCrSql = "6 as CrDr"

                ' Transfers are the complement of the cash case. They are crdr 3 or 6 rows whose
                ' batch on that date holds no cash leg in either direction.
                TrnTypeSql = " and  t.crdr = 3 and t.tdbatchnumber not in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr in (1,4) )"
                PDrSql = " and  t.crdr = 6 and t.tdbatchnumber not in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr in (1,4) )"

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    DrSql = "cast('Transfer Deposits' as nvarchar2(2000)) as Particulars"
                    CrSql = "cast('Transfer Withdrawals' as nvarchar2(2000)) as Particulars"
                Else
                    DrSql = "'Transfer Deposits' as Particulars"
                    CrSql = "'Transfer Withdrawals' as Particulars"
                End If
            ElseIf TrnType = 4 Then

                ' With rdbBelow, every deposit is labelled 1 and every withdrawal 4, so each side
                ' can be handled as one group regardless of channel.
                If rdbBelow = True Then
                    CrDrSql = "1 as CrDr"
                    PCrSql = "4 as CrDr"
                Else
                    ' Otherwise each row keeps its own code, except that a transfer deposit inside
                    ' a batch with a cash deposit is relabelled 1, matching the cash rule used by
                    ' TrnType 1.
                    CrDrSql = "case " & _
                         "when t.crdr=1 then 1 " & _
                         " when t.crdr=2 then 2 " & _
                         " when (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 )) then 1  Else 3  end as CrDr"
                    PCrSql = "case " & _
                         "when t.crdr=4 then 4 " & _
                         " when t.crdr=5 then 5 " & _
                         " when (t.crdr=6 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 4 )) then 4  Else 6  end as CrDr"
                End If

                ' For "all", the side filters split only on crdr below 4 versus above 3. The CASE
                ' expressions above then decide the code and label of each row.
                TrnTypeSql = " and  t.crdr < 4 "
                PDrSql = " and  t.crdr > 3 "

                If rdbBelow = True Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        DrSql = "cast('All Deposits' as nvarchar2(2000)) as Particulars"
                        CrSql = "cast('All Withdrawals' as nvarchar2(2000)) as Particulars"
                    Else
                        DrSql = "'All Deposits' as Particulars"
                        CrSql = "'All Withdrawals' as Particulars"
                    End If
                Else
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' On Oracle, every branch is cast to nvarchar2(2000). This gives the
                        ' Particulars column of the created table a fixed text type rather than
                        ' one taken from a literal's length.
                        DrSql = "case " & _
                                "when t.crdr=1 then cast('Cash Deposits' as nvarchar2(2000)) " & _
                                " when t.crdr=2 then cast('Clearing Deposits' as nvarchar2(2000)) " & _
                                " when (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 )) then cast('Cash Deposits' as nvarchar2(2000))  " & _
                                " Else cast('Transfer Deposits' as nvarchar2(2000)) " & _
                                " end" & _
                                " as Particulars"
                        CrSql = "case " & _
                                "when t.crdr=4 then cast('Cash Withdrawals' as nvarchar2(2000)) " & _
                                " when t.crdr=5 then cast('Clearing Withdrawals' as nvarchar2(2000)) " & _
                                " when (t.crdr=6 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 4 )) then cast('Cash Withdrawals' as nvarchar2(2000))  " & _
                                " Else cast('Transfer Withdrawals' as nvarchar2(2000)) " & _
                                " end" & _
                                " as Particulars"
                    Else
                        DrSql = "case " & _
                                        "when t.crdr=1 then 'Cash Deposits' " & _
                                        " when t.crdr=2 then 'Clearing Deposits' " & _
                                        " when (t.crdr=3 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 1 )) then 'Cash Deposits' " & _
                                        " Else 'Transfer Deposits' " & _
                                        " end" & _
                                        " as Particulars"
                        CrSql = "case " & _
                                "when t.crdr=4 then 'Cash Withdrawals' " & _
                                " when t.crdr=5 then 'Clearing Withdrawals' " & _
                                " when (t.crdr=6 and t.tdbatchnumber in (select t1.TDBatchNumber from " & tmpTDBatchTable & " t1 where t.TDBatchNumber=t1.TDBatchNumber and t.trndate=t1.trndate and t1.CrDr = 4 )) then 'Cash Withdrawals' " & _
                                " Else 'Transfer Withdrawals' " & _
                                " end" & _
                                " as Particulars"
                    End If

                End If

            End If

            Randomize()
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The transaction scratch table uses the same name scheme. On Oracle, any existing
                ' table of that name is dropped first because CREATE TABLE AS fails on an existing
                ' name.
                pTrnTable = "tmptrans" & Now.ToString("hhmmssff") & Int(Rnd() * 1000)
                CreateTableSql = " Create Table " & pTrnTable & " AS "
                DropTableExist(pTrnTable, True)
            Else
                pTrnTable = "tmptrans" & Now.ToString("hhmmssff") & Int(Rnd() * 1000)
                IntoSql = " Into " & pTrnTable & " "
            End If

            ' IntoSql sits between the select list and FROM, as SELECT INTO requires. It stays
            ' empty on Oracle, where CreateTableSql prefixes the statement instead.
            If CRDR = 1 Then
                trnsql = CreateTableSql & " Select 7 as rep, t.Acno,t.TrnDate," & CrDrSql & "," & DrSql & ", t.amount" _
                        & ",t.CurrencyCode as TrnCurrency" _
                        & " ,a.CurrencyCode as AcCurrency,t.operator,t.Supervisor,t.tdbatchnumber,t.auto,t.transactioncode  " _
                        & IntoSql _
                        & "  from accounts  a ," & TrnMonthTable _
                        & " t  where " & BrnrptSql & " t.acno between " & FAcNo & " and " & TAcNo & " and t.acno=a.acno and t.Status=0 and t.Authorised=1  and t.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "'  and t.type<26 " & CurrSql & TrnTypeSql

            ElseIf CRDR = 2 Then
                ' Only authorised rows with status 0, a type below 26 and an account inside
                ' FAcNo–TAcNo are taken. Rows are joined to accounts so that the account currency
                ' can be filtered.
                trnsql = CreateTableSql & " Select 7 as rep, t.Acno,t.TrnDate," & PCrSql & "," & CrSql & ", t.amount" _
                        & ",t.CurrencyCode as TrnCurrency" _
                        & ",a.CurrencyCode as AcCurrency,t.operator,t.Supervisor,t.tdbatchnumber,t.auto,t.transactioncode  " _
                        & IntoSql _
                        & "  from accounts  a ," & TrnMonthTable _
                        & " t  where " & BrnrptSql & " t.acno between " & FAcNo & " and " & TAcNo & " and t.acno=a.acno and t.Status=0 and t.Authorised=1  and t.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "'  and t.type<26 " & CurrSql & PDrSql

            Else
                ' In the two-sided case, INTO appears only in the first SELECT, which is where it
                ' must go for a Union. The Union also removes any row that is identical in every
                ' column.
                trnsql = CreateTableSql & " Select 7 as rep, t.Acno,t.TrnDate," & CrDrSql & "," & DrSql & ", t.amount" _
                                    & ",t.CurrencyCode as TrnCurrency" _
                                    & ",a.CurrencyCode as AcCurrency,t.operator,t.Supervisor,t.tdbatchnumber,t.auto,t.transactioncode  " _
                                    & IntoSql _
                                    & "  from accounts  a ," & TrnMonthTable _
                                    & " t  where " & BrnrptSql & " t.acno between " & FAcNo & " and " & TAcNo & " and t.acno=a.acno and t.Status=0 and t.Authorised=1  and t.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "'  and t.type<26 " & CurrSql & TrnTypeSql _
                                    & " Union " _
                                    & " Select 7 as rep, t.Acno,t.TrnDate," & PCrSql & "," & CrSql & ", t.amount" _
                                    & ",t.CurrencyCode as TrnCurrency" _
                                    & ",a.CurrencyCode as AcCurrency,t.operator,t.Supervisor,t.tdbatchnumber,t.auto,t.transactioncode  " _
                                    & "from accounts  a ," & TrnMonthTable _
                                    & " t  where " & BrnrptSql & " t.acno between " & FAcNo & " and " & TAcNo & " and t.acno=a.acno and t.Status=0 and t.Authorised=1  and t.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "'  and t.type<26 " & CurrSql & PDrSql

            End If
            ' A 180-second timeout applies here, as it does to every statement this function runs.
            ExecuteQuery(trnsql, True, 180)

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' These columns are added after creation because neither CREATE TABLE AS nor
                ' SELECT INTO can declare extra empty columns. Oracle uses numeric types where the
                ' other database uses money and tinyint.
                ExecuteQuery("alter table " & pTrnTable & " add AFNamt Numeric(19,4) ", True, 180)
                ExecuteQuery("alter table " & pTrnTable & " add USDamt Numeric(19,4) ", True, 180)
                ExecuteQuery("alter table " & pTrnTable & " add isUsed Numeric(3) ", True, 180)
            Else
                ExecuteQuery("alter table " & pTrnTable & " add AFNamt money ", True, 180)
                ExecuteQuery("alter table " & pTrnTable & " add USDamt money ", True, 180)
                ExecuteQuery("alter table " & pTrnTable & " add isUsed tinyint ", True, 180)
            End If
            ' USDamt is a plain copy of amount, with no rate applied, so the threshold below is
            ' compared against the transaction amount itself.
            ExecuteQuery("update " & pTrnTable & " set USDamt=amount", True, 180)

            ' The threshold is inclusive at the top. With dblAmt = 1000000, an amount of 1000000
            ' is kept by the normal mode and deleted by the below mode, while 999999.99 goes the
            ' other way.
            If rdbBelow = True Then

                ExecuteQuery("Delete From " & pTrnTable & " where USDamt >= " & dblAmt, True, 180)

                ' dtTts lists every distinct transaction date in the month table, not only those
                ' inside FDate–TDate. It is passed unchanged to both GetTotals calls.
                dtTts = OpenDataTable("Select distinct trndate From " & TrnMonthTable, "", True)

                ' dtRes copies the column names and types of the staged table, so that its rows
                ' can later be written back into that same table.
                dt = OpenDataTable("Select * From " & pTrnTable & " where crdr < 4", "", True)
                For Each dctEmpRow In dt.Columns
                    dtRes.Columns.Add(New DataColumn(dctEmpRow.ColumnName, dctEmpRow.DataType))
                Next


                ' The deposit rows are handed over first, and then the withdrawal rows, with dtRes
                ' shared by both calls.
                GetTotals(dtRes, dtTts, dt, dblAmt)
                dt = OpenDataTable("Select * From " & pTrnTable & " where crdr > 3", "", True)
                GetTotals(dtRes, dtTts, dt, dblAmt)


                ' The staged rows are cleared before dtRes is written back, so the table then
                ' holds exactly the rows that dtRes contains.
                ExecuteQuery("Truncate table " & pTrnTable, True, 180)

                ' UpdateDataTable is given the scratch table's name through TableName, which tells
                ' it where to write.
                dtRes.TableName = pTrnTable
                UpdateDataTable(dtRes)

            Else
                ' The normal mode keeps only rows at or above the threshold.
                ExecuteQuery("Delete From " & pTrnTable & " where USDamt < " & dblAmt, True, 180)

            End If
            ' Operator and supervisor codes, branch state, additional customer information and the
            ' English country row are outer joins, so missing entries leave nulls instead of
            ' dropping the transaction. The customer type description comes from a scalar
            ' subquery.
            Sql = " Select b.rep,a.Name, b.acno ,b.amount ,b.crdr,b.TrnDate as trandate, C.Pan as PAN, " _
                   & " C.ResAddress1,C.ResAddress2,C.ResAddress3, " _
                   & " (Select Description from Customertypecontrol where basetype = c.basetype and Customertype = c.customertype) as CustType, " _
                   & " c.BirthDate  , c.PassportNumber ,c.ResPhone1 ,C.ResPhone2 , a.CurrencyCode,  'TT' as Remitinformation," _
                   & "'TR1' as expcode,'TR4' expname,  B.Particulars," _
                   & "at.AccountName ,c.IdentityNo,c.basetype as custbasetype,c.OffPhone1,c.offPhone2,c.cellphone,c.rescity, " _
                   & " c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity, at.basetype as acbasetype, " _
                   & "c.fathername as fathername, c.citizenid, cai.PanNoChangeTinNo,c.registrationno,c.RegistrationAuthority" _
                   & ",co.ShortCode as CountryShortCode  " _
                   & ",b.TrnCurrency,u1.Alphacode Opr,u2.AlphaCode Spr,b.tdbatchnumber,b.auto,b.transactioncode,b.USDamt" _
                   & ",co.Descr as CountryName,br.state as statename " _
                   & " from Accounts a , " & pTrnTable & " b " _
                   & " left outer join users U1 on b.operator = U1.Code" _
                   & " left outer join users U2 on b.Supervisor = U2.Code " _
                   & " left outer join branchmaster br on b.transactioncode=br.code, Customer c" _
                   & " left outer join CustAdditionalInfo cai on c.Code=cai.Code left outer join country co on c.country=co.Code and UPPER(co.LangId)='EN-US' , Accounttype at " _
                   & " where a.acno = b.acno " _
                   & " and c.code = a.CustomerNumber " _
                   & " and a.Actype = at.Code" _
                   & " and a.currencycode = at.currencycode" _
                   & " and a.acno between " & FAcNo & " and " & TAcNo

            ' The currency and account-range checks are applied again here to the account table
            ' itself.
            If Curr.ToUpper <> "ALL" Then
                Sql = Sql & " and UPPER(a.CurrencyCode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
            End If

            ' Type 1 keeps customer base types 1, 2 and 5, while type 2 keeps base type 3. Both
            ' exclude account types whose subtypeind is 2, with a null subtypeind treated as 0.
            ' Any other pCustType value applies no customer filter.
            If pCustType = 1 Then
                Sql = Sql & " and c.basetype in (1,2,5) and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
            ElseIf pCustType = 2 Then
                Sql = Sql & " and c.basetype=3 and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
            End If

            ' When the app setting LCTRQUERY is 1, both SQL statements are appended between
            ' markers to LCTRQuery.txt in the application folder. The empty string appended before
            ' Val makes a missing setting read as 0.
            If Val(ConfigurationManager.AppSettings("LCTRQUERY") & "") = 1.0 Then
                File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbNewLine & "----Start")
                File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbNewLine & trnsql)
                File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbNewLine & "----" & vbNewLine & Sql)
                File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbNewLine & "----End")
            End If
            ' The result is built from the scratch table before Finally drops it. The returned
            ' table is not disposed, so it belongs to the caller.
            dtResult = OpenDataTable(Sql, "", True)

            Return dtResult

        Catch ex As Exception
            ' Any failure, including one in building the scratch tables, is wrapped with this
            ' function's name and the module name and then rethrown. The Finally block still runs.
            Throw LANVOVEXError(ex, "GetLCTRRepDataGB", g_modName, True)

        Finally
            ' Each name is set before its table is created, so a failure after naming still
            ' triggers a drop attempt for that table.
            If pTrnTable.Trim <> "" Then
                DropTableExist(pTrnTable, True)
            End If
            If tmpTDBatchTable.Trim <> "" Then
                DropTableExist(tmpTDBatchTable, True)
            End If

            ' Only the working tables are cleared and disposed here. dtResult is left intact
            ' because it is the value being returned.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If dtRes IsNot Nothing Then
                dtRes.Rows.Clear()
                dtRes.Clear()
                dtRes.Dispose()
                dtRes = Nothing
            End If
            If dtTts IsNot Nothing Then
                dtTts.Rows.Clear()

                dtTts.Clear()
                dtTts.Dispose()
                dtTts = Nothing
            End If
        End Try
    End Function
End Class
