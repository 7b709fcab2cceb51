' Builds account statement data and Crystal Reports documents for a banking back end that runs on
' SQL Server or Oracle, switching SQL dialect on DBType throughout. The statement builders
' concatenate SQL over dailytransactions when the date range reaches the working date and over
' monthlytransactions when it starts before it. Most of them stage the rows in a per-terminal
' temporary table and read it back in a fixed column order. The report methods then bind those
' DataTables, plus helper tables from GetChequeNumber, GetStopPayment and GetFDDetails, to a
' loaded layout and its subreports. Opening balances and credit and debit totals for the report's
' formula fields come from GetOpenBalCrDr, GetCreditTotal and GetDebitTotal. A staged table has to
' be read inside the call that built it, because Finally drops it (Oracle) or closes the
' connection (SQL Server).
Imports System.Data.OracleClient
Imports iCBSData.clsDataConnect
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Globalization
Imports Solroza.General
Public Class dPartyStatement
    Inherits Solroza.Banking.CBS.CBSData.clsCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each caught exception, so wrapped errors carry this
    ''' class's full name next to the method name given in each Catch.
    ''' </summary>
    Protected Const g_modName As String = "Solroza.Banking.CBS.CBSData.dPartyStatement"
    ''' <summary>
    ''' Report header text in the form "bank, branch, city, state". Only the constructors assign it,
    ''' so later changes through the four properties below do not rebuild it, and reports keep the
    ''' header from construction time.
    ''' </summary>
    Private gStrRepHeader As String
    Public SqP As New clsSqlParser
    ''' <summary>
    ''' Reads and writes gblBranchName, which is declared outside this class. The city, bank name
    ''' and state properties that follow use the same pattern with their own gbl fields.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            Return gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property
    Public Property gBranchCity() As String
        Get
            Return gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property
    Public Property gBankName() As String
        Get
            Return gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property
    Public Property gBranchState() As String
        Get
            Return gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property
    ''' <summary>
    ''' Default constructor. All four header parts come from a NewHeader built for product WT with
    ''' the application base directory: ClientName1 becomes the bank name, ClientName2 the branch
    ''' name, and State and City fill the rest.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SqP.RDBMSType = DBaseName
        Dim objClsNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.WT, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objClsNewHeader.ClientName1
        gBranchState = objClsNewHeader.State
        gBranchCity = objClsNewHeader.City
        gBranchName = objClsNewHeader.ClientName2
        ' Joins the four parts with comma and space. For example, bank B, branch R, city C and
        ' state S give "B, R, C, S". An empty part still leaves its separators in place.
        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objClsNewHeader = Nothing
    End Sub
    ''' <summary>
    ''' Branch-specific constructor. Only the bank name still comes from NewHeader. Branch, city and
    ''' state come from the arguments, so the same bank name can head reports for any branch the
    ''' caller names.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        MyBase.New()
        SqP.RDBMSType = DBaseName
        Dim objClsNewHeader As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.WT, AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objClsNewHeader.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objClsNewHeader = Nothing
    End Sub
    ''' <summary>
    ''' Returns statement rows for accounts pFromAc to pToAc between pFromDate and pToDate. With
    ''' pOnlyNillTrnAc it lists only accounts that have no balances row in the range, one "No
    ''' Transactions" row each. Otherwise it stages transaction rows in a temporary table named from
    ''' pTerminalId and pUserId and reads them back with a FromDate column and optional region
    ''' dates. pCloseInd 0 leaves out accounts with status 9. mGSCBCFA changes which monthly rows
    ''' count, and together with mWOZeroBal it also drops rows without a positive amount.
    ''' </summary>
    Public Function GetPartyStatementForDab(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date,
                                            ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date,
                                            ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean,
                                            ByVal pTerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pUserId As Integer = 0, Optional ByVal mGSCBCFA As Boolean = False, Optional ByVal mWOZeroBal As Boolean = False) As DataTable
        Dim strSql1, strPartyStmtTblName As String
        Dim strSqlUnion As String = ""
        Dim strSqlUL As String = ""
        Dim rsData As New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The # prefix makes this a SQL Server local temporary table, private to its
                ' session. Terminal and user ids are appended as digits with no separator;
                ' terminal 4 with user 17 gives #PartyStmtTempDAB1417.
                strPartyStmtTblName = "#PartyStmtTempDAB1" + CStr(pTerminalId) + CStr(pUserId)
            Else
                ' Oracle has no # temporary tables in this code, so a regular table is created
                ' with CREATE TABLE ... AS and removed again in Finally.
                strPartyStmtTblName = "PartyStmtTempDAB1" + CStr(pTerminalId) + CStr(pUserId)
            End If
            ' Removes any table of this name left by an earlier call. Both SELECT ... INTO and
            ' CREATE TABLE ... AS fail when the target table already exists.
            DropTableExist(strPartyStmtTblName, True)
            If pOnlyNillTrnAc Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Nil-transaction rows: every account in range with no balances row dated
                    ' inside the range. tdate is the to-date as text and all amounts are 0. opbal
                    ' is the openingbalance of the earliest balances row dated after pToDate, or
                    ' the account's own openingbalance when no later row exists.
                    strSqlUL = "select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," &
                                "0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " &
                                "opbal=isnull((select top 1 isnull(openingbalance,0) from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate),a.openingbalance), " &
                                "clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName, at.code as atype,'' as ValueDate into " & strPartyStmtTblName & " " &
                                "from accounts a,accounttype at " &
                                "  where a.actype=at.code and a.currencycode=at.currencycode and  " & _
                                " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc & " "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle form of the same query. The inner ORDER BY with rownum < 2 picks the
                    ' earliest later balances row, doing the job of TOP 1. Currency codes are
                    ' compared in upper case here.
                    strSqlUL = " create table " & strPartyStmtTblName & " AS " & _
                               " select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," & _
                                "0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                                "nvl((select openingbalance from (select  nvl(openingbalance,0) as openingbalance from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate) where rownum <2) ,a.openingbalance) as opbal , " & _
                                "nvl(a.openingbalance,0) as clbal,0 as credit,0 as debit, nvl(a.openingbalance,0) as balance,a.basetype as basetype, a.currencycode,at.alphacode ,at.AccountName ,at.code as atype,'' as ValueDate  " & _
                                "from accounts a,accounttype at   where a.actype=at.code and Upper(a.currencycode)=Upper(at.currencycode) and  " & _
                                " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc & " "
                End If
                ' pCloseInd 0 excludes closed accounts. Status 9 is filtered out, and a null
                ' status is replaced by 0 first, so accounts without a status stay in.
                If pCloseInd = 0 Then
                    strSqlUL = strSqlUL & " and  " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                strSqlUL = strSqlUL & " order by acno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Creates and fills the staging table. Every ExecuteQuery call in this class
                    ' passes False on SQL Server and True on Oracle as its second argument, with
                    ' 180 as the third.
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                ' An account with no activity ends where it started, so the closing balance is set
                ' to the opening balance. For example, opbal 5000 gives clbal 5000.
                strSqlUL = "update " & strPartyStmtTblName & " set clbal=opbal"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                ' Read-back for the nil-transaction case. recno is the literal 0 on every row
                ' here, so the order reduces to account and tdate.
                strSqlUL = "select * from " & strPartyStmtTblName & " order by acno,tdate,recno"
            Else
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' SQL Server daily query. Accounts drives a LEFT JOIN to daily rows that are
                    ' authorised, have status null or 0, have type below 27 or null, and are not
                    ' contra-cash vouchers, so an account without daily rows still yields one row
                    ' with null transaction fields. The cheque number prefers TrnSpl.ChequeNo.
                    ' crdr below 4 counts as credit and above 3 as debit: crdr 2 with amount 700
                    ' gives credit 700 and debit 0. clbal takes clearbalance from accountmaster,
                    ' then glpl, then 0.
                    strSql1 = "select a.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype  where code=d.type),''),d.particulars, " & _
                        "Isnull(t.ChequeNo,d.chequenumber) as chequenumber,d.depositnumber,d.crdr,d.amount, " & _
                        "d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal,  " & _
                        "clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno), " & _
                        "(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), credit=case when crdr<4 " & _
                        " then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0), " & _
                        " a.basetype as basetype, a.currencycode,at.alphacode ,at.AccountName ,a.EefcaPer, at.code as atype,d.ValueDate, " & _
                        " br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId" & _
                        " into " & strPartyStmtTblName & " " & _
                        " from Accounts a left outer join Dailytransactions d on d.Acno =a.acno " & _
                        " and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)  and d.vouchertype<> " & EnumClass.VoucherTypesEnum.VchType_ContraCash & " left outer join TrnSpl t  on d.Auto =t.TrnNo and t.TrnDate = d.TrnDate and t.BranchCOde = d.BranchCOde  " & _
                        " inner join AccountType at on a.Actype =at.Code  and a.CurrencyCode =at.CurrencyCode " & _
                        " inner join BranchMaster br on a.BranchCode =br.code " & _
                        " where  a.acno between " & pFromAc & " and " & pToAc
                    ' The positive-amount test sits in WHERE on d.amount. An account with no daily
                    ' rows has a null amount there, so with both flags set it drops out as well.
                    If mGSCBCFA And mWOZeroBal Then
                        strSql1 = strSql1 + " and d.amount > 0 "
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle daily query. Here dailytransactions is inner-joined to accounts and
                    ' the range is tested on d.acno, so only accounts that have daily rows appear.
                    strSql1 = " Create Table  " & strPartyStmtTblName & " As " & _
                       " select d.acno as acno,d.trndate as tdate,nvl((select name from transactiontype  where code=d.type),'') as trntype,d.particulars, " & _
                       "nvl(t.ChequeNo,d.chequenumber) as chequenumber,d.depositnumber,d.crdr,d.amount, " & _
                       "d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal,  " & _
                       "nvl((select nvl(clearbalance,0) from accountmaster where acno=a.acno), " & _
                       "(select nvl(clearbalance,0) from glpl where acno=a.acno)) as clbal,case when crdr<4 then amount else 0 end as credit,  " & _
                       "case when crdr>3 then amount else 0 end as debit, Nvl(a.openingbalance,0) as balance,  " & _
                       "a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName ,a.EefcaPer,at.code as atype,d.ValueDate,  " & _
                       "br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId  " & _
                       " from dailytransactions d left outer join  TrnSpl t  on d.Auto =t.TrnNo and t.TrnDate = d.TrnDate and t.BranchCOde = d.BranchCOde  ,  " & _
                       " accounts a,accounttype at,branchmaster br  " & _
                       "  where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno  " & _
                       "and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null) " & _
                       " and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " "
                End If
                ' The closed-account and branch filters are appended to whichever daily query was
                ' built, so each fragment starts with its own AND.
                If pCloseInd = 0 Then
                    strSql1 = strSql1 + " and  " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                ' For a branch other than HOBRANCHCODE, rows are limited to that branch once
                ' either account bound passes its literal threshold. For example, pFromAc
                ' 10000000000000 exceeds 9999001000000, so d.branchcode = pBranchCode is added.
                If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                    strSql1 = strSql1 + " and d.branchcode=" & pBranchCode
                End If
                ' The monthly part is built only when the range starts or ends before the working
                ' date. If either date equals the working date, the daily query will already
                ' create the table and this select joins it through UNION ALL, so it gets no
                ' CREATE TABLE or INTO of its own.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                            GoTo lblContinue
                        Else
                            strSqlUnion = " create table " & strPartyStmtTblName & " AS   "
                        End If
                    End If
lblContinue:
                    ' The monthly select lists the same columns in the same order as the daily
                    ' one, because UNION ALL matches columns by position. opbal and clbal come
                    ' from the monthly row's own opening and closing balance rather than from the
                    ' account.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        strSqlUnion = strSqlUnion & " select a.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype  where code=m.type),''),m.particulars, " & _
                        "Isnull(t.ChequeNo,m.chequenumber) as chequenumber,m.depositnumber,m.crdr,m.amount,  " & _
                        "m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  " & _
                        "m.closingbalance as clbal,credit=case when crdr<4 then amount else 0 end,debit=case  " & _
                        " when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName,a.EefcaPer ,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId "

                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' trntype gets no null replacement here. In Oracle an empty string is NULL
                        ' anyway, so the result matches the daily Oracle query.
                        strSqlUnion = strSqlUnion & " select m.acno as acno,m.trndate as tdate,(select name from transactiontype  where code=m.type) as trntype,m.particulars, " & _
                        "nvl(t.ChequeNo,m.chequenumber) as chequenumber,m.depositnumber,m.crdr,m.amount,  " & _
                        "m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  " & _
                       "m.closingbalance as clbal,case when crdr<4 then amount else 0 end as credit, case when crdr>3 then amount else 0 end as debit, " & _
                       "nvl(a.openingbalance,0) as balance,a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName,a.EefcaPer ,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId "

                    End If
                    ' On SQL Server, INTO must sit between the select list and FROM. It is
                    ' inserted only when this monthly select begins the statement.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                            GoTo lblcontinue1
                        Else
                            strSqlUnion = strSqlUnion + " into " & strPartyStmtTblName
                        End If
                    End If
lblcontinue1:
                    ' Accounts again drives a LEFT JOIN, now to monthlytransactions. The
                    ' authorisation, status, type and date tests sit in the join condition, so
                    ' accounts without matching monthly rows are kept with null transaction
                    ' fields.
                    strSqlUnion = strSqlUnion + " from Accounts a left outer join monthlytransactions m on m.Acno =a.acno " & _
                    " and m.authorised=1 and " & GetIsNullForSQL() & " (m.status,0)=0 and (m.type<27 or m.type is null)  "
                    ' Which monthly rows count depends on the mode. With mGSCBCFA, only rows that
                    ' carry a value date count. For SYNOROBank, rows count when they have no
                    ' value date or a value date inside the range. Otherwise rows count only with
                    ' no value date or one equal to the transaction date, so back-valued entries
                    ' are left out.
                    If mGSCBCFA Then
                        strSqlUnion = strSqlUnion + "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) _
                                            & "' and (m.valuedate is not null)) "
                    ElseIf getBankNature() = EnumClass.BankNatureEnum.SYNOROBank Then
                        strSqlUnion = strSqlUnion + "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) _
                                            & "' and (m.valuedate is null" & _
                                            " or (m.valuedate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' ))) "
                    Else
                        strSqlUnion = strSqlUnion + "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) _
                                            & "' and (m.valuedate is null or m.valuedate=m.trndate)) "
                    End If
                    ' The contra-cash exclusion still belongs to the join condition. The TrnSpl,
                    ' AccountType and BranchMaster joins follow, and the account range is tested
                    ' on a.acno.
                    strSqlUnion = strSqlUnion & " and m.vouchertype<> " & EnumClass.VoucherTypesEnum.VchType_ContraCash & " " & _
                    " left outer join TrnSpl t  on m.Auto =t.TrnNo and t.TrnDate = m.TrnDate  and t.BranchCOde = m.BranchCOde  " & _
                    " inner join AccountType at on a.Actype =at.Code and a.CurrencyCode =at.CurrencyCode " & _
                    " inner join BranchMaster br on a.BranchCode =br.code   where  a.acno between " & pFromAc & "  and " & pToAc
                    ' As in the daily part, the positive-amount test in WHERE also removes
                    ' accounts whose monthly columns are null.
                    If mGSCBCFA And mWOZeroBal Then
                        strSqlUnion = strSqlUnion + " and m.amount > 0 "
                    End If
                    If pCloseInd = 0 Then
                        strSqlUnion = strSqlUnion + " and  " & GetIsNullForSQL() & "(a.status,0)<>9 "
                    End If
                    ' Same branch restriction as for the daily part, applied to the monthly row's
                    ' branch code.
                    If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                        strSqlUnion = strSqlUnion + " and m.branchcode=" & pBranchCode
                    End If
                End If
                ' Combining the parts. Both dates on the working date: daily only. From-date
                ' before and to-date on the working date: daily UNION ALL monthly. Both dates
                ' before it: strSqlUL is still empty, so the monthly part runs alone with its own
                ' INTO or CREATE TABLE.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    strSqlUL = strSql1
                    strSqlUnion = ""
                End If
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then strSqlUL = strSql1
                If strSqlUnion <> "" Then
                    If strSqlUL <> "" Then
                        strSqlUL = strSqlUL & " UNION ALL " & strSqlUnion
                    Else
                        strSqlUL = strSqlUnion
                    End If
                End If
                ' Ordering by acno, tdate and recno groups each account's entries by date and
                ' entry number. After UNION ALL the ORDER BY sorts the combined set.
                strSqlUL = strSqlUL & " order by acno,tdate,recno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                ' The read-back adds a literal FromDate in yyyy-MM-dd form and names the staged
                ' columns explicitly, so the report always receives the same column set.
                strSqlUL = " select '" & pFromDate.ToString("yyyy-MM-dd") & "' as  FromDate, acno,trntype,particulars,chequenumber,depositnumber,crDR,amount,recno,branchcode,name,custno,opbal,clbal,credit,debit,balance,basetype,currencycode,alphacode,AccountName,EefcaPer,atype,bralpha,TdBatchNumber,ScrollId  "
                ' With mShowSecondDate, tdate and ValueDate become the RegionDateMst date matching
                ' each English date. These are scalar subqueries, so a date without a match gives
                ' null. TrnTemdate and ValueTemdate keep the original dates for sorting.
                If mShowSecondDate Then
                    strSqlUL = strSqlUL + " , (Select RegionDate from RegionDateMst where Englishdate = tdate) as tdate,tdate as TrnTemdate"
                    strSqlUL = strSqlUL + " , (Select RegionDate from RegionDateMst where Englishdate = ValueDate) as ValueDate" & _
                    ",ValueDate as ValueTemdate "
                Else
                    strSqlUL = strSqlUL + " , tdate, ValueDate " & _
                        ",tdate as TrnTemdate, ValueDate as ValueTemdate "
                End If
                ' Rows reach the report ordered by transaction date, then value date, then
                ' account, unlike the account-first order used while staging.
                strSqlUL = strSqlUL & " from  " & strPartyStmtTblName & "   Order by TrnTemdate, ValueTemdate,acno "
            End If
            ' The data is read inside Try, before Finally removes the staging table.
            rsData = Me.OpenDataTable(strSqlUL, "", True)
            Return rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListDab", g_modName, True)
        Finally
            ' Cleanup. SQL Server discards a # table when its session ends, so only the connection
            ' is closed there. On Oracle the real table is dropped, guarded on a name having been
            ' set.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                If strPartyStmtTblName.Trim <> "" Then DropTableExist(strPartyStmtTblName, True)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads a party statement layout and binds the statement rows (rs) and helper tables to it. If
    ''' the layout cannot be loaded, the function returns Nothing and leaves blnData unchanged. When
    ''' rs is null or empty, blnData is set False and Nothing is returned. The loaded report's
    ''' mByteReportType picks the binding: type 1 uses five subreports with totals in formula
    ''' fields; any other type uses seven subreports, including cheque book, stop payment and FD
    ''' details.
    ''' </summary>
    Public Function GetPartyStatementDabReport(ByRef blnData As Boolean, rs As DataTable,
                                              rsCust As DataTable, rslmt As DataTable, rsint As DataTable, rsjoint As DataTable, rsSubTrf As DataTable,
                                              ByVal mworkingdate As Date, ByVal pStrTitle As String, ByVal pBankName As String, ByVal pBranchName As String, userid As String, terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mFDate As Object = Nothing,
                                              Optional ByVal mTDate As Object = Nothing, Optional ByVal mAcName As String = "", Optional ByVal pCredit As Decimal = 0, Optional ByVal pDebit As Decimal = 0, Optional ByVal pAcOpBal As Decimal = 0, Optional ByVal pWantTranId As Integer = 0, Optional rsChequeBook As DataTable = Nothing,
        Optional rsStopPayment As DataTable = Nothing, Optional rsFD As DataTable = Nothing, Optional ByVal pOpenBalCrDrLDate As Decimal = 0, Optional ByVal pTodayInt As Integer = 0, Optional ByVal mGSCBCFA As Boolean = False, Optional ByVal mNewSDayPro As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRptDoc As New clsCallReport
        Dim lblnResult As Boolean
        Dim objDBaseParam As New dBankParameters
        Dim mNature As Short
        Try
            ' mNewSDayPro nonzero selects WrittenOffInterest. Otherwise mGSCBCFA picks the EVBEFEN
            ' layout over the plain DAB one. IIf returns Object, hence the CInt.
            lblnResult = objRptDoc.GetReport(CInt(IIf(mNewSDayPro = 0, IIf(Not mGSCBCFA, EnumClass.ReportId.PartyStatementDab, EnumClass.ReportId.EVBEFENPartyStatementDAB), EnumClass.ReportId.WrittenOffInterest)), EnumClass.RptFileTypeEnum.CrystalReport, True)
            If lblnResult = False Then Exit Function
            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                blnData = False
                GetPartyStatementDabReport = Nothing
                Exit Function
            End If

            ' Subreports are looked up by their .rpt file names, so these strings must match the
            ' names stored in the layout. rs always feeds the main report table.
            If objRptDoc.mByteReportType = 1 Then
                objRptDoc.m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsCust)
                objRptDoc.m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                objRptDoc.m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                objRptDoc.m_Report.Subreports("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsjoint)
                objRptDoc.m_Report.Subreports("SubDetailsVoucher.rpt").Database.Tables(0).SetDataSource(rsSubTrf)
                objRptDoc.m_Report.Database.Tables(0).SetDataSource(rs)
                ' Header text objects: gStrRepHeader goes to the page header, pStrTitle to the
                ' group header, and pBankName and pBranchName to the group footer.
                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), TextObject).Text = gStrRepHeader
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), TextObject).Text = pStrTitle
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), TextObject).Text = pBankName
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), TextObject).Text = pBranchName
                ' TrnTemdate1 and the Text6 heading are shown only when region dates are
                ' requested. This matches the extra date columns GetPartyStatementForDab returns
                ' with mShowSecondDate.
                If mShowSecondDate Then
                    objRptDoc.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("TrnTemdate1").ObjectFormat.EnableSuppress = False
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6").ObjectFormat.EnableSuppress = False
                Else
                    objRptDoc.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("TrnTemdate1").ObjectFormat.EnableSuppress = True
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6").ObjectFormat.EnableSuppress = True
                End If
                ' Formula fields take text, so each numeric argument is converted to its string
                ' form by VB. For example, pWantTranId 1 becomes formula text 1. The credit, debit
                ' and opening-balance fields receive whatever the caller computed for the account.
                objRptDoc.m_Report.DataDefinition.FormulaFields("SumCreditTotal").Text = pCredit
                objRptDoc.m_Report.DataDefinition.FormulaFields("SumDebitTotal").Text = pDebit
                objRptDoc.m_Report.DataDefinition.FormulaFields("AcOpBal").Text = pAcOpBal
                objRptDoc.m_Report.DataDefinition.FormulaFields("WantTrandId").Text = pWantTranId
                objRptDoc.m_Report.DataDefinition.FormulaFields("OpenBalCrDrLDate").Text = pOpenBalCrDrLDate
            Else
                ' Non-type-1 layout. Cheque book, stop payment and FD subreports take the
                ' StartNo/EndNo tables from GetChequeNumber and GetStopPayment and the pivoted
                ' rows from GetFDDetails, alongside the same limit, rate, joint-name and address
                ' tables.
                objRptDoc.m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                objRptDoc.m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                objRptDoc.m_Report.Subreports("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsjoint)
                objRptDoc.m_Report.Subreports("ChequeBook.rpt").Database.Tables(0).SetDataSource(rsChequeBook)
                objRptDoc.m_Report.Subreports("PartyStoppayment.rpt").Database.Tables(0).SetDataSource(rsStopPayment)
                objRptDoc.m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsCust)
                objRptDoc.m_Report.Subreports("PartyFDDetails.rpt").Database.Tables(0).SetDataSource(rsFD)
                objRptDoc.m_Report.Database.Tables(0).SetDataSource(rs)
                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtBrName"), TextObject).Text = gStrRepHeader
                ' The bank nature is read through a new dBankParameters here, not through
                ' getBankNature as in the data methods, and it decides how the title and dates are
                ' laid out.
                mNature = objDBaseParam.GetBankNature
                ' For SYNOROBank, the date range goes into the title and Text23 and Text24 are
                ' hidden. Other banks show the two dates in Text3 and Text4.
                If mNature = EnumClass.BankNatureEnum.SYNOROBank Then
                    ' The title becomes pStrTitle followed by "Statement Of Accounts Between" and
                    ' both dates in dd/MMM/yyyy. mFDate and mTDate are Objects and must convert
                    ' with CDate.
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pStrTitle & "Statement Of Accounts Between  " _
                                        & CDate(mFDate).ToString("dd/MMM/yyyy") & " And " & CDate(mTDate).ToString("dd/MMM/yyyy")
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text23").ObjectFormat.EnableSuppress = True
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text24").ObjectFormat.EnableSuppress = True
                Else
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pStrTitle
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text3"), TextObject).Text = " " _
                        & CDate(mFDate).ToString("dd/MMM/yyyy") & ""
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4"), TextObject).Text = " " _
                        & CDate(mTDate).ToString("dd/MMM/yyyy") & ""
                End If

                ' Only this layout has an AcName object, so mAcName is ignored for type-1 layouts.
                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("AcName"), TextObject).Text = mAcName

            End If
            blnData = True
            GetPartyStatementDabReport = objRptDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementDabReport", g_modName, True)
        End Try
    End Function

    Public Function GetPartyStatementForDabSubTrf(pBrcode As Integer, ByVal pFromAc As Double, pFDate As Object,
                                                  ptDate As Object, Optional ByVal strPartyStmtTblName As String = "",
                                                  Optional ByVal pTerminalNumber As Integer = 0, Optional ByVal pUserid As Integer = 0) As DataTable
        Return Nothing
    End Function
    ''' <summary>
    ''' Sums credit amounts (crdr below 4) for pAcNo at branch pBrcode from the date GetYearEndDate
    ''' returns for pFDate up to, but not including, pFDate. Rows come from MonthlyTrnView and must
    ''' be authorised, have status null or 0, type below 27 or null, and voucher type other than
    ''' 1012. They are copied into a timestamp-named scratch table, indexed, stripped of back-valued
    ''' entries and summed.
    ''' </summary>
    Public Function GetCreditTotal(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object) As Decimal
        Dim pStr As String
        Dim pTable As String = Nothing
        Dim pVal As Object
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The name carries day, hour (12-hour clock), minute, second and hundredths. Day
                ' 07 at 03:15:42.58 gives #MonthlyTemp0703154258.
                pTable = "#MonthlyTemp" & DateTime.Now.ToString("ddhhmmssff")
            Else
                pTable = "MonthlyTemp" & DateTime.Now.ToString("ddhhmmssff")
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pStr = " Create Table  " & pTable & " as select Amount,trnDate,ValueDate from MonthlyTrnView  " & _
                            " where Acno = " & pAcNo & " and  crdr < 4 and authorised=1   and  " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) and vouchertype<> 1012 and   trndate  >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and trndate  < '" & GetDateStringForSQL(CDate(pFDate), False) & "'    and branchcode=" & pBrcode & " "
            Else
                pStr = " select Amount,trnDate,ValueDate into " & pTable & "  from MonthlyTrnView  " & _
                            " where Acno = " & pAcNo & " and  crdr < 4 and authorised=1   and  " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) and vouchertype<> 1012 and   trndate  >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and trndate  < '" & GetDateStringForSQL(CDate(pFDate), False) & "'    and branchcode=" & pBrcode & " "
            End If

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            ' Index names use a fresh timestamp, which can differ from the table suffix by a few
            ' hundredths. The indexes cover trnDate and ValueDate, the columns the delete below
            ' tests.
            pStr = "create index ix_tmpDT" & DateTime.Now.ToString("ddhhmmssff") & " on " & pTable & " (trnDate)"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = "create index ix_tmpVDT" & DateTime.Now.ToString("ddhhmmssff") & " on " & pTable & " (ValueDate)"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            ' Removes back-valued rows, meaning a value date that is present and differs from the
            ' transaction date. Rows with a null value date, or one equal to trndate, stay and are
            ' summed.
            pStr = " Delete From " & pTable & " where valuedate is not null and valuedate<>trndate"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = "Select Sum(Amount) from " & pTable
            pVal = Me.ExecuteScalar(pStr, True)
            ' SUM over an empty table is NULL, which arrives as DBNull or Nothing. VB's & treats
            ' both as an empty string and Val("") is 0, so no matching rows gives 0. A sum of
            ' 1500.25 returns 1500.25.
            Return Val(pVal & "")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditTotal", g_modName, True)
        Finally
            ' pTable is named before any query runs, so Finally always has a name to drop on
            ' Oracle. On SQL Server the # table ends with its session.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                DropTableExist(pTable, True)
            End If
            pVal = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Debit counterpart of GetCreditTotal: sums crdr above 3 over the same period and with the
    ''' same filters. The Oracle query already excludes back-valued rows while creating the table,
    ''' and the shared delete below removes them on SQL Server, so both give the same set.
    ''' </summary>
    Public Function GetDebitTotal(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object) As Decimal
        Dim pStr As String
        Dim pTable As String = Nothing
        Dim pVal As Object
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                pTable = "#MonthlyTemp" & DateTime.Now.ToString("ddhhmmssff")
            Else
                pTable = "MonthlyTemp" & DateTime.Now.ToString("ddhhmmssff")
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pStr = " Create Table  " & pTable & " as select Amount,trnDate,ValueDate from MonthlyTrnView  " & _
                              " where Acno = " & pAcNo & " and  crdr > 3 and authorised=1   and  " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) and vouchertype<> 1012 and   ( trndate  >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and  trndate  < '" & GetDateStringForSQL(CDate(pFDate), False) & "' and (valuedate is null or valuedate=trndate))   and branchcode=" & pBrcode & " "
            Else
                pStr = " select Amount,trnDate,ValueDate into " & pTable & " from MonthlyTrnView  " & _
                                " where Acno = " & pAcNo & " and  crdr > 3 and authorised=1   and  " & GetIsNullForSQL() & "(status,0)=0 and (type<27 or type is null) and vouchertype<> 1012 and   trndate  >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and  trndate  < '" & GetDateStringForSQL(CDate(pFDate), False) & "'  and branchcode=" & pBrcode & " "
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = "create index ix_tmpDT" & DateTime.Now.ToString("ddhhmmssff") & " on " & pTable & " (trnDate)"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = "create index ix_tmpVDT" & DateTime.Now.ToString("ddhhmmssff") & " on " & pTable & " (ValueDate)"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = " Delete From " & pTable & " where valuedate is not null and valuedate<>trndate"
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStr, False, 180)
            Else
                Me.ExecuteQuery(pStr, True, 180)
            End If
            pStr = "Select Sum(Amount) from " & pTable
            pVal = Me.ExecuteScalar(pStr, True)
            ' Returns 0 when no debit rows match, for the same reason as in GetCreditTotal.
            Return Val(pVal & "")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDebitTotal", g_modName, True)
        Finally
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                DropTableExist(pTable, True)
            End If
            pVal = Nothing
        End Try

    End Function
    ''' <summary>
    ''' With pInd 1, lists cheque books issued to pAcNo at pBrcode with IssuedDate in the range.
    ''' Books with Indicator 9 are skipped and only authorised ones are kept. EndNo is the last
    ''' leaf: a book starting at 100101 with 25 pages ends at 100125.
    ''' </summary>
    Public Function GetChequeNumber(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object, ByVal pTDate As Object, ByVal pInd As Integer) As DataTable
        Dim pStr As String
        Try
            If pInd = 1 Then
                pStr = "  select  ChequeNumber as StartNo,(ChequeNumber + Pages - 1) as EndNo  " & _
                              "from ChequeBook    where Acno = " & pAcNo & _
                              " and " & GetIsNullForSQL() & "(Indicator,0) <> 9  " & _
                              " and " & GetIsNullForSQL() & "(authorised,0) = 1 " & _
                              " and BranchCode = " & pBrcode & " " & _
                              " and IssuedDate between  '" & GetDateStringForSQL(CDate(pFDate), False) & "'  and '" & GetDateStringForSQL(CDate(pTDate), False) & "'  order by ChequeNumber "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Any other pInd returns one row of nulls, so the cheque book subreport still gets
                ' a table with StartNo and EndNo columns. Oracle needs FROM dual for a select
                ' without a table.
                pStr = " select  Null as StartNo,Null as EndNo  from dual"
            Else
                pStr = " select  Null as StartNo,Null as EndNo  "
            End If
            GetChequeNumber = Me.OpenDataTable(pStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeNumber", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Stop-payment ranges for pAcNo with StopPayDate in the range. There is no branch, indicator
    ''' or authorisation test here. EndNo is ChequeNumber plus Pages, so cheque 500 with Pages 2
    ''' gives 502.
    ''' </summary>
    Public Function GetStopPayment(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object, ByVal pTDate As Object, ByVal pInd As Integer) As DataTable
        Dim pStr As String
        Try
            If pInd = 1 Then
                pStr = "  select  ChequeNumber as StartNo,(ChequeNumber + Pages ) as EndNo  " & _
                              "from StopPayment  where Acno = " & pAcNo & _
                              "  and StopPayDate between  '" & GetDateStringForSQL(CDate(pFDate), False) & "'  and '" & GetDateStringForSQL(CDate(pTDate), False) & "'  order by ChequeNumber "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Same one-row null shape as GetChequeNumber when pInd is not 1.
                pStr = " select  Null as StartNo,Null as EndNo  from dual"
            Else
                pStr = " select  Null as StartNo,Null as EndNo  "
            End If
            GetStopPayment = Me.OpenDataTable(pStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStopPayment", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Pivots SecurityData for the account. Each output column is a correlated subquery that
    ''' fetches valueN for one fieldnumber (3, 6, 7, 4 and 9, named by their aliases) among rows
    ''' sharing SerialNumber, LimitNumber and acno. The outer FROM yields one row per stored field,
    ''' and DISTINCT folds those copies into one row per security. Only securitydata rows with
    ''' nonzero status count, and only for accounts not at status 9, with Authorised 0 and an
    ''' OpeningDate inside the range.
    ''' </summary>
    Public Function GetFDDetails(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object, ByVal pTDate As Object) As DataTable
        Dim pStr As String
        Try
            pStr = "  select Distinct at.Alphacode,    " & GetIsNullForSQL() & "((Select valueN From SecurityData s where s.SerialNumber = a.SerialNumber and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 3 ),'') as ReceiptNumber ,    " & GetIsNullForSQL() & "((Select valueN From SecurityData s where s.SerialNumber = a.SerialNumber and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 6 ),'') as  DepositDate ,    " & GetIsNullForSQL() & "((Select valueN From SecurityData s where s.SerialNumber = a.SerialNumber and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 7 ),'') as  MaturityDate ,    " & GetIsNullForSQL() & "((Select valueN From SecurityData s where s.SerialNumber = a.SerialNumber and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 4 ),'') as DepositAmount ,    " & GetIsNullForSQL() & "((Select valueN From SecurityData s where s.SerialNumber = a.SerialNumber and s.LimitNumber = a.LimitNumber and s.acno = a.acno and s.fieldnumber = 9 ),'') as  Interestrate    from securitydata a,Accounts ac,AccountType at Where  " & _
            GetIsNullForSQL() & "(a.status,0) <> 0    and a.acno = ac.acno and " & _
            GetIsNullForSQL() & "(ac.status,0) <> 9 and " & _
            GetIsNullForSQL() & "(ac.Authorised,0) = 0    and ac.acno  = " & pAcNo & "    and ac.OpeningDate between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "'   and at.code = ac.actype "

            GetFDDetails = Me.OpenDataTable(pStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDDetails", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Opening balance as of the date GetYearEndDate gives for pFDate. It is the openingbalance of
    ''' the earliest balances row on or after that date, else the account's openingbalance, else 0.
    ''' If the account does not exist, no row comes back and the function ends without Return, so VB
    ''' yields Decimal 0.
    ''' </summary>
    Public Function GetOpenBalCrDr(ByVal pBrcode As Integer, ByVal pAcNo As Double, ByVal pFDate As Object) As Decimal
        Dim pStr As String
        Dim rsTemp As DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pStr = "select nvl((select openingbalance from (select b.openingbalance from balances b  where b.trndate >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and   b.acno=" & pAcNo & " order by b.trndate) where rownum<2),nvl(a.openingbalance,0))  as Bal from accounts a  where acno =" & pAcNo & " "
            Else
                pStr = " select isnull((select top 1 b.openingbalance from balances b   where b.trndate >= '" & GetDateStringForSQL(CDate(GetYearEndDate(CDate(pFDate))), False) & "' and   b.acno=" & pAcNo & " order by b.trndate),isnull(a.openingbalance,0)) as Bal from accounts a   where acno =" & pAcNo & " "
            End If
            rsTemp = Me.OpenDataTable(pStr, "", True)
            If rsTemp IsNot Nothing Then
                If rsTemp.Rows.Count > 0 Then
                    Dim mOpening As Decimal = 0
                    mOpening = CDec(rsTemp.Rows(0).Item(0))
                    Return mOpening
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpenBalCrDr", g_modName, True)
        Finally
            rsTemp = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Statement rows for the single account pFromAc. Each row also carries the customer's EmailId
    ''' and cellphone, the EN-US operation mode description and the opening date. Nothing is staged;
    ''' the combined query is opened directly. Daily and monthly rows are inner-joined to the
    ''' account, so the result is empty when no part has entries.
    ''' </summary>
    Public Function GetPartyStatementForEmail(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date,
                                           ByVal pFromAc As Long, ByVal pFromDate As Date,
                                           ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pTerminalId As Integer) As DataTable
        Dim pStrTrnList As String
        Dim strSqlUnion, strSqlUL As String
        strSqlUnion = ""
        strSqlUL = ""
        Dim rsData As DataTable
        rsData = New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The operation mode is a LEFT JOIN limited to langid EN-US, compared in upper
                ' case, so accounts without a mode still appear with a null OprModeDescr. The
                ' daily part has no date test and takes every qualifying daily row.
                pStrTrnList = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype  where code=d.type),''),d.particulars, " &
                                        "d.chequenumber as chequenumber,d.depositnumber,d.crdr,d.amount, " &
                                        "d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal,  " &
                                        "clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno), " &
                                        "(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), credit=case when crdr<4 " &
                                        " then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0), " &
                                        " a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,d.ValueDate, " &
                                        " br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId" &
                                        " ,c.EmailId,c.cellphone,om.descr OprModeDescr,a.openingdate " &
                                        " from dailytransactions d , " &
                                        "  accounts a left outer join operationmode om on a.operationmode = om.code and upper(om.langid)='EN-US' ,accounttype at,branchmaster br ,Customer c  " +
                                        " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno  and a.CustomerNumber = c.COde" &
                                        " and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)  and d.acno = " & pFromAc &
                                        "  and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pStrTrnList = " select d.acno as acno,d.trndate as tdate,nvl((select name from transactiontype  where code=d.type),'') as trntype,d.particulars, " & _
                       "d.chequenumber as chequenumber,d.depositnumber,d.crdr,d.amount, " & _
                       "d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal,  " & _
                         "nvl((select nvl(clearbalance,0) from accountmaster where acno=a.acno), " & _
                         "(select nvl(clearbalance,0) from glpl where acno=a.acno)) as clbal,case when crdr<4 then amount else 0 end as credit,  " & _
                         "case when crdr>3 then amount else 0 end as debit, Nvl(a.openingbalance,0) as balance,  " & _
                         "a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,d.ValueDate,  " & _
                         "br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId" & _
                         ",c.EmailId,c.cellphone,om.descr OprModeDescr,a.openingdate  " & _
                         " from dailytransactions d , " & _
                         "  accounts a left outer join operationmode om on a.operationmode = om.code and upper(om.langid)='EN-US' ,accounttype at,branchmaster br ,Customer c  " & _
                         " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno  and a.CustomerNumber = c.COde and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null) " & _
                         " and d.acno = " & pFromAc & "  and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " "
            End If
            If pCloseInd = 0 Then
                pStrTrnList = pStrTrnList + " and  " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If

            ' The branch restriction tests only pFromAc against the first threshold, since this
            ' statement covers one account.
            If pFromAc > 9999001000000.0# AndAlso pBranchCode <> HOBRANCHCODE Then
                pStrTrnList = pStrTrnList + " and d.branchcode=" & pBranchCode
            End If
            ' The monthly part is needed when either date precedes the working date. It has no
            ' INTO or CREATE prefix because its result is opened directly rather than staged.
            If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strSqlUnion = strSqlUnion & " select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype  where code=m.type),''),m.particulars, " & _
                    "m.chequenumber as chequenumber,m.depositnumber,m.crdr,m.amount,  " & _
                    "m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  " & _
                    "m.closingbalance as clbal,credit=case when crdr<4 then amount else 0 end,debit=case  " & _
                    " when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                    "a.currencycode,at.alphacode,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId " & _
                    ",c.EmailId,c.cellphone,om.descr OprModeDescr,a.openingdate "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle credit uses DECODE on crdr 1, 2 and 3. A debit row therefore gets
                    ' a null credit here, where the CASE forms give 0: crdr 5 with amount 300
                    ' gives credit null and debit 300.
                    strSqlUnion = strSqlUnion & " select m.acno as acno,m.trndate as tdate,nvl((select name from transactiontype  where code=m.type),'') as trntype,m.particulars, " & _
                    "m.chequenumber as chequenumber,m.depositnumber,m.crdr,m.amount,  " & _
                    "m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  " & _
                    "m.closingbalance as clbal,decode(crdr,1,Amount,2,AMount,3,Amount) as credit, case when crdr>3 then amount else 0 end as debit, nvl(a.openingbalance,0) balance," & _
                    "a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId " & _
                    ",c.EmailId,c.cellphone,om.descr OprModeDescr,a.openingdate "
                End If
                ' Monthly rows count only with trndate inside the range and a value date that is
                ' null or equal to trndate, so back-valued entries stay out.
                strSqlUnion = strSqlUnion & " from monthlytransactions m left outer join  TrnSpl t  on m.Auto = t.TrnNo and t.TrnDate = m.TrnDate and t.BranchCOde = m.BranchCOde " & _
                " ,  " & _
                " accounts a left outer join operationmode om on a.operationmode = om.code and upper(om.langid)='EN-US' ,accounttype at,branchmaster br,Customer c  where m.branchcode=br.code  and  a.actype=at.code  and a.CustomerNumber = c.COde and a.currencycode=at.currencycode and m.acno=a.acno " & _
                    "and m.authorised=1 and    " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null)  and m.acno = " & pFromAc & "   and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & _
                  "  and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) _
                                    & "' and (m.valuedate is null or m.valuedate=m.trndate)) "
                If pCloseInd = 0 Then
                    strSqlUnion = strSqlUnion + " and  " & GetIsNullForSQL() & "(a.status,0)<>9 "
                End If
                If pFromAc > 9999001000000.0# AndAlso pBranchCode <> HOBRANCHCODE Then
                    strSqlUnion = strSqlUnion + " and m.branchcode=" & pBranchCode
                End If
            End If

            ' Same combining rules as GetPartyStatementForDab: daily only, daily UNION ALL
            ' monthly, or monthly only when both dates precede the working date.
            If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                strSqlUL = pStrTrnList
                strSqlUnion = ""
            End If
            If pFromDate < pWorkingDate And pToDate = pWorkingDate Then strSqlUL = pStrTrnList
            If strSqlUnion <> "" Then
                If strSqlUL <> "" Then
                    strSqlUL = strSqlUL & " UNION ALL " & strSqlUnion
                Else
                    strSqlUL = strSqlUnion
                End If
            End If
            strSqlUL = strSqlUL + " order by acno,tdate,recno"
            rsData = Me.OpenDataTable(strSqlUL, "", True)
            Return rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementForEmail", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Statement rows for an account range, like GetPartyStatementForDab, but each row carries the
    ''' customer's Emailid, and TrnTemdate and ValueTemdate are staged directly. Clearing-slip
    ''' entries are handled per batch: daily and monthly rows booked in clearingslipbooking are
    ''' excluded one by one and brought back as one summed credit row per batch. The final read
    ''' returns every staged column plus a literal FromDate.
    ''' </summary>
    Public Function GetStatementListForMultipleAcForEVBEFEN(
           ByVal pBranchCode As Integer, ByVal pWorkingDate As Date,
           ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date,
           ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean,
           ByVal pTerminalId As Integer, ByVal pUserId As Integer) As DataTable
        Dim pStrTrnList As String, _
            strPartyStmtTblName As String
        Dim strSqlUnion, strSqlUL As String
        Dim strTempClg As String
        Dim strClgUnion As String
        strSqlUnion = ""
        strSqlUL = ""
        Dim rsData As DataTable
        rsData = New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Named from the terminal id alone; terminal 7 gives #PartyStmtTemp7 on SQL
                ' Server.
                strPartyStmtTblName = "#PartyStmtTemp" + CStr(pTerminalId)
            Else
                strPartyStmtTblName = "PartyStmtTemp" + CStr(pTerminalId)
            End If
            DropTableExist(strPartyStmtTblName, True)
            If pOnlyNillTrnAc Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle nil-transaction rows. Unlike the DAB variant, this query also fills
                    ' bralpha, TdBatchNumber, ScrollId, TrnTemdate and ValueTemdate (blank, 0 or
                    ' typed null dates through to_date(Null)), so the staged columns match the
                    ' transaction case.
                    strSqlUL = "Create Table " & strPartyStmtTblName & " as select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate," & _
                               "' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," & _
                               "0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name," & _
                                "  nvl((select * from (select openingbalance from balances " & _
                                " where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno ) where rownum<2 )," & _
                                "a.openingbalance) OPBal, " & _
                                " NVL(a.openingbalance,0) clbal,0 as credit,0 as debit, NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                                " a.currencycode,at.alphacode,at.code as atype,c.Emailid,to_date(Null) as ValueDate,' ' as bralpha, 0 as TdBatchNumber," & _
                                "0 as ScrollId, '" & GetDateStringForSQL(pToDate, False) & "' as TrnTemdate, to_date(Null) as ValueTemdate " & _
                                " from accounts a left outer join customer c on a.customernumber=c.code ," & _
                                " accounttype at " & _
                                " where a.actype=at.code and a.currencycode=at.currencycode and " & _
                                " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc
                    If pCloseInd = 0 Then
                        strSqlUL = strSqlUL & " and NVL(a.status,0)<>9"
                    End If
                    strSqlUL = strSqlUL & " order by acno"
                    Me.ExecuteQuery(strSqlUL, True, 180)
                Else
                    ' SQL Server form. branchcode comes from the account instead of a literal 0,
                    ' and tdate and TrnTemdate hold pToDate converted to text by VB, while the
                    ' balances test uses GetDateStringForSQL.
                    strSqlUL = "select a.acno,'" & pToDate & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," &
                                "0 as depositnumber,0 as crdr,0 as amount,0 as recno,a.branchcode as branchcode, a.customernumber as custno,a.name, " &
                                "opbal=isnull((select top 1 isnull(openingbalance,0) from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate),a.openingbalance), " &
                                "clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,'' as ValueDate,' ' as bralpha, 0 as TdBatchNumber," &
                                "0 as ScrollId, '" & CStr(pToDate) & "' as TrnTemdate, '' as ValueTemdate into " & strPartyStmtTblName & " " &
                                "from accounts a left outer join customer c on a.customernumber=c.code ,accounttype at " &
                                " where a.actype=at.code and a.currencycode=at.currencycode  and  " & _
                                " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc
                    If pCloseInd = 0 Then
                        strSqlUL = strSqlUL & " and IsNull(a.status,0)<>9"
                    End If
                    strSqlUL = strSqlUL & " order by acno"
                    Me.ExecuteQuery(strSqlUL, False, 180)
                End If
                ' As in the DAB variant, an account without activity closes at its opening
                ' balance.
                strSqlUL = "update " & strPartyStmtTblName & " set clbal=opbal"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                strSqlUL = "select * from " & strPartyStmtTblName & " order by acno,tdate,recno"
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle daily part, created directly as the staging table. TrnTemdate and
                    ' ValueTemdate copy trndate and valuedate, so the final read needs no derived
                    ' columns. The daily part has no date test of its own.
                    pStrTrnList = "Create Table " & strPartyStmtTblName & " as select d.acno as acno,d.trndate as tdate," & _
                        "NVL((select name from transactiontype where code=d.type),'') trntype,d.particulars, " & _
                        "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno," & _
                        " a.openingbalance as opbal,NVL(NVL((select NVL(clearbalance,0) from accountmaster where acno=a.acno)," & _
                        "(select NVL(clearbalance,0) from glpl where acno=a.acno)),0) clbal, case when crdr<4 then amount else 0 end credit," & _
                        "case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                        "a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha,d.TdBatchNumber," & _
                        "d.ScrollId,d.trndate as TrnTemdate,d.valuedate as ValueTemdate from dailytransactions d,accounts a left outer join Customer c " & _
                        "on a.customernumber=c.code  ,accounttype at,branchmaster br " & _
                        "where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                        "and d.authorised=1 and NVL(d.status,0)=0 and (d.type<27 or d.type is null) and d.acno between " & pFromAc & " and " & pToAc & _
                        " and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash
                Else
                    pStrTrnList = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype where code=d.type),'')," & _
                        "d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name," & _
                        "a.customernumber as custno, a.openingbalance as opbal,clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno)," & _
                        "(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0)," & _
                        "a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate," & _
                        "br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId,d.trndate as TrnTemdate,d.valuedate as ValueTemdate into " & strPartyStmtTblName & " from dailytransactions d,accounts a left outer join Customer c " & _
                        "on a.customernumber=c.code , accounttype at,branchmaster br " & _
                        "where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                        "and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null) and d.acno between " & pFromAc & " and " & pToAc & _
                        " and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash
                End If
                If pCloseInd = 0 Then
                    pStrTrnList = pStrTrnList & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                    pStrTrnList = pStrTrnList + " and d.branchcode=" & pBranchCode
                End If
                ' Daily rows that belong to a clearing-slip booking are left out one by one here.
                ' The clearing UNION below brings them back as batch totals, so no slip amount is
                ' counted twice.
                pStrTrnList = pStrTrnList + " and D.auto not in(select dailyauto from clearingslipbooking cs where cs.acno = " _
                                + "D.acno and cs.dailytrndate = D.trndate) "
                ' strTempClg starts as Nothing, which VB concatenates as an empty string, so
                ' without this branch condition it adds nothing to the clearing queries.
                If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                    strTempClg = strTempClg + " and M.branchcode=" & pBranchCode
                End If
                ' Clearing-slip rows. The inner query groups slips by BatchAuto, account and daily
                ' date, sums Amount into ClgBal and keeps the largest dailyAuto and
                ' StmtParticulars. Joining back on that dailyAuto gives one row per batch, with
                ' the summed amount as credit when crdr is below 4 and 0 as debit. Two slips of
                ' 1000 and 2500 in one batch, on daily entries 41 and 42, show as one 3500 row
                ' with recno 42.
                strClgUnion = "Union all Select  m.acno as acno,m.trndate as tdate, " & GetIsNullForSQL() & "((select name from transactiontype where code=m.type),'') trntype, " _
                & " cs.Particulars, m.chequenumber,m.depositnumber,m.crdr,clgBal as amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " _
                & " A.openingbalance as opbal," & GetIsNullForSQL() & "(" & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & _
                "(clearbalance,0) from accountmaster where acno=a.acno)," & _
       "(select " & GetIsNullForSQL() & "(clearbalance,0) from glpl where acno=a.acno)),0) clbal, case when crdr<4 then clgBal else 0 end credit, " _
                & " 0 as debit," & GetIsNullForSQL() & _
               "(a.openingbalance,0) balance,a.basetype as basetype,  " & _
                " a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.TdBatchNumber,m.ScrollId" &
                ",m.trndate as TrnTemdate,m.valuedate as ValueTemdate " & _
                " from (select max(dailyAuto) as DailyAuto ,c.acno,DailyTrnDate,BatchAuto,Sum(c.Amount) as ClgBal ,Max(C.StmtParticulars) as Particulars " & _
                "from clearingslipbooking c,Dailytransactions m where " & _
                " c.acno = m.acno And c.Dailytrndate = m.Trndate And c.dailyauto = m.auto " & _
                " and m.authorised=1 and " & GetIsNullForSQL() & _
                "(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                " and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " and c.acno " & " between " & pFromAc & " and " & pToAc & strTempClg & " group by BatchAuto,c.Acno,DailyTrnDAte) cs, " & _
                " Dailytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                "  where(m.branchcode = br.code And a.actype = at.code And a.currencycode = at.currencycode And m.acno = a.acno) " & _
                "  and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                "  and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & _
                " and cs.acno = m.acno and cs.dailytrndate = m.trndate  " & _
                strTempClg & " and cs.dailyauto = m.auto "

                ' The clearing UNION is appended to the daily part, so it runs inside the same
                ' CREATE TABLE or INTO statement.
                pStrTrnList = pStrTrnList + strClgUnion


                ' Monthly part, built on the same rules as the daily one: clearing-slip entries
                ' are excluded individually and re-added per batch. Unlike the DAB variant, there
                ' is no value-date test; only trndate inside the range counts.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The empty Then branch leaves out CREATE TABLE when a daily part will
                        ' precede this select and create the table.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                        Else
                            strSqlUnion = "Create Table " & strPartyStmtTblName & " as "
                        End If
                        strSqlUnion = strSqlUnion & " Select m.acno as acno,m.trndate as tdate,NVL((select name from transactiontype where code=m.type),'') trntype," & _
                              "m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno," & _
                           " m.openingbalance as opbal,m.closingbalance as clbal,case when crdr<4 then amount else 0 end credit," & _
                           "case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                           "a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.TdBatchNumber,m.ScrollId,m.trndate as TrnTemdate,m.valuedate as ValueTemdate "
                        strSqlUnion = strSqlUnion + " from monthlytransactions m,accounts a left outer join Customer c " & _
                            "on a.Customernumber=c.code ,accounttype at,branchmaster br where m.branchcode=br.code and " & _
                            " a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 and " & _
                             "NVL(m.status,0)=0 and (m.type<27 or m.type is null) and m.acno between " & pFromAc & " and " & pToAc & " " & _
                            "and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " " _
                            & "and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                        If pCloseInd = 0 Then
                            strSqlUnion = strSqlUnion & " and nvl(a.status,0)<>9"
                        End If
                    Else
                        strSqlUnion = "select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype where code=m.type),'')," & _
                           "m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name," & _
                           "a.customernumber as custno, m.openingbalance as opbal,m.closingbalance as clbal,credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0)," & _
                           "a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.TdBatchNumber,m.ScrollId,m.trndate as TrnTemdate,m.valuedate as ValueTemdate "
                        ' The empty Then branch leaves out INTO when a daily part will precede
                        ' this select.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                        Else
                            strSqlUnion = strSqlUnion + " into " & strPartyStmtTblName
                        End If
                        strSqlUnion = strSqlUnion + " from monthlytransactions m,accounts a left outer join Customer c " & _
                            "on a.Customernumber=c.code ,accounttype at,branchmaster br where m.branchcode=br.code  and " & _
                            " a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 and " & _
                             "IsNull(m.status,0)=0 and (m.type<27 or m.type is null) and m.acno between " & pFromAc & " and " & pToAc & " " & _
                            "and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " " _
                            & "and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                        If pCloseInd = 0 Then
                            strSqlUnion = strSqlUnion & " and IsNull(a.status,0)<>9"
                        End If
                    End If
                    If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                        strSqlUnion = strSqlUnion + " and m.branchcode=" & pBranchCode
                    End If
                    strSqlUnion = strSqlUnion + " and M.auto not in(select dailyauto from clearingslipbooking cs where cs.acno = " _
                                    + "M.acno and cs.dailytrndate = M.trndate) "
                    If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                        strTempClg = strTempClg + " and M.branchcode=" & pBranchCode
                    End If
                    ' Monthly clearing union. Unlike the daily one, it takes opbal and clbal from
                    ' the monthly row, and it limits both the grouping and the outer rows to
                    ' trndate inside the range.
                    strClgUnion = "Union all Select  m.acno as acno,m.trndate as tdate, " & GetIsNullForSQL() & "((select name from transactiontype where code=m.type),'') trntype, " _
                    & " CS.Particulars, m.chequenumber,m.depositnumber,m.crdr,clgBal as amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " _
                    & " m.openingbalance as opbal,m.closingbalance as clbal, case when crdr<4 then clgBal else 0 end as credit, " _
                    & " 0 as debit," & GetIsNullForSQL() & "(a.openingbalance,0) as balance,a.basetype as basetype,  " & _
                    " a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.TdBatchNumber,m.ScrollId,m.trndate as TrnTemdate,m.valuedate as ValueTemdate " & _
                    " from (select max(dailyAuto) as DailyAuto ,c.acno,DailyTrnDate,BatchAuto,Sum(c.Amount) as ClgBal,Max(C.StmtParticulars) as Particulars " & _
                    "from clearingslipbooking c,Monthlytransactions m where " & _
                    " c.acno = m.acno And c.Dailytrndate = m.Trndate And c.dailyauto = m.auto " & _
                    " and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                    " and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & _
                    " and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and c.acno " & " between " & pFromAc & " and " & pToAc & strTempClg & " group by BatchAuto,c.Acno,DailyTrnDAte) cs, " & _
                    " Monthlytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                    "  where(m.branchcode = br.code And a.actype = at.code And a.currencycode = at.currencycode And m.acno = a.acno) " & _
                    "  and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                    "  and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & _
                    " and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and cs.acno = m.acno and cs.dailytrndate = m.trndate  " & _
                    strTempClg & " and cs.dailyauto = m.auto "
                    strSqlUnion = strSqlUnion + strClgUnion
                End If
                ' Same three combinations as GetPartyStatementForDab decide whether the daily
                ' part, the monthly part or both are staged.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    strSqlUL = pStrTrnList
                    strSqlUnion = ""
                End If
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then strSqlUL = pStrTrnList
                If strSqlUnion <> "" Then
                    If strSqlUL <> "" Then
                        strSqlUL = strSqlUL & " UNION ALL " & strSqlUnion
                    Else
                        strSqlUL = strSqlUnion
                    End If
                End If
                strSqlUL = strSqlUL & " order by acno,tdate,recno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                ' The read-back prefixes every staged column with the literal FromDate and keeps
                ' the staging order of account, date and entry.
                strSqlUL = "select '" & pFromDate.ToString("yyyy-MM-dd") & "' as  FromDate,t.* from " & strPartyStmtTblName & " t order by acno,tdate,recno"
            End If
            rsData = Me.OpenDataTable(strSqlUL, "", True)
            Return rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAcForEVBEFEN", g_modName, True)
        Finally
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                If strPartyStmtTblName.Trim <> "" Then DropTableExist(strPartyStmtTblName, True)
            End If
        End Try
    End Function
    ''' <summary>
    ''' One header row for loan account dblAcNo: account and account type, loan details with
    ''' region-calendar dates, the interest rate of the rate-type 2 row whose period contains
    ''' mWorkingDate, the customer address, the first guarantor and the first limit. The guarantor
    ''' and limit subqueries return a single row through TOP 1 on SQL Server or rownum &lt; 2 on
    ''' Oracle, inserted through dtTopOneSql and closeBracket.
    ''' </summary>
    Public Function GetLoanRecordForStatementPeldavo(ByVal dblAcNo As Double, Optional ByVal mWorkingDate As Object = Nothing) As DataTable
        Dim rsData As DataTable = Nothing : Dim strSql As String, closeBracket As String, dtTopOneSql As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                closeBracket = " and rownum < 2 " : dtTopOneSql = " "
            Else
                closeBracket = " " : dtTopOneSql = " top 1 "
            End If
            ' Freq divides InstFrequency by 30, so 90 gives 3. InstallmentType 1 reads
            ' "Normal-Uniform", 2 "Normal-UnEven", and anything else, null included, "Equated".
            ' intRateMaster is an inner join, so no row comes back when no rate-type 2 period
            ' covers the working date.
            strSql = "select a.acno, a.customernumber,a.Name as AcName,a.StatementDate,at.alphacode,at.AccountName as AcTypeDescr, " &
                " a.OpeningBalance,a.OpeningDate,l.FirstInstDate,l.LoanMaturityDate,l.NumberOfInst, r.RegionDate as rOpeningDate, r1.RegionDate as rLoanMaturityDate, i.Rate1 as IntRate, " & _
                " " & GetIsNullForSQL() & "(l.InstFrequency,0)/30 Freq, l.InstallmentType, " & _
                " case " & GetIsNullForSQL() & "(l.InstallmentType,0) when 1 then 'Normal-Uniform' when 2 then 'Normal-UnEven' else 'Equated' end InstTypeDescr, " & _
                " " & GetIsNullForSQL() & "(a.currencycode,'') as Currencycode,a.BranchCode,a.BaseType, " & _
                " " & GetIsNullForSQL() & "(AllowAccessFromOtherBranch,0) as AllowAccessFromOtherBranch,ProcessOver, " & _
                " c.ResPhone1, c.CellPhone," & _
                GetIsNullForSQL() & "(c.ResAddress1,'') as CAddress1," & _
                GetIsNullForSQL() & "(c.ResAddress2,'') as CAddress2," & _
                GetIsNullForSQL() & "(c.ResAddress3,'') as CAddress3, " & _
                GetIsNullForSQL() & "(c.ResCity,'') as CCity, " & _
                GetIsNullForSQL() & "(c.ResPin,'') as CPin, " & _
                " G.GuaranterName, G.GAddress1, G.GAddress2," & _
                "G.GAddress3, G.GCity, GPin,  LM.sBaseDescr, LM.LimitNature, LM.lnDescr, LM.snDescr " & _
                " from customer c,AccountType at, " & _
                " loandetails l Left outer join RegionDateMst r1 on l.LoanMaturityDate=r1.EnglishDate, intRateMaster  i, Accounts a Left outer join RegionDateMst r on a.OpeningDate=r.EnglishDate " & _
                " left outer join   " & _
                "(select " & dtTopOneSql & " sa.acno, c1.name as GuaranterName," & _
                GetIsNullForSQL() & "(c1.ResAddress1,'') as GAddress1," & _
                GetIsNullForSQL() & "(c1.ResAddress2,'') as GAddress2," & _
                GetIsNullForSQL() & "(c1.ResAddress3,'') as GAddress3, " & _
                GetIsNullForSQL() & "(c1.ResCity,'') as GCity, " & _
                GetIsNullForSQL() & "(c1.ResPin,'') as GPin " & _
                " from customer c1,suretyaccount  sa, suretymaster sn  " & _
                " where sa.acno=" & dblAcNo & " and sa.suretycode=sn.auto and sn.custno=c1.code  and sn.status<>9 and sa.status<>9 " & closeBracket &
                ") G on g.acno=a.acno  " & _
                " left outer join   " & _
                "(select " & dtTopOneSql & " lt.acno,lt.limitnumber, " & _
                "lt.limitnature,lt.securitycode,lt.securitybasecode,sb.Descr as sBaseDescr,ln.lnDescr,sn.snDescr " & _
                " from limitaccount lt " & _
                " left outer join  securitybasetype sb on lt.securitybasecode=sb.code " & _
                " left outer join  (" & GetSubQueryForLangDesc("securitynature", "Descr", "snDescr", "Code") & ") sn on lt.securitycode=sn.code " & _
                " left outer join  (" & GetSubQueryForLangDesc("limitnature", "Descr", "lnDescr", "Code") & ") ln on lt.limitnature=ln.code " & _
                " where lt.acno=" & dblAcNo & " " & closeBracket &
                ") LM on a.acno=LM.AcNo " & _
                " where a.customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode  and a.acno = l.acno And a.acno = i.acno And i.ratetype = 2 and a.acno=" & dblAcNo & " and '" & GetDateStringForSQL(CDate(mWorkingDate), False) & "' " & _
                " between i.startingdate and i.endingdate "
            rsData = Me.OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRecordForStatementPeldavo", g_modName, True)
        End Try
        Return rsData
    End Function
    ''' <summary>
    ''' Loan statement rows for dblAcNo, with received and due splits from trnLoandetails. dtBal
    ''' receives the totals of those splits before the range. OptionId picks the range from the
    ''' branch's working date: 1 the working date itself; 2 from StatementDate or OpeningDate to the
    ''' day before; 3 from the first of the previous month to the day before; 4 the given FromDate
    ''' and ToDate; 5 from OpeningDate to the day before; 6 the last transaction date. The chosen
    ''' dates are written back through FromDate and ToDate.
    ''' </summary>
    Public Function GetLoanStatementForPeldavo(ByVal iBranchId As Integer, ByVal dblAcNo As Long, ByVal OptionId As Short, ByRef dtBal As DataTable, Optional ByRef FromDate As Object = Nothing, Optional ByRef ToDate As Object = Nothing, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0, Optional ByVal StatementDate As Object = Nothing, Optional ByVal OpeningDate As Object = Nothing, Optional ByVal OpeningBalance As Decimal = 0) As DataTable
        Dim varWorkingDate As Date, varActualLastTrnDate As Date, varFromDate As Date, varToDate As Date
        Dim blnReportServerEnable As Boolean
        Dim rs As DataTable, bfShort As Short
        Dim OBJDBAPARAM As dBankParameters, objBranchMaster As dBranchMaster
        Dim strSql As String = "", strTr As String = ""
        Dim strSql1 As String = "", strTr1 As String = ""
        Dim dtDailyLoan As DataTable = Nothing, dtMonthlyLoan As DataTable = Nothing
        Try
            objBranchMaster = New dBranchMaster
            ' WorkingDate and LastTrnDate come from the branch record. With no row, both keep
            ' Date's default value.
            rs = objBranchMaster.GetRecord(iBranchId, Nothing)
            If rs.Rows.Count <> 0 Then
                varWorkingDate = rs.Rows(0)("WorkingDate")
                varActualLastTrnDate = GetDateFromDB(rs.Rows(0)("LastTrnDate"))
            End If
            If OptionId = 4 Then
                varFromDate = CDate(FromDate)
                varToDate = CDate(ToDate)
            End If
            If OptionId = 6 Then
                ' OptionId 6 falls back from the branch's last transaction date to the latest date
                ' in monthlytransactions, and then to the working date.
                If IsDBNull(varActualLastTrnDate) OrElse IsDateNull(varActualLastTrnDate) Then
                    varActualLastTrnDate = CDate(ExecuteScalar("Select Max(trndate) from monthlytransactions", True))
                End If
                If IsDBNull(varActualLastTrnDate) OrElse IsDateNull(varActualLastTrnDate) Then
                    varFromDate = varWorkingDate : varToDate = varWorkingDate
                Else
                    varFromDate = varActualLastTrnDate : varToDate = varActualLastTrnDate
                End If
            End If
            If OptionId = 2 Then
                If StatementDate IsNot Nothing Then
                    varFromDate = CDate(StatementDate)
                ElseIf OpeningDate IsNot Nothing Then
                    varFromDate = CDate(OpeningDate)
                Else
                    varFromDate = varWorkingDate
                End If
                ' The to-date is the day before the working date; a working date on the 10th gives
                ' the 9th.
                varToDate = DateAdd(DateInterval.Day, -1, varWorkingDate)
            End If
            If OptionId = 5 Then
                If OpeningDate IsNot Nothing Then
                    varFromDate = CDate(OpeningDate)
                Else
                    varFromDate = varWorkingDate
                End If

                varToDate = DateAdd(DateInterval.Day, -1, varWorkingDate)
            End If
            If OptionId = 3 Then
                bfShort = CShort(Month(DateAdd(DateInterval.Month, 0, varWorkingDate)))
                ' From-date is the first of the previous month: a working date on the 15th gives
                ' the 1st of the month before. That date is always earlier, so the to-date becomes
                ' the 14th.
                varFromDate = varWorkingDate.AddMonths(-1)
                varFromDate = New Date(varFromDate.Year, varFromDate.Month, 1)
                varToDate = varWorkingDate
                If varFromDate < varWorkingDate Then varToDate = DateAdd(DateInterval.Day, -1, varWorkingDate)
            End If
            If OptionId = 1 Then varFromDate = varWorkingDate : varToDate = varWorkingDate
            ' Base query: monthly entries of type below 30, null, or 45, each joined to its
            ' trnLoandetails split by DailyAuto, trndate and branch. Region dates, the transaction
            ' type name and the interestmaster row of intNature 1 effective on that date within
            ' the range are attached.
            strSql = "Select m.trndate,m.auto as recno,m.crdr,m.type as ttype," &
                "m.Particulars,m.amount," &
                GetIsNullForSQL() & "(l.RecPrinciple,0) as RecPrinciple," &
                GetIsNullForSQL() & "(l.RecInterest,0) as RecInterest," &
                GetIsNullForSQL() & "(l.recPenal,0) as recPenal," &
                GetIsNullForSQL() & "(l.RecCharges,0) as RecCharges," &
                GetIsNullForSQL() & "(l.Principle,0) as DuePrinciple," &
                GetIsNullForSQL() & "(l.DueInterest,0) as DueInterest," &
                GetIsNullForSQL() & "(l.DuePenal,0) as DuePenal," &
                GetIsNullForSQL() & "(l.DueCharges,0) as DueCharges," &
                "r.RegionDate as rTrnDate,r1.RegionDate as rValueDate," &
                "m.acno,m.BranchCode,m.Status,m.ScrollID,m.CurrencyCode,m.Authorised, " &
                "m.TransactionCode,m.VoucherType,m.vouchertakenfrom," &
                "m.entrynode,m.Operator,m.tdbatchnumber,m.ChequeNumber,m.valuedate,tp.name as trntype,im.intapplydate " & _
                " from trnLoandetails l, Accounts a, " &
                "Monthlytransactions m Left outer join RegionDateMst r on m.trndate=r.EnglishDate Left outer join RegionDateMst r1 on " &
                "m.valuedate=r1.EnglishDate Left Outer Join transactiontype tp on m.type = tp.code " &
                 " left outer join interestmaster im on m.acno = im.acno and m.trndate = im.effdate and im.intNature=1 and im.effdate between '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' " &
                " where l.DailyAuto=m.auto and l.trndate=m.trndate and l.branchcode=m.branchcode  " &
                "and m.authorised=1 and " & GetIsNullForSQL() & "(l.status,0)=0 and " & GetIsNullForSQL() & "(m.status,0)=0  and m.acno=a.acno " &
                " and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & ""
            ' Same branch restriction as the statement methods, using only the first threshold.
            If dblAcNo > 9999001000000.0# AndAlso iBranchId <> HOBRANCHCODE Then strSql = strSql & " and m.branchcode = " & iBranchId

            ' pNotDispIntProVch 1 hides type 26 entries from every part, since it is applied
            ' before the base query is copied.
            If pNotDispIntProVch = 1 Then strSql = strSql & " and " & GetIsNullForSQL() & "(m.Type,0) <> 26 "

            ' strTr copies the base before the value-date split. strSql keeps entries posted on
            ' their value date and selects them by trndate; strTr keeps back-valued entries and
            ' selects them by valuedate. An entry posted on the 12th with value date the 5th falls
            ' in a range from the 1st to the 10th through strTr.
            strTr = strSql
            strSql = strSql & " and (m.valuedate is null or m.valuedate=m.trndate) "

            strTr = strTr & " and (m.valuedate is not null and m.valuedate<>m.trndate) "

            ' Daily copies are made by replacing the table name. String.Replace is case-sensitive
            ' and matches the "Monthlytransactions" spelling used in FROM. Both daily queries are
            ' then limited to trndate equal to the working date.
            strSql1 = strSql.Replace("Monthlytransactions", "DailyTransactions")
            strTr1 = strTr.Replace("Monthlytransactions", "DailyTransactions")

            strSql = strSql & " and m.trndate between '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' "
            strTr = strTr & " and m.valuedate between '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "' "

            strSql1 = strSql1 & " and m.trndate = '" & GetDateStringForSQL(varWorkingDate, False) & "' "
            strTr1 = strTr1 & " and m.trndate = '" & GetDateStringForSQL(varWorkingDate, False) & "' "

            OBJDBAPARAM = New dBankParameters
            ' This flag decides whether monthly rows are read through the reporting-server
            ' connection or in one combined query.
            blnReportServerEnable = OBJDBAPARAM.IsReportingServerEnable()
            ' --- if from-date is less than working date
            If varFromDate < varWorkingDate Then
                If blnReportServerEnable Then

                    strSql = strSql & " UNION ALL " & strTr
                    dtMonthlyLoan = OpenDataTableForReportingServer(strSql, "", True)

                    ' Daily rows are added only when the range reaches the working date.
                    If (varToDate >= varWorkingDate) Then
                        strSql1 = strSql1 & " UNION ALL " & strTr1
                        dtDailyLoan = OpenDataTable(strSql1, "", True)

                        ' If the monthly read came back empty or missing, the daily table becomes
                        ' the result. Otherwise Merge appends its rows; the columns line up
                        ' because both come from the same query text.
                        If IsNothing(dtMonthlyLoan) OrElse dtMonthlyLoan.Rows.Count = 0 Then
                            dtMonthlyLoan = dtDailyLoan
                        ElseIf Not dtDailyLoan Is Nothing Then
                            dtMonthlyLoan.Merge(dtDailyLoan)
                            dtMonthlyLoan.AcceptChanges()
                        End If
                    End If
                Else
                    strSql = strSql & " UNION ALL " & strTr
                    If (varToDate >= varWorkingDate) Then
                        strSql = strSql & " UNION ALL " & strSql1 & " UNION ALL " & strTr1
                    End If
                    dtMonthlyLoan = OpenDataTable(strSql, "Dailytransactions", True)
                End If
            Else ' -- if from-date is not less than working date
                ' A range starting on or after the working date reads only the daily rows for the
                ' working date.
                strSql = strSql1 & " UNION ALL " & strTr1
                dtMonthlyLoan = OpenDataTable(strSql, "Dailytransactions", True)
            End If

            ' Totals before the range come from monthlytransactions only. The ZALLETOKar variant
            ' inner-joins RegionDateMst, so days without a region date are left out of its totals.
            If getBankNature() = EnumClass.BankNatureEnum.ZALLETOKar Then
                strSql = "select " & GetIsNullForSQL() & "(sum(RecPrinciple),0) as tRecPrinciple," &
                GetIsNullForSQL() & "(sum(RecInterest),0) as tRecInterest," &
                GetIsNullForSQL() & "(sum(RecPenal),0) as tRecPenal," &
                GetIsNullForSQL() & "(sum(RecCharges),0) as tRecCharges," &
                GetIsNullForSQL() & "(sum(Principle),0) as tDuePrinciple," &
                GetIsNullForSQL() & "(sum(DueInterest),0) as tDueInterest," &
                GetIsNullForSQL() & "(sum(DuePenal),0) as tDuePenal," &
                GetIsNullForSQL() & "(sum(DueCharges),0) as tDueCharges from trnLoandetails l, monthlytransactions d , RegionDateMst r" & _
                " where d.trndate = r.EnglishDate And l.DailyAuto = d.auto" + _
                " And l.trndate = d.trndate And l.branchcode = d.branchcode and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0 and " & GetIsNullForSQL() & "(l.status,0)=0 " & _
                                " and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & "and d.trndate<'" & GetDateStringForSQL(varFromDate, False) & "'"
            Else
                ' Totals of each split over monthly entries before the from-date, with the same
                ' type and status filters as the statement rows. dtBal thus holds one row of
                ' brought-forward amounts, each 0 when nothing matches.
                strSql = "select " & GetIsNullForSQL() & "(sum(RecPrinciple),0) as tRecPrinciple," &
                GetIsNullForSQL() & "(sum(RecInterest),0) as tRecInterest," &
                GetIsNullForSQL() & "(sum(RecPenal),0) as tRecPenal," &
                GetIsNullForSQL() & "(sum(RecCharges),0) as tRecCharges," &
                GetIsNullForSQL() & "(sum(Principle),0) as tDuePrinciple," &
                GetIsNullForSQL() & "(sum(DueInterest),0) as tDueInterest," &
                GetIsNullForSQL() & "(sum(DuePenal),0) as tDuePenal," &
                GetIsNullForSQL() & "(sum(DueCharges),0) as tDueCharges from trnLoandetails l, monthlytransactions d  " & _
                "where l.DailyAuto = d.auto And l.trndate = d.trndate And l.branchcode = d.branchcode and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0 and " & GetIsNullForSQL() & "(l.status,0)=0 " & _
                                " and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & "and d.trndate<'" & GetDateStringForSQL(varFromDate, False) & "'"
            End If
            dtBal = OpenDataTable(strSql, "", True)
            ' The ByRef write-back lets the caller show the range actually used, which matters for
            ' the computed options 1, 2, 3, 5 and 6.
            FromDate = varFromDate : ToDate = varToDate
            If Not dtMonthlyLoan Is Nothing Then
                If dtMonthlyLoan.Rows.Count > 0 Then
                    dtMonthlyLoan.AcceptChanges()
                    ' Sorting through DefaultView and ToTable returns a new table ordered by
                    ' trndate and recno, which also interleaves merged daily rows with monthly
                    ' ones.
                    dtMonthlyLoan.DefaultView.Sort = "trndate,recno"
                    dtMonthlyLoan = dtMonthlyLoan.DefaultView.ToTable
                End If
            End If
            Return dtMonthlyLoan
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanStatementForPeldavo", g_modName, True)
        Finally

            If dtDailyLoan IsNot Nothing Then
                dtDailyLoan.Clear()
                dtDailyLoan.Dispose()
                dtDailyLoan = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Binds a loan statement to its report: dtStmt feeds the main table and dt the
    ''' PeldavoLoanStatementSub.rpt subreport. Returns Nothing when the layout cannot be loaded.
    ''' </summary>
    Public Function GetLoanStatementForPeldavoReport(ByRef dt As DataTable, ByRef dtStmt As DataTable, ByVal varFromDate As Date, ByVal varToDate As Date, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oclsCallReport As New clsCallReport
        Dim mReportTitle As String = ""
        Try
            If Not oclsCallReport.GetReport(EnumClass.ReportId.PeldavoLoanStatementReport, EnumClass.RptFileTypeEnum.CrystalReport, True) Then Return Nothing
            ' The EN-US culture keeps month abbreviations in English, so April prints as Apr
            ' whatever the thread culture is.
            mReportTitle = "Loan Statement Report Between Date : " + varFromDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")) + " and " + varToDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US"))

            oclsCallReport.m_Report.Database.Tables(0).SetDataSource(dtStmt)
            oclsCallReport.m_Report.Subreports("PeldavoLoanStatementSub.rpt").Database.Tables(0).SetDataSource(dt)
            ' The text objects are filled inside their own Try with an empty Catch, so a layout
            ' lacking one of them still produces the report.
            Try
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mReportTitle
                ' The footer shows mWorkingDate with the current clock time, not the machine's
                ' date.
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " + mWorkingDate.ToString("dd/MM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " + UserID + " / " + CStr(TerminalId)
            Catch ex As Exception

            End Try
            GetLoanStatementForPeldavoReport = oclsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanStatementForPeldavoReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fixed-deposit ledger report for vAcNo. The subreport gets deposit master, customer, nominee,
    ''' operation mode and payout account details. The main table gets principal (type 3) and
    ''' interest (types 21 and 26) entries with running totals.
    ''' </summary>
    Public Function GetFDLedgerForPeldavoReport(ByVal vAcNo As Double, ByVal varFromDate As Date, ByVal varToDate As Date, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oclsCallReport As New clsCallReport
        Dim strSql As String, strTr As String = "", mReportTitle As String = ""
        Dim rs As DataTable = Nothing, rsTemp As DataTable = Nothing
        Dim rRecPrinciple As Decimal = 0, rRecInterest As Decimal = 0, rDuePrinciple As Decimal = 0, rDueInterest As Decimal = 0
        Try
            If Not oclsCallReport.GetReport(EnumClass.ReportId.FDLedgerForPeldavo, EnumClass.RptFileTypeEnum.CrystalReport, True) Then Return Nothing
            ' InstTypeDescr maps interestFrequency 1 to 4 onto Month, Quarter, Half Year and Year,
            ' followed by " End". The range and its region dates are added as literal columns for
            ' the header.
            strSql = " select a.acno, a.customernumber,a.Name as AcName,a.StatementDate,at.alphacode,at.AccountName as AcTypeDescr," & _
            "a.OpeningBalance,a.OpeningDate,D.DepositDate OpeningDate,r.RegionDate as rOpeningDate,D.MaturityDate ,r1.RegionDate as rMaturityDate," & _
            " D.PeriodMonth,D.InterestRate,D.PaymentMode,D.DepositAmount,D.InterestPaid,D.InterestAmount," & _
            " nm.name nomineename,OM.Descr OprMode,IPD.PayToAcNo, (case " & GetIsNullForSQL() & "(interestFrequency,0)" & _
            " when 1 then 'Month' when 2 then 'Quarter' when 3 then 'Half Year' when 4 then 'Year' end) + ' End' InstTypeDescr," & GetIsNullForSQL() & "(a.currencycode,'') as Currencycode," & _
            "a.BranchCode,a.BaseType," & _
            "c.ResPhone1, " & GetIsNullForSQL() & "(c.ResAddress1,'') as CAddress1," & _
            GetIsNullForSQL() & "(c.ResAddress2,'') as CAddress2," & _
            GetIsNullForSQL() & "(c.ResAddress3,'') as CAddress3," & _
            GetIsNullForSQL() & "(c.ResCity,'') as CCity, " & _
            GetIsNullForSQL() & "(c.ResPin,'') as CPin," & _
             GetIsNullForSQL() & "(c.ResPhone1,0) as CResPhone1,'" & GetDateStringForSQL(varFromDate, False) & "' fromDate,'" & GetDateStringForSQL(varToDate, False) & "' toDate" & _
            ",(select regiondate from regiondatemst where englishdate='" & GetDateStringForSQL(varFromDate, False) & "') rFromDate,(select regiondate from regiondatemst where englishdate='" & GetDateStringForSQL(varToDate, False) & "') rToDate " & _
            " from customer c,AccountType at,Accounts a left outer join operationmode OM on a.operationmode = OM.Code , " & _
            "DepositMaster D Left outer join RegionDateMst r on D.DepositDate=r.EnglishDate Left outer join RegionDateMst r1 on D.MaturityDate=r1.EnglishDate" & _
            " left outer join nominees nm on D.acno = nm.acno left outer join interestPaymentDetail IPD on D.acno = IPD.acno and " & GetIsNullForSQL() & "(intmat,0)=0 where(A.acno = D.Acno And a.customernumber = c.code And a.actype = at.code And a.currencycode = at.currencycode) and a.acno=" & vAcNo
            rsTemp = OpenDataTable(strSql, "", True)


            ' Entry split: crdr 3 is credit and 6 is debit. For type 3 the amount lands in
            ' crPrincipal or drPrincipal, for types 21 and 26 in crInterest or drInterest, and
            ' other combinations stay null. Type 21 with crdr 3 and amount 250 gives crInterest
            ' 250.
            strSql = "Select m.trndate,m.auto as recno,m.crdr,m.type as ttype," & _
                "m.Particulars,m.amount," & _
               " case m.type when  3 then (case m.crdr when 3 then m.amount end) end crPrincipal," & _
               " case m.type when  3 then (case m.crdr when 6 then m.amount end) end drPrincipal," & _
               " case when  (m.type=21 or m.type=26) then (case m.crdr when 3 then m.amount end) end crInterest," & _
               " case when  (m.type=21 or m.type=26) then (case m.crdr when 6 then m.amount end) end drInterest ," & _
               "r.RegionDate as rTrnDate,r1.RegionDate as rValueDate," & _
                "m.acno,m.valuedate,tp.name as trntype from Depositmaster D, Accounts a, " & _
                " Monthlytransactions m Left outer join RegionDateMst r on m.trndate=r.EnglishDate  Left outer join RegionDateMst r1 on " & _
                "m.valuedate=r1.EnglishDate  Left Outer Join transactiontype tp on m.type = tp.code  " & _
                " where d.branchcode = m.branchcode and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0  and m.acno=a.acno  and d.acno=m.acno " & _
                " and m.type in (3,21,26) and m.acno in (" & vAcNo & ")" & _
                " and (m.valuedate is null or m.valuedate=m.trndate) " & _
                " and m.trndate between '" & GetDateStringForSQL(varFromDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "'"

            ' The daily copy keeps the same trndate range. The ORDER BY after UNION ALL sorts both
            ' parts together by trndate.
            strTr = strSql.Replace("Monthlytransactions", "DailyTransactions")
            strSql = strSql & " UNION ALL " & strTr & " order by trndate "
            rs = OpenDataTable(strSql, "", True)

            ' Running totals are added as columns and filled in row order, so they follow the
            ' trndate order of the query.
            rs.Columns.Add(New DataColumn("rRecPrinciple", GetType(Decimal)))
            rs.Columns.Add(New DataColumn("rRecInterest", GetType(Decimal)))
            rs.Columns.Add(New DataColumn("rDuePrinciple", GetType(Decimal)))
            rs.Columns.Add(New DataColumn("rDueInterest", GetType(Decimal)))
            ' Each row adds its own amounts, counting null as 0, to the previous running total.
            ' Rows with crPrincipal 10000 and then crInterest 250 give rRecPrinciple 10000 and
            ' 10000, and rRecInterest 0 and 250.
            For Each row As DataRow In rs.Rows

                row("rRecPrinciple") = rRecPrinciple + IIf(IsDBNull(row("crPrincipal")), 0, row("crPrincipal"))
                row("rRecInterest") = rRecInterest + IIf(IsDBNull(row("crInterest")), 0, row("crInterest"))

                row("rDuePrinciple") = rDuePrinciple + IIf(IsDBNull(row("drPrincipal")), 0, row("drPrincipal"))
                row("rDueInterest") = rDueInterest + IIf(IsDBNull(row("drInterest")), 0, row("drInterest"))

                rRecPrinciple = row("rRecPrinciple") : rRecInterest = row("rRecInterest")
                rDuePrinciple = row("rDuePrinciple") : rDueInterest = row("rDueInterest")

            Next
            mReportTitle = "FIXED DEPOSIT LEDGER"
            oclsCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
            ' The deposit header rows read earlier go to the subreport; the ledger rows feed the
            ' main table.
            oclsCallReport.m_Report.Subreports("PeldavoFDLedgerStatementSub.rpt").Database.Tables(0).SetDataSource(rsTemp)
            ' Same fault-tolerant header fill as the loan statement report.
            Try
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mReportTitle
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " + mWorkingDate.ToString("dd/MM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
                CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " + UserID + " / " + CStr(TerminalId)
            Catch ex As Exception

            End Try
            GetFDLedgerForPeldavoReport = oclsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDLedgerForPeldavoReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same staging flow as GetPartyStatementForDab without the mGSCBCFA modes: monthly rows always
    ''' need a null value date or one equal to trndate. mNewSDayPro nonzero also drops types 21 and
    ''' 26 from both parts; type 21 is left out while type 5 stays. The daily part inner-joins
    ''' dailytransactions, so accounts without entries do not appear.
    ''' </summary>
    Public Function GetWrittenOffInterest(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date,
                                            ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date,
                                            ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean,
                                            ByVal pTerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pUserId As Integer = 0, Optional ByVal mNewSDayPro As Short = 0) As DataTable
        Dim strSql1, strPartyStmtTblName As String
        Dim strSqlUnion As String = ""
        Dim strSqlUL As String = ""
        Dim rsData As New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strPartyStmtTblName = "#PartyStmtTempDAB1" + CStr(pTerminalId) + CStr(pUserId)
            Else
                strPartyStmtTblName = "PartyStmtTempDAB1" + CStr(pTerminalId) + CStr(pUserId)
            End If
            ' On Oracle the Finally block drops this table on exit. This drop also clears a table left by the
            ' previous call under the same name.
            DropTableExist(strPartyStmtTblName, True)
            If pOnlyNillTrnAc Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Nil-transaction rows as in the DAB variant. On SQL Server, tdate holds
                    ' pToDate in VB's default text form.
                    strSqlUL = "select a.acno,'" & pToDate & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," & _
                                "0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                                "opbal=isnull((select top 1 isnull(openingbalance,0) from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate),a.openingbalance), " & _
                                "clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                                "a.currencycode,at.alphacode,at.AccountName, at.code as atype,'' as ValueDate into " & strPartyStmtTblName & _
                                             " from accounts a,accounttype at  " & _
                                             " where a.actype=at.code and a.currencycode=at.currencycode and  " & _
                                             " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc & " "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSqlUL = " create table " & strPartyStmtTblName & " AS " & _
                                " select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber," & _
                                "0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                                "nvl((select openingbalance from (select  nvl(openingbalance,0) as openingbalance from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate) where rownum <2),a.openingbalance) as opbal, " & _
                                "nvl(a.openingbalance,0) as clbal,0 as credit,0 as debit, nvl(a.openingbalance,0) as balance,a.basetype as basetype, a.currencycode,at.alphacode ,at.AccountName ,at.code as atype,'' as ValueDate  " & _
                                "from accounts a,accounttype at   where a.actype=at.code and Upper(a.currencycode)=Upper(at.currencycode) and  " & _
                                 " a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.acno between " & pFromAc & " and " & pToAc & " "
                End If
                If pCloseInd = 0 Then
                    strSqlUL = strSqlUL & " and  " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                strSqlUL = strSqlUL & " order by acno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                strSqlUL = "update " & strPartyStmtTblName & " set clbal=opbal"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                strSqlUL = "select * from " & strPartyStmtTblName & " order by acno,tdate,recno"
            Else
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' IIf supplies the type filter text. With mNewSDayPro 0, only the rule of type
                    ' below 27 or null applies.
                    strSql1 = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype  where code=d.type),''),d.particulars, Isnull(t.ChequeNo,d.chequenumber) as chequenumber,d.depositnumber,d.crdr,d.amount, " & _
                              "d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal,  " & _
                              "clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno), " & _
                              "(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), credit=case when crdr<4 " & _
                              " then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0), " & _
                              " a.basetype as basetype, a.currencycode,at.alphacode ,at.AccountName ,a.EefcaPer, at.code as atype,d.ValueDate, " & _
                              " br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId" & _
                              " into " & strPartyStmtTblName & " " & _
                              " from dailytransactions d left outer join  TrnSpl t  on d.Auto =t.TrnNo and t.TrnDate = d.TrnDate and t.BranchCOde = d.BranchCOde  ,  " & _
                              " accounts a,accounttype at,branchmaster br  " & _
                              " " & _
                              " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                              " and d.authorised=1 and IsNull(d.status,0)=0 and " & IIf(mNewSDayPro = 0, " (d.type<27 or d.type is null)", " ((d.type<27 or d.type is null) and d.type <>21 and d.type <> 26) ") & " " & _
                              " and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSql1 = " Create Table  " & strPartyStmtTblName & " As  select d.acno as acno,d.trndate as tdate,(select name from transactiontype " & _
                              " where code=d.type) as trntype,d.particulars," & _
                              " nvl(t.ChequeNo,d.chequenumber) as chequenumber,d.depositnumber,d.crdr,d.amount," & _
                              " d.auto as recno,d.branchcode,a.name,a.customernumber as custno," & _
                              " a.openingbalance as opbal, " & _
                              " nvl((select nvl(clearbalance,0) from accountmaster where acno=a.acno)," & _
                              " (select nvl(clearbalance,0) from glpl where acno=a.acno)) as clbal,case when crdr<4 then amount else 0 end as credit, " & _
                              " case when crdr>3 then amount else 0 end as debit, Nvl(a.openingbalance,0) balance, " & _
                              " a.basetype as basetype," & _
                              " a.currencycode,at.alphacode,at.AccountName ,a.EefcaPer,at.code as atype,d.ValueDate, " & _
                              " br.alphacode as bralpha,d.TdBatchNumber,d.ScrollId  " & _
                              " from dailytransactions d left outer join  TrnSpl t  on d.Auto =t.TrnNo and t.TrnDate = d.TrnDate and t.BranchCOde = d.BranchCOde  ,  " & _
                              " accounts a,accounttype at,branchmaster br  " & _
                              " " & _
                              " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno " & _
                              " and d.authorised=1 and nvl(d.status,0)=0 and " & IIf(mNewSDayPro = 0, " (d.type<27 or d.type is null) ", " ((d.type<27 or d.type is null) and d.type <>21 and d.type <> 26) ") & " " & _
                              " " & _
                              " and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " "
                End If
                If pCloseInd = 0 Then
                    strSql1 = strSql1 + " and  " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                    strSql1 = strSql1 + " and d.branchcode=" & pBranchCode
                End If
                ' The monthly part and the combining steps mirror GetPartyStatementForDab, with
                ' the same rules for when CREATE TABLE or INTO is attached.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                            GoTo lblContinue
                        Else
                            strSqlUnion = " create table " & strPartyStmtTblName & " AS   "
                        End If
                    End If
lblContinue:
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        strSqlUnion = strSqlUnion & " select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype  where code=m.type),''),m.particulars, Isnull(t.ChequeNo,m.chequenumber) as chequenumber,m.depositnumber,m.crdr,m.amount,  m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  m.closingbalance as clbal,credit=case when crdr<4 then amount else 0 end,debit=case   when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName,a.EefcaPer ,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSqlUnion = strSqlUnion & " select m.acno as acno,m.trndate as tdate,nvl((select name from transactiontype  where code=m.type),'') as trntype,m.particulars, nvl(t.ChequeNo,m.chequenumber) as chequenumber,m.depositnumber,m.crdr,m.amount,  m.auto as recno,m.branchcode,a.name,a.customernumber as custno, m.openingbalance as opbal,  m.closingbalance as clbal,case when crdr<4 then amount else 0 end as credit, case when crdr>3 then amount else 0 end as debit, nvl(a.openingbalance,0) as balance,a.basetype as basetype, a.currencycode,at.alphacode,at.AccountName,a.EefcaPer ,at.code as atype,m.ValueDate,br.alphacode as bralpha ,m.TdBatchNumber,m.ScrollId "
                    End If
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                            GoTo lblcontinue1
                        Else
                            strSqlUnion = strSqlUnion + " into " & strPartyStmtTblName
                        End If
                    End If
lblcontinue1:
                    strSqlUnion = strSqlUnion + " from monthlytransactions m left outer join  TrnSpl t  on m.Auto = t.TrnNo and t.TrnDate = m.TrnDate and t.BranchCOde = m.BranchCOde  ,  " & _
                    " accounts a,accounttype at,branchmaster br " & _
                    " where m.branchcode=br.code  and  a.actype=at.code " & _
                    " and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1 and  " & _
                    "  " & GetIsNullForSQL() & "(m.status,0)=0 and " & IIf(mNewSDayPro = 0, " (m.type<27 or m.type is null)", " ((m.type<27 or m.type is null) and m.type <>21 and m.type <> 26) ") & " " & _
                    " and m.acno between " & pFromAc & " and " & pToAc & "   " & _
                    " and m.vouchertype<>" & EnumClass.VoucherTypesEnum.VchType_ContraCash & " " & _
                     " and ( m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and (m.valuedate is null or m.valuedate=m.trndate)) "

                    If pCloseInd = 0 Then
                        strSqlUnion = strSqlUnion + " and  " & GetIsNullForSQL() & "(a.status,0)<>9 "
                    End If
                    If (pFromAc > 9999001000000.0# Or pToAc > 999900100000.0#) AndAlso pBranchCode <> HOBRANCHCODE Then
                        strSqlUnion = strSqlUnion + " and m.branchcode=" & pBranchCode
                    End If
                End If
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    strSqlUL = strSql1
                    strSqlUnion = ""
                End If
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then strSqlUL = strSql1
                If strSqlUnion <> "" Then
                    If strSqlUL <> "" Then
                        strSqlUL = strSqlUL & " UNION ALL " & strSqlUnion
                    Else
                        strSqlUL = strSqlUnion
                    End If
                End If
                strSqlUL = strSqlUL & " order by acno,tdate,recno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Me.ExecuteQuery(strSqlUL, False, 180)
                Else
                    Me.ExecuteQuery(strSqlUL, True, 180)
                End If
                ' The read-back has the same shape as in GetPartyStatementForDab, so the same
                ' layouts can take either result.
                strSqlUL = " select '" & pFromDate.ToString("yyyy-MM-dd") & "' as  FromDate, acno,trntype,particulars,chequenumber,depositnumber,crDR,amount,recno,branchcode,name,custno,opbal,clbal,credit,debit,balance,basetype,currencycode,alphacode,AccountName,EefcaPer,atype,bralpha,TdBatchNumber,ScrollId  "
                If mShowSecondDate Then
                    strSqlUL = strSqlUL + " , (Select RegionDate from RegionDateMst where Englishdate = tdate) as tdate,tdate as TrnTemdate"
                    strSqlUL = strSqlUL + " , (Select RegionDate from RegionDateMst where Englishdate = ValueDate) as ValueDate" & _
                    ",ValueDate as ValueTemdate "
                Else
                    strSqlUL = strSqlUL + " , tdate, ValueDate " & _
                    ",tdate as TrnTemdate, ValueDate as ValueTemdate "
                End If
                strSqlUL = strSqlUL & " from  " & strPartyStmtTblName & "   Order by TrnTemdate, ValueTemdate,acno "

            End If
            rsData = Me.OpenDataTable(strSqlUL, "", True)
            Return rsData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListDab", g_modName, True)
        Finally
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                If strPartyStmtTblName.Trim <> "" Then DropTableExist(strPartyStmtTblName, True)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Loads the WrittenOffInterest layout and fills its header and title. blnData is False and
    ''' Nothing is returned when rs is null or empty; a layout that fails to load returns Nothing
    ''' with blnData unchanged.
    ''' </summary>
    Public Function GetWrittenOff(ByRef blnData As Boolean, rs As DataTable, ByVal mworkingdate As Date, ByVal pStrTitle As String, ByVal pBankName As String, ByVal pBranchName As String, userid As String, terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRptDoc As New clsCallReport
        Dim lblnResult As Boolean
        Dim objDBaseParam As New dBankParameters
        Try
            ' Loaded with the CrystalWebReport file type, unlike the CrystalReport type used for
            ' the same report id in GetPartyStatementDabReport.
            lblnResult = objRptDoc.GetReport(EnumClass.ReportId.WrittenOffInterest, EnumClass.RptFileTypeEnum.CrystalWebReport, True)
            If lblnResult = False Then Exit Function
            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                blnData = False
                GetWrittenOff = Nothing
                Exit Function
            End If

            CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtBrName"), TextObject).Text = gStrRepHeader
            CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pStrTitle
            blnData = True
            GetWrittenOff = objRptDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementDabReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Variant of GetPartyStatementDabReport that can separate loading from binding. With
    ''' mIsForReportOnly it only loads and returns the layout chosen by mNewSDayPro and mGSCBCFA. A
    ''' document passed back as mReport is reused instead of loading again. Binding and text filling
    ''' otherwise match GetPartyStatementDabReport.
    ''' </summary>
    Public Function GetPartyStatementDabReportForCFA(ByRef blnData As Boolean, rs As DataTable,
                                              rsCust As DataTable, rslmt As DataTable, rsint As DataTable, rsjoint As DataTable, rsSubTrf As DataTable,
                                              ByVal mworkingdate As Date, ByVal pStrTitle As String, ByVal pBankName As String, ByVal pBranchName As String, userid As String, terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mFDate As Object = Nothing,
                                              Optional ByVal mTDate As Object = Nothing, Optional ByVal mAcName As String = "", Optional ByVal pCredit As Decimal = 0, Optional ByVal pDebit As Decimal = 0, Optional ByVal pAcOpBal As Decimal = 0, Optional ByVal pWantTranId As Integer = 0, Optional rsChequeBook As DataTable = Nothing,
        Optional rsStopPayment As DataTable = Nothing, Optional rsFD As DataTable = Nothing, Optional ByVal pOpenBalCrDrLDate As Decimal = 0, Optional ByVal pTodayInt As Integer = 0, Optional ByVal mGSCBCFA As Boolean = False, Optional ByVal mNewSDayPro As Short = 0, Optional ByVal mIsForReportOnly As Boolean = False, Optional ByVal mReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRptDoc As New clsCallReport
        Dim lblnResult As Boolean
        Dim objDBaseParam As New dBankParameters
        Dim mNature As Short
        Try
            If mIsForReportOnly Then
                lblnResult = objRptDoc.GetReport(CInt(IIf(mNewSDayPro = 0, IIf(Not mGSCBCFA, EnumClass.ReportId.PartyStatementDab, EnumClass.ReportId.EVBEFENPartyStatementDAB), EnumClass.ReportId.WrittenOffInterest)), EnumClass.RptFileTypeEnum.CrystalReport, True)
                If lblnResult = False Then Exit Function
                GetPartyStatementDabReportForCFA = objRptDoc.m_Report
                Exit Function
            End If
            If IsNothing(mReport) Then
                lblnResult = objRptDoc.GetReport(CInt(IIf(mNewSDayPro = 0, IIf(Not mGSCBCFA, EnumClass.ReportId.PartyStatementDab, EnumClass.ReportId.EVBEFENPartyStatementDAB), EnumClass.ReportId.WrittenOffInterest)), EnumClass.RptFileTypeEnum.CrystalReport, True)
                If lblnResult = False Then Exit Function
            Else
                ' Reusing mReport skips GetReport entirely; the document is bound as it stands.
                objRptDoc.m_Report = mReport
            End If
            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                blnData = False
                GetPartyStatementDabReportForCFA = Nothing
                Exit Function
            End If

            If objRptDoc.mByteReportType = 1 Then
                objRptDoc.m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsCust)
                objRptDoc.m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                objRptDoc.m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                objRptDoc.m_Report.Subreports("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsjoint)
                objRptDoc.m_Report.Subreports("SubDetailsVoucher.rpt").Database.Tables(0).SetDataSource(rsSubTrf)
                objRptDoc.m_Report.Database.Tables(0).SetDataSource(rs)
                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), TextObject).Text = gStrRepHeader
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), TextObject).Text = pStrTitle
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), TextObject).Text = pBankName
                CType(objRptDoc.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), TextObject).Text = pBranchName
                If mShowSecondDate Then
                    objRptDoc.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("TrnTemdate1").ObjectFormat.EnableSuppress = False
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6").ObjectFormat.EnableSuppress = False
                Else
                    objRptDoc.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("TrnTemdate1").ObjectFormat.EnableSuppress = True
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6").ObjectFormat.EnableSuppress = True
                End If
                objRptDoc.m_Report.DataDefinition.FormulaFields("SumCreditTotal").Text = pCredit
                objRptDoc.m_Report.DataDefinition.FormulaFields("SumDebitTotal").Text = pDebit
                objRptDoc.m_Report.DataDefinition.FormulaFields("AcOpBal").Text = pAcOpBal
                objRptDoc.m_Report.DataDefinition.FormulaFields("WantTrandId").Text = pWantTranId
                objRptDoc.m_Report.DataDefinition.FormulaFields("OpenBalCrDrLDate").Text = pOpenBalCrDrLDate
            Else
                objRptDoc.m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                objRptDoc.m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                objRptDoc.m_Report.Subreports("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsjoint)
                objRptDoc.m_Report.Subreports("ChequeBook.rpt").Database.Tables(0).SetDataSource(rsChequeBook)
                objRptDoc.m_Report.Subreports("PartyStoppayment.rpt").Database.Tables(0).SetDataSource(rsStopPayment)
                objRptDoc.m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsCust)
                objRptDoc.m_Report.Subreports("PartyFDDetails.rpt").Database.Tables(0).SetDataSource(rsFD)
                objRptDoc.m_Report.Database.Tables(0).SetDataSource(rs)
                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TxtBrName"), TextObject).Text = gStrRepHeader
                mNature = objDBaseParam.GetBankNature
                If mNature = EnumClass.BankNatureEnum.SYNOROBank Then
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pStrTitle & "Statement Of Accounts Between  " _
                                        & CDate(mFDate).ToString("dd/MMM/yyyy") & " And " & CDate(mTDate).ToString("dd/MMM/yyyy")
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text23").ObjectFormat.EnableSuppress = True
                    objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text24").ObjectFormat.EnableSuppress = True
                Else
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = pStrTitle
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text3"), TextObject).Text = " " _
                        & CDate(mFDate).ToString("dd/MMM/yyyy") & ""
                    CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4"), TextObject).Text = " " _
                        & CDate(mTDate).ToString("dd/MMM/yyyy") & ""
                End If

                CType(objRptDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("AcName"), TextObject).Text = mAcName

            End If
            blnData = True
            GetPartyStatementDabReportForCFA = objRptDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyStatementDabReport", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' GL/PL transaction report for accounts and branches in the given ranges. Daily rows in the
    ''' date range, plus monthly rows when the from-date precedes the working date, are staged in a
    ''' uniquely named table, read back in the requested order and bound to GLPLTransReport.
    ''' pRepCrDr 1 keeps credits, 2 debits, and any other value both. blndata is False and Nothing
    ''' is returned when the layout cannot be loaded.
    ''' </summary>
    Public Function GetGLPLStatment(ByRef blndata As Boolean, ByVal pFromBr As Integer, ByVal pToBr As Integer,
            ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date,
            ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pRepCrDr As Short,
            ByVal pRepOrder As Short, ByVal pWorkingDate As Date, ByVal pTerminalId As Integer, ByVal pUserId As Integer, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim pStrData1 As String = ""
        Dim pStrData2 As String = ""
        Dim rsData As DataTable
        Dim pTabl As String = Nothing
        Dim pStrData As String = ""
        Dim objRptDoc As New clsCallReport
        Try
            Randomize()
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The name joins the current time down to hundredths, the AM/PM designator, and a
                ' number from 0 to 100 drawn after Randomize seeds the generator.
                pTabl = "#tmp" & Date.Now.ToString("ddMMyyyyHHmmssfftt") & CInt(Rnd(100) * 100)
            Else
                pTabl = "tmp" & Date.Now.ToString("ddMMyyyyHHmmssfftt") & CInt(Rnd(100) * 100)
            End If
            DropTableExist(pTabl, True)
            ' Oracle wraps the whole UNION in CREATE TABLE AS. SQL Server instead puts INTO inside
            ' the first select through the IIf below.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then pStrData = "Create Table " & pTabl & " as "
            ' clbal reads the branch-level closing balance from branchglpl for the entry's branch,
            ' 0 when missing. No credit or debit split is computed here; the report gets crdr and
            ' amount.
            pStrData1 = "select d.acno,d.trndate," & _
            GetIsNullForSQL() & "((select name from transactiontype where code=d.type),'') trntype,d.particulars,  " & _
                    " d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno," & _
            " a.openingbalance as opbal," & _
            GetIsNullForSQL() & "((select closingbalance from branchglpl where acno=a.acno and branchcode=d.branchcode),0) clbal, " & _
            " " & GetIsNullForSQL() & "(a.openingbalance,0) balance,a.basetype as basetype, " & _
            " a.currencycode,at.alphacode,at.code as atype,d.ValueDate,br.alphacode as bralpha,br.name as brname," & _
                    "d.operator,d.supervisor,u1.alphacode as opr1,u2.alphacode as opr2 " & _
            IIf(DBType = EnumClass.DataBaseTypeEnum.SQLSERVER, " into " & pTabl, "") & _
            " from dailytransactions d left outer join users u1 on d.operator=u1.code" & _
                    " left outer join users u2 on d.supervisor=u2.code " & _
            " ,accounts a, accounttype at,branchmaster br" & _
            " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno" & _
            " and d.authorised=1 and " & _
            GetIsNullForSQL() & "(d.status,0)=0 and (d.type<27 or d.type is null) " & _
            " and d.acno between " & pFromAc & " and " & pToAc & " and d.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"

            If pCloseInd = 0 Then
                pStrData1 = pStrData1 + " and " & _
                GetIsNullForSQL() & "(a.status,0)<>9"
            End If

            ' The branch range is tested on the entry's branch code, not the account's.
            pStrData1 = pStrData1 + " and d.branchcode between " & pFromBr & " and " & pToBr & " "
            If pRepCrDr = 1 Then
                pStrData1 = pStrData1 & " and d.crdr < 4 "
            ElseIf pRepCrDr = 2 Then
                pStrData1 = pStrData1 & " and d.crdr > 3 "
            End If

            ' Monthly rows are added only when the range starts before the working date. The daily
            ' part has its own trndate test, so daily rows outside the range stay out.
            If pFromDate < pWorkingDate Then
                pStrData2 = "select m.acno,m.trndate," & _
                GetIsNullForSQL() & "((select name from transactiontype where code=m.type),'') trntype,m.particulars, " & _
                        " m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno," & _
                " m.openingbalance as opbal,m.closingbalance as clbal, " & _
                GetIsNullForSQL() & "(a.openingbalance,0) balance,a.basetype as basetype," & _
                " a.currencycode,at.alphacode,at.code as atype,m.ValueDate,br.alphacode as bralpha,br.name as brname," & _
                       "m.operator,m.supervisor,u1.alphacode as opr1,u2.alphacode as opr2 " & _
                " from monthlytransactions m left outer join users u1 on m.operator=u1.code" & _
                        " left outer join users u2 on m.supervisor=u2.code " & _
                " ,accounts a,accounttype at,branchmaster br " & _
                " where m.branchcode=br.code and " & _
                " a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno " & _
                "and m.authorised=1 and " & _
                GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                " and m.acno between " & pFromAc & " and " & pToAc & " and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                If pCloseInd = 0 Then
                    pStrData2 = pStrData2 & " and " & _
                            GetIsNullForSQL() & "(a.status,0)<>9"
                End If

                pStrData2 = pStrData2 & " and m.branchcode between " & pFromBr & " and " & pToBr & " "
                If pRepCrDr = 1 Then
                    pStrData2 = pStrData2 & " and m.crdr < 4 "
                ElseIf pRepCrDr = 2 Then
                    pStrData2 = pStrData2 & " and m.crdr > 3 "
                End If
            End If
            If pStrData2 = "" Then
                pStrData = pStrData & pStrData1
            Else
                pStrData = pStrData & pStrData1 & " UNION ALL " & pStrData2
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.ExecuteQuery(pStrData, False, 180)
            Else
                Me.ExecuteQuery(pStrData, True, 180)
            End If
            ' pStrData is replaced with a read query: pRepOrder 1 orders by account, 2 by
            ' date, and any other value reads the rows unordered.
            If pRepOrder = 1 Then
                pStrData = " select * from " & pTabl & " order by acno,trndate,recno"
            ElseIf pRepOrder = 2 Then
                pStrData = " select * from " & pTabl & " order by trndate,recno,acno"
            Else
                pStrData = " select * from " & pTabl
            End If
            rsData = Me.OpenDataTable(pStrData, "", True)
            ' The layout is loaded only after the data has been read, while the staged table still
            ' exists.
            If objRptDoc.GetReport(EnumClass.ReportId.GLPLTransReport, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                With objRptDoc.m_Report.ReportDefinition
                    objRptDoc.m_Report.Database.Tables(0).SetDataSource(rsData)
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & "," & pblBranchName & "," & pblCityName
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & pUserId & "/" & pTerminalId
                    ' For branches 1 and 5 and accounts 100 to 200, the title ends "For Branch 1
                    ' and 5, A/c No between 100 To 200".
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "GL PL Transaction Report from Date : " & pFromDate.ToString("dd/MM/yyyy") & " To " & pToDate.ToString("dd/MM/yyyy") & " For Branch " & pFromBr & " and " & pToBr & ", A/c No between " & pFromAc & " To " & pToAc
                    ' The system-date text shows the machine's current date, unlike the loan
                    ' reports, which print the working date.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                End With
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            GetGLPLStatment = objRptDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLPLStatment", g_modName, True)
        Finally
            ' Same cleanup as the other staging methods: close the session on SQL Server, drop the
            ' table on Oracle.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Me.cnClose()
            Else
                DropTableExist(pTabl, True)
            End If
        End Try
    End Function


End Class
