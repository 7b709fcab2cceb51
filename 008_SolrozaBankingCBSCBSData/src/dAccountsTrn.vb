' Reads account and customer records for transaction entry, folding null flags to 0 or an empty
' string so callers can test them directly, and builds the transaction list and opening balance
' for an account statement. GetListForPartyStatement works out a date range from OptionId and the
' branch record's WorkingDate and LastTrnDate. When that range starts before the working date, it
' copies the account's rows from the monthly data into a scratch table. It unions those rows with
' dailytransactions rows and sorts them in SQL or merges them in memory. It then asks dBalances
' for the opening balance. PartyStmtTrnType is read during that call, so it must be set
' beforehand, and every method rethrows errors through LANVOVEXError with gModuleName.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Partial Public Class dAccountsTrn
    Inherits DataCommon

    ''' <summary>
    ''' Passed as the module name to every LANVOVEXError call in this class, next to the name of the
    ''' failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountsTrn"
    ''' <summary>
    ''' GetAccountRecordForPartyStmt resets this to an empty string at its start, and nothing else
    ''' in this class writes to it.
    ''' </summary>
    Public strError As String = String.Empty

    ''' <summary>
    ''' When above zero, GetListForPartyStatement keeps only rows whose type equals this value, in
    ''' both the monthly and the daily queries. It replaces the pNotDispIntProVch filter but is
    ''' itself replaced when pSkipIntrestVchForRD is True, because all three write the same two
    ''' filter strings in turn.
    ''' </summary>
    Public PartyStmtTrnType As Short
    ''' <summary>
    ''' Returns the account joined to its account type on both type code and currency code, with
    ''' status and access flags folded to 0 and the currency code folded to an empty string. An
    ''' account that does not exist and an account whose type and currency pair has no ACCOUNTTYPE
    ''' row both give an empty table, so callers cannot tell the two apart.
    ''' </summary>
    Public Function IsValidAccountForTrn(ByVal dblAccountNumber As Double) As DataTable
        Dim sqlstring As String = String.Empty
        Try
            ' GetIsNullForSQL supplies the null-replacement function name for the current
            ' database, so the same text runs on Oracle and SQL Server.
            sqlstring = "select at.alphacode,customernumber,acno,name,actype,a.basetype," & GetIsNullForSQL() & "(a.Status,0) as Status,  " _
                        & GetIsNullForSQL() & "(IsInActive,0) as IsInActive," _
                        & GetIsNullForSQL() & "(a.Authorised,0) as Authorised,  " _
                        & GetIsNullForSQL() & "(ProcessOver,0) as ProcessOver," _
                        & GetIsNullForSQL() & "(AllowAccessFromOtherBranch,0) as AllowAccessFromOtherBranch," _
                        & GetIsNullForSQL() & "(a.currencycode,'') as Currencycode," _
                        & GetIsNullForSQL() & "(IsMOF,0) as IsMOF  from ACCOUNTS a inner join ACCOUNTTYPE at " _
                        & "on a.actype=at.code  and  a.currencycode=at.currencycode  and a.acno = " & dblAccountNumber
            Return OpenDataTable(sqlstring, "", True)
        Catch ex As Exception
            ' The Finally block is empty, so failures only leave through the exception that
            ' LANVOVEXError builds from the original, the method name and gModuleName.
            Throw LANVOVEXError(ex, "IsValidAccountForTrn", gModuleName, True)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Returns the customer row for the given code, with the risk and state flags (VIP, PEP, ISNPA,
    ''' insolvent, death, status, base type, authorised) folded to 0 and the phone and PAN folded to
    ''' an empty string. An unknown code gives an empty table.
    ''' </summary>
    Public Function IsvalidCustomerForTrn(ByVal intCustomerNumber As Int32) As DataTable
        Dim SqlString As String
        Dim dtTable As DataTable

        Try
            SqlString = " select  code," _
                        & GetIsNullForSQL() & "(ResPhone1,'') as ResPhone1," _
                        & GetIsNullForSQL() & "(PAN,'') as PAN ,  " _
                        & GetIsNullForSQL() & "(VIP,0) as VIP," _
                        & GetIsNullForSQL() & "(PEP,0) as PEP," _
                        & GetIsNullForSQL() & "(ISNPA,0) as ISNPA," _
                        & GetIsNullForSQL() & "(INSOLVENT,0) as insolvent,  " _
                        & GetIsNullForSQL() & "(death,0) as Death, " _
                        & GetIsNullForSQL() & "(c.status,0)  as CustStatus ," _
                        & GetIsNullForSQL() & "(c.basetype,0) as CustBaseType,  " _
                        & GetIsNullForSQL() & "(authorised,0) as AUTHORISED  from customer c where code=" & intCustomerNumber
            dtTable = OpenDataTable(SqlString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsvalidCustomerForTrn", gModuleName, True)
        End Try
        ' Reached only after OpenDataTable succeeded, because the Catch block always throws.
        Return dtTable
    End Function

    Public Function getAccountMasterDetails(ByVal dblacno As Double) As DataTable
        Try
            Dim sqlstring As String = "select "

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getAcMasterDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the header data for a statement: the account name, statement and opening dates,
    ''' opening balance, branch name and contacts, scheme nature, balance-visibility settings, and
    ''' the customer's email and title. The customer is left-joined, so an account with no customer
    ''' row still comes back with null customer columns. Account type and branch are plain join
    ''' conditions, so a missing type or branch drops the row. GetListForPartyStatement takes
    ''' optional StatementDate, OpeningDate and OpeningBalance parameters with the same names as
    ''' these columns.
    ''' </summary>
    Public Function GetAccountRecordForPartyStmt(ByVal dblAcNo As Double) As DataTable
        Dim dtTable As DataTable = Nothing
        Dim sqlstring As String
        Try
            strError = ""
            ' customernumber is folded to 0 here. Name, dates, opening balance and the branch
            ' columns are returned as stored, nulls included.
            sqlstring = " select " _
                        & GetIsNullForSQL() & "(a.customernumber,0) customernumber,a.Name as AcName,a.StatementDate,at.alphacode,a.OpeningBalance,a.OpeningDate," _
                        & GetIsNullForSQL() & "(a.currencycode,'') as Currencycode,a.BranchCode,a.BaseType," _
                        & GetIsNullForSQL() & "(AllowAccessFromOtherBranch,0) as AllowAccessFromOtherBranch,ProcessOver ,  c.EmailID AS CustEmailID,c.Title AS CustTitle,b.Name AS BranchName,b.Email AS BranchEmail,b.Phone1 as BranchPhone1,b.Phone2 as BranchPhone2,at.SchemeNature,a.BalanceVisibleLevel,a.BalanceHideForOtherBranch " _
                        & " from ACCOUNTS a LEFT OUTER JOIN Customer c ON c.Code=a.customernumber ,ACCOUNTTYPE at ,BranchMaster b WHERE a.actype=at.code and a.currencycode=at.currencycode   and a.acno = " & dblAcNo & " and a.BranchCode=b.Code "
            dtTable = OpenDataTable(sqlstring, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountRecordForPartyStmt", gModuleName, True)
        End Try
        Return dtTable
    End Function

    ''' <summary>
    ''' Builds the statement rows for one account and returns them with columns tdate or vldate,
    ''' trntype, amount, crdr, recno and runtimebalance, sorted by date then recno. The opening
    ''' balance comes back through crRetOpeningBal, and FromDate and ToDate come back holding the
    ''' range actually used. OptionId picks the range: 1 is the working date alone, 2 runs from the
    ''' statement date to the working date, 3 covers part of a month up to the working date, 4 uses
    ''' the caller's dates, 5 runs from the opening date, and 6 is the last closed day. depositNo
    ''' above 0 limits every query to that deposit number.
    ''' </summary>
    Public Function GetListForPartyStatement(ByVal iBranchId As Integer, ByVal dblAcNo As Long, ByVal OptionId As Short, ByRef crRetOpeningBal As Decimal, Optional ByRef FromDate As Object = Nothing, Optional ByRef ToDate As Object = Nothing, Optional ByVal PWantTrnTypr As Integer = 0, Optional ByVal mShowSecondDate As Boolean = False,
    Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0, Optional ByVal intBaseType As Integer = 0, Optional StatementDate As Object = Nothing, Optional OpeningDate As Object = Nothing, Optional OpeningBalance As Decimal = 0, Optional ByVal pSkipIntrestVchForRD As Boolean = False, Optional ByVal depositNo As Short = 0) As DataTable
        Dim dtBranch As DataTable
        Dim StrSql As New StringBuilder
        Dim strSql2 As New StringBuilder
        Dim strsql3 As New StringBuilder
        Dim strsql4 As New StringBuilder
        Dim tempTable As DataTable = Nothing
        Dim strBuilder As New StringBuilder
        Dim strSupTransCode As String
        Dim oBalances As dBalances
        Dim strSqlDateCond As String 'variable to date condition
        Dim strSqlTrDateCond As String 'variable to store date condition for transfer voucher
        Dim strNDispCLGCode As String = String.Empty
        Dim strNDispCLGTrCode As String = String.Empty
        Dim oBankParameters As dBankParameters
        Dim dtTable As DataTable = Nothing
        Dim dtTable2 As DataTable = Nothing
        Dim oBranchMaster As dBranchMaster
        Dim blnReportingServer As Boolean
        Dim strSqlClgTrCond As String
        Dim strSqlClgCond As String
        Dim DayCloseDate As DateTime
        ' Taken from the branch's SingleChqSlipTotalEntry. A value of 1 turns on the grouping of
        ' clearing-slip rows into one row per booking batch further down.
        Dim nUpto As Short
        Dim DtFrom As DateTime
        Dim DtUpTo As DateTime
        ' Name of the scratch table that holds the account's monthly rows for the range. The
        ' Finally block drops it.
        Dim strTempMonthlyTransactions As String
        Dim NextdayDate As DateTime
        Dim TrnMonth As Short
        Dim BankNature As Short
        Dim strSqlMinTransDate As String
        Dim mFromDate As DateTime
        Dim mToDate As DateTime
        ' These four hold the SQL column expressions for the two date columns, tdate and vldate.
        ' They are chosen once from mShowSecondDate and mBankNature and then pasted into every
        ' SELECT, so all union members stay aligned.
        Dim strTrnViewForIntCrtdNPad As String
        Dim strTrnViewForIntCrtdNPadTr As String
        Dim strSupTransCodeTrnView As String
        Try
            oBranchMaster = New dBranchMaster
            BankNature = getBankNature()
            ' When the branch is not found, NextdayDate stays at DateTime's default and nUpto
            ' stays 0, so every later date comparison works against that default.
            dtBranch = oBranchMaster.GetRecord(iBranchId, Nothing)
            If dtBranch.Rows.Count <> 0 Then
                NextdayDate = CDate(dtBranch.Rows(0)("WorkingDate"))
                DayCloseDate = GetDateFromDB(dtBranch.Rows(0)("LastTrnDate"))
                ' Val of the text turns a null or empty setting into 0, which leaves clearing-slip
                ' grouping off.
                nUpto = Val(dtBranch.Rows(0)("SingleChqSlipTotalEntry").ToString)
            End If
            ' For option 4 the caller's dates are used as they are. CType fails if FromDate or
            ' ToDate hold a value that cannot convert to Date.
            If OptionId = 4 Then
                DtFrom = CType(FromDate, Date)
                DtUpTo = CType(ToDate, Date)
            End If

            ' option 6 for run period then set from and todate as max(trndate) betrn dailytran and monthlytrn
            If OptionId = 6 Then
                If IsDBNull(DayCloseDate) OrElse IsDateNull(DayCloseDate) Then
                    ' The branch has no last transaction date, so the latest trndate across
                    ' monthlytransactions is used as the closed day instead.
                    DayCloseDate = GetDateFromDB(ExecuteScalar("Select Max(trndate) from monthlytransactions", True))
                End If
                If IsDBNull(DayCloseDate) OrElse IsDateNull(DayCloseDate) Then
                    ' No closed day can be found at all. The range becomes the working date, an
                    ' empty table is returned, and the GoTo skips all query building, so the
                    ' caller gets no rows but still gets an opening balance.
                    DtFrom = NextdayDate
                    DtUpTo = NextdayDate
                    dtTable = New DataTable
                    GoTo LoadBalances
                Else
                    DtFrom = DayCloseDate
                    DtUpTo = DayCloseDate
                End If
            End If
            ' pNotDispIntProVch = 1 filters only for base types 4 and 5. With bank nature 14, a
            ' type-26 row survives only when CrDr is above 3, and a type-21 row survives only with
            ' voucher type 36 or an older trndate. Otherwise every type-26 row is hidden. A null
            ' type is kept explicitly, because a comparison against null would drop it.
            If pNotDispIntProVch = 1 Then
                If intBaseType = 4 Or intBaseType = 5 Then
                    If BankNature = 14 Then
                        strNDispCLGCode = " and (m.type is null or m.Type < 26  or  (m.Type=26 and  m.CrDr >3)) and (m.type<> 21 or (m.type=21 and m.vouchertype=36) or (m.type=21 and m.Trndate < '23/oct/2010')) "
                        strNDispCLGTrCode = " and (d.type is null or d.Type < 26 or  (d.Type=26 and  d.CrDr >3))  and (d.type<> 21 or (d.type=21 and d.vouchertype=36) or (d.type=21 and d.Trndate < '23/oct/2010')) "
                    Else
                        strNDispCLGCode = " and (m.type is null or m.Type <> 26) "
                        strNDispCLGTrCode = " and (d.type is null or d.Type <> 26) "
                    End If
                End If
            End If
            ' Runs after the block above and overwrites its filter. For example, PartyStmtTrnType
            ' = 5 with pNotDispIntProVch = 1 keeps only type-5 rows.
            If PartyStmtTrnType > 0 Then
                strNDispCLGCode = " and m.type=" & PartyStmtTrnType & " "
                strNDispCLGTrCode = " and d.type=" & PartyStmtTrnType & " "
            End If
            If pSkipIntrestVchForRD = True Then
                ' Checked last, so it wins over both filters above. PartyStmtTrnType = 5 together
                ' with this flag gives "type not in (21,26)" and the type-5 limit is lost. The "is
                ' null" branch is needed because, in SQL, a null type fails a NOT IN test.
                strNDispCLGCode = " and (m.type is null or m.type not in (21,26)) "
                strNDispCLGTrCode = " and (d.type is null or d.type not in (21,26)) "
            End If

            ' By default tdate is trndate and vldate is valuedate. With mShowSecondDate and
            ' mBankNature, each date is replaced by its RegionDate looked up in RegionDateMst. For
            ' bank nature 14, or the BankShortName setting "PB", the looked-up value date takes
            ' the tdate name and the plain trndate becomes vldate. Oracle sorts by the tdate
            ' alias, so in that case the Oracle sort follows the looked-up value date.
            If mShowSecondDate Then
                If mBankNature Then
                    ' Concatenating with an empty string turns a missing BankShortName setting
                    ' into an empty string before ToUpper, so a missing key just fails the "PB"
                    ' test.
                    If BankNature = 14 OrElse (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "PB" Then
                        strTrnViewForIntCrtdNPad = "  (Select RegionDate from RegionDateMst where Englishdate = m.valuedate) as tdate "
                        strTrnViewForIntCrtdNPadTr = "  (Select RegionDate from RegionDateMst where Englishdate = d.valuedate) as tdate "
                        strSupTransCodeTrnView = " m.trndate as vldate "
                        strSupTransCode = " d.trndate as vldate "
                    Else
                        strTrnViewForIntCrtdNPad = "  (Select RegionDate from RegionDateMst where Englishdate = m.valuedate) as vldate "
                        strTrnViewForIntCrtdNPadTr = "  (Select RegionDate from RegionDateMst where Englishdate = d.valuedate) as vldate "
                        strSupTransCodeTrnView = " (Select RegionDate from RegionDateMst where Englishdate = m.trndate) as tdate "
                        strSupTransCode = " (Select RegionDate from RegionDateMst where Englishdate = d.trndate) as tdate "
                    End If
                Else
                    strTrnViewForIntCrtdNPad = "  m.valuedate as vldate  "
                    strTrnViewForIntCrtdNPadTr = "  d.valuedate as vldate  "
                    strSupTransCodeTrnView = " m.trndate as tdate "
                    strSupTransCode = " d.trndate as tdate "
                End If
            Else
                strTrnViewForIntCrtdNPad = "  m.valuedate as vldate  "
                strTrnViewForIntCrtdNPadTr = "  d.valuedate as vldate  "
                strSupTransCodeTrnView = " m.trndate as tdate "
                strSupTransCode = " d.trndate as tdate "
            End If
            ' Option 2 starts at the account's statement date, or at its opening date when no
            ' statement date was passed, or at the working date when neither was passed. It always
            ' ends at the working date.
            If OptionId = 2 Then
                If StatementDate IsNot Nothing Then
                    DtFrom = CType(StatementDate, Date)
                ElseIf OpeningDate IsNot Nothing Then
                    DtFrom = CType(OpeningDate, Date)
                Else
                    DtFrom = NextdayDate
                End If
                DtUpTo = NextdayDate
            End If
            ' Option 5 starts at the opening date, or at the working date when none was passed,
            ' and ends at the working date.
            If OptionId = 5 Then
                If OpeningDate IsNot Nothing Then
                    DtFrom = CType(OpeningDate, Date)
                Else
                    DtFrom = NextdayDate
                End If
                DtUpTo = NextdayDate
            End If
            If OptionId = 3 Then
                TrnMonth = Microsoft.VisualBasic.DateAndTime.Month(Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Month, 0, NextdayDate))
                ' Option 3 starts on day 1 of the previous month, or of the current month for bank
                ' nature 11. A working date in month M therefore gives DtFrom = day 1 of month M-1
                ' (or of month M), and DtUpTo = the working date.
                If getBankNature() = 11 Then
                    DtFrom = NextdayDate
                Else
                    DtFrom = NextdayDate.AddMonths(-1)
                End If
                DtFrom = New DateTime(DtFrom.Year, DtFrom.Month, 1)
                DtUpTo = NextdayDate
            End If
            ' Monthly rows are split in two: strSqlDateCond keeps rows whose value date is null or
            ' equal to trndate, and strSqlClgCond keeps rows with a different value date. The
            ' split is built before option 1 resets the range. Option 1 never uses it, because
            ' then DtFrom equals the working date and no monthly query is built.
            strSqlDateCond = " and m.trndate between '" & GetDateStringForSQL(DtFrom, False) & "' and '" & GetDateStringForSQL(DtUpTo, False) & "' and (m.valuedate is null or m.valuedate=m.trndate)"
            strSqlClgCond = " and m.trndate between '" & GetDateStringForSQL(DtFrom, False) & "' and '" & GetDateStringForSQL(DtUpTo, False) & "' and (m.valuedate is not null and m.valuedate<>m.trndate)"
            If OptionId = 1 Then
                DtFrom = NextdayDate
                DtUpTo = NextdayDate
            End If
            ' mFromDate and mToDate bound the copy into the scratch table and the extra trndate
            ' test on strsql4.
            mFromDate = DtFrom
            mToDate = DtUpTo
            If OptionId = 6 Then
                mFromDate = DtFrom
                mToDate = DtUpTo
            End If
            ' A scratch table is made only when the range does not start on the working date,
            ' meaning older rows are needed. The name adds the time, a random 0-999 and
            ' TerminalId, so concurrent statements get different tables. On SQL Server the #
            ' prefix makes it a session temporary table. On Oracle it is an ordinary table, so any
            ' table left with the same name is dropped first.
            If DtFrom <> NextdayDate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strTempMonthlyTransactions = "TempMonTrans" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    DropTableExist(strTempMonthlyTransactions, True)
                Else
                    strTempMonthlyTransactions = "#TempMonthlyTransactions" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                End If
                ' The source for the copy is chosen in steps. A range inside one calendar month
                ' reads that month's table from GetTrnMonthTableName. Otherwise MonthlyTrnView is
                ' used if the catalog shows that view, and monthlytransactions is the fallback.
                strSqlMinTransDate = "monthlytransactions"
                If mFromDate.Year = mToDate.Year And mFromDate.Month = mToDate.Month Then
                    strSqlMinTransDate = GetTrnMonthTableName(mFromDate, True)
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        'For Oracle
                        If Val(ExecuteScalar(" select count(*) from tab where Tname = '" & UCase("MonthlyTrnView") & "' and TabType = 'VIEW'", True) & "") = 1 Then
                            strSqlMinTransDate = "MonthlyTrnView"
                        End If
                    Else
                        If Val(ExecuteScalar("select count(*) from sysobjects where name = 'MonthlyTrnView' and xtype='v'", True) & "") = 1 Then
                            strSqlMinTransDate = "MonthlyTrnView"
                        End If
                    End If
                End If
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle copies with CREATE TABLE AS SELECT and SQL Server with SELECT INTO.
                    ' Both copy the same columns, filtered to this account and the mFromDate to
                    ' mToDate range.
                    strBuilder.Append("Create Table " & strTempMonthlyTransactions & " AS select auto,TrnDate,BranchCode,Acno,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, TransactionCode,VoucherType,vouchertakenfrom,entrynode,Operator,tdbatchnumber,particulars,ChequeNumber,DepositNumber,valuedate,chequedate,authorisationtime,entrytime,Supervisor  " _
                                      & " from  " & strSqlMinTransDate _
                                      & "  Where Trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  and acno=" & dblAcNo & " ")
                    If depositNo > 0 Then strBuilder.Append(" and depositnumber=" & depositNo & " ")
                    ' The branch filter applies only to account numbers above 9999001000000 when
                    ' the branch is not 9999. The same test is repeated on every query below, so
                    ' the copied, monthly and daily rows are filtered alike.
                    If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then strBuilder.Append(" and branchcode = " & iBranchId)
                    ExecuteQuery(strBuilder.ToString, True, 180)
                Else
                    strBuilder.Append("select auto,TrnDate,BranchCode,Acno,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, TransactionCode,VoucherType,vouchertakenfrom,entrynode,Operator,tdbatchnumber,particulars,ChequeNumber,DepositNumber,valuedate,chequedate,authorisationtime,entrytime,Supervisor into " & strTempMonthlyTransactions _
                            & "  from  " & strSqlMinTransDate _
                            & "  Where Trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  and acno=" & dblAcNo & " ")
                    If depositNo > 0 Then strBuilder.Append(" and depositnumber=" & depositNo & " ")
                    If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then strBuilder.Append(" and branchcode = " & iBranchId)
                    ExecuteQuery(strBuilder.ToString, False, 180)
                End If
            End If
            strBuilder.Length = 0
            ''Getting Statistical and Actual Trans.. upto FromDate-1
            If DtFrom < NextdayDate Then
                ' strsql3 and strsql4 read the scratch table and keep authorised rows with status
                ' 0 and a type below 30, null, or 45, plus the filter chosen above. Both must list
                ' the same columns in the same order, because they are joined with UNION ALL to
                ' each other and to the daily queries.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strsql3.Append("select " & strSupTransCodeTrnView _
                    & ",tp.name as trntype,m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPad _
                    & ",m.valuedate as TemValueDate, m.trndate as Temtdate, m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode ,m.chequedate,m.Supervisor ")
                    ' The AuthoTime column is added only for bank nature 14 on Oracle and for 11
                    ' or 19 on SQL Server. Every part of a union uses the same test, and every
                    ' ORDER BY that names AuthoTime is guarded by the same bank natures, so the
                    ' column exists whenever it is sorted on. The value falls back from
                    ' authorisation time to entry time to trndate.
                    If BankNature = 14 Then
                        strsql3.Append(" ,nvl(m.authorisationtime,nvl(m.entrytime,m.trndate)) as AuthoTime ")
                    End If
                    ' On Oracle the outer match on transactiontype keeps rows whose type has no
                    ' entry there, null types included, as the SQL Server form keeps them with
                    ' an empty type name. Status is compared through nvl here and directly on SQL
                    ' Server.
                    strsql3.Append("from " & strTempMonthlyTransactions & " m,accounts a,transactiontype tp where m.type = tp.code(+) and m.authorised=1 and nvl(m.status,0)=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strNDispCLGCode & "")
                    If depositNo > 0 Then strsql3.Append(" and m.depositnumber=" & depositNo & " ")

                    strsql4.Append("select " & strSupTransCodeTrnView _
                    & ",tp.name as trntype,m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPad _
                    & ", m.valuedate as TemValueDate, m.trndate as Temtdate , m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode ,m.chequedate,m.Supervisor ")
                    If BankNature = 14 Then
                        strsql4.Append(" ,nvl(m.authorisationtime,nvl(m.entrytime,m.trndate)) as AuthoTime ")
                    End If
                    strsql4.Append("from " & strTempMonthlyTransactions & " m,accounts a,transactiontype tp where m.type = tp.code(+) and m.authorised=1 and nvl(m.status,0)=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strNDispCLGCode & "")
                Else
                    strsql3.Append("select " & strSupTransCodeTrnView _
                    & ",trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPad _
                    & " , m.valuedate as TemValueDate,m.trndate as Temtdate, m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode,m.chequedate,m.Supervisor  ")
                    If BankNature = 11 OrElse BankNature = 19 Then
                        strsql3.Append(",isnull(m.authorisationtime,isnull(m.entrytime,m.trndate)) as AuthoTime ")
                    End If
                    strsql3.Append("from " & strTempMonthlyTransactions & " m,accounts a where m.authorised=1 and m.status=0  and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strNDispCLGCode & "")
                    If depositNo > 0 Then strsql3.Append(" and m.depositnumber=" & depositNo & " ")

                    strsql4.Append("select " & strSupTransCodeTrnView _
                    & ",trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," _
                             & strTrnViewForIntCrtdNPad _
                    & ", m.valuedate as TemValueDate, m.trndate as Temtdate,  m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode,m.chequedate,m.Supervisor ")
                    If BankNature = 11 OrElse BankNature = 19 Then
                        strsql4.Append(",isnull(m.authorisationtime,isnull(m.entrytime,m.trndate)) as AuthoTime ")
                    End If
                    strsql4.Append("from " & strTempMonthlyTransactions & " m,accounts a where m.authorised=1 and m.status=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strNDispCLGCode & "")
                    If depositNo > 0 Then strsql4.Append(" and m.depositnumber=" & depositNo & " ")
                End If

                ' Same branch restriction as in the scratch-table copy.
                If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then
                    strsql3.Append(" and m.branchcode = " & iBranchId)
                    strsql4.Append(" and m.branchcode=" & iBranchId)
                End If
                ' strsql3 takes the rows whose value date matches trndate. strsql4 takes the rows
                ' with a different value date and is also held to mFromDate to mToDate, which here
                ' equal DtFrom and DtUpTo.
                strsql3.Append(strSqlDateCond)
                strsql4.Append(strSqlClgCond)
                strsql4.Append(" and m.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'")
            End If
            ' The same split for dailytransactions: strSql2 gets the rows whose value date matches
            ' trndate, and StrSql gets the rows with a different value date.
            strSqlTrDateCond = " and d.trndate between '" & GetDateStringForSQL(DtFrom, False) & "' and '" & GetDateStringForSQL(DtUpTo, False) & "' and (d.valuedate is null or d.valuedate=d.trndate)"
            strSqlClgTrCond = " and d.trndate between '" & GetDateStringForSQL(DtFrom, False) & "' and '" & GetDateStringForSQL(DtUpTo, False) & "' and (d.valuedate is not null and d.valuedate<>d.trndate)"
            'getting actual transaction from DailyTransactions

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The daily queries use the same filters as the monthly ones, with the d alias and
                ' the transaction-type name matched by an outer join.
                strSql2.Append("select " & strSupTransCode _
                    & ",tp.name as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPadTr _
                    & ", d.valuedate as TemValueDate,  d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,d.chequedate,d.Supervisor ")
                If BankNature = 14 Then
                    strSql2.Append(" ,nvl(d.authorisationtime,nvl(d.entrytime,d.trndate)) as AuthoTime ")
                End If
                strSql2.Append(" from dailytransactions d,accounts a,transactiontype tp where d.type=tp.code(+) and d.authorised=1 and NVL(d.status,0)=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strNDispCLGTrCode & "")

                If depositNo > 0 Then strSql2.Append(" and d.depositnumber=" & depositNo & " ")
                StrSql.Append("select " & strSupTransCode _
                & ",tp.name as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPadTr _
                & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,d.chequedate,d.Supervisor ")
                If BankNature = 14 Then
                    StrSql.Append(" ,nvl(d.authorisationtime,nvl(d.entrytime,d.trndate)) as AuthoTime ")
                End If
                StrSql.Append(" from dailytransactions d,accounts a,transactiontype tp where d.type=tp.code(+) and d.authorised=1 and NVL(d.status,0)=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strNDispCLGTrCode & "")
                If depositNo > 0 Then StrSql.Append(" and d.depositnumber=" & depositNo & " ")
            Else
                strSql2.Append("select " & strSupTransCode _
                    & ",isnull(tp.name,'') as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPadTr _
                    & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,d.chequedate,d.Supervisor ")
                If BankNature = 11 OrElse BankNature = 19 Then
                    strSql2.Append(",isnull(d.authorisationtime,isnull(d.entrytime,d.trndate)) as AuthoTime ")
                End If
                strSql2.Append("from dailytransactions d left outer join transactiontype tp on d.type = tp.code,accounts a where d.authorised=1 and d.status=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strNDispCLGTrCode & "")
                If depositNo > 0 Then strSql2.Append(" and d.depositnumber=" & depositNo & " ")
                ' This type-name column has no alias. In a SQL Server UNION ALL the column names
                ' come from the first SELECT, so the column still appears as trntype when StrSql
                ' follows strSql2.
                StrSql.Append("select " & strSupTransCode _
                    & ",isnull(tp.name,''),d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPadTr _
                & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,d.chequedate,d.Supervisor ")
                If BankNature = 11 OrElse BankNature = 19 Then
                    StrSql.Append(",isnull(d.authorisationtime,isnull(d.entrytime,d.trndate)) as AuthoTime ")
                End If
                StrSql.Append("from dailytransactions d left outer join transactiontype tp on d.type = tp.code,accounts a where d.authorised=1 and d.status=0 and  d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strNDispCLGTrCode & "")
                If depositNo > 0 Then StrSql.Append(" and d.depositnumber=" & depositNo & " ")
            End If
            strSql2.Append(strSqlTrDateCond)
            StrSql.Append(strSqlClgTrCond)
            If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then
                strSql2.Append(" and d.branchcode = " & iBranchId)
                StrSql.Append(" and d.branchcode=" & iBranchId)
            End If
            'Below code for clearingbooking slip
            If nUpto = 1 Then
                ' With grouping on, slip-booked daily rows are removed one by one and added back
                ' as one row per booking batch. The inner query groups clearingslipbooking by
                ' BatchAuto, sums Amount into ClgBal and keeps the largest dailyAuto. That daily
                ' row supplies the other columns, and particulars, cheque number and cheque date
                ' are null. Example: slips of 100, 200 and 50 on daily autos 7, 8 and 9 in one
                ' batch become one row of 350 with recno 9.
                strSql2.Append(" and d.auto not in(select dailyauto from clearingslipbooking cs where cs.acno = d.acno and cs.dailytrndate = d.trndate and cs.branchcode=d.branchcode) ")
                strSql2.Append(" Union all select " & strSupTransCode _
                  & "," & GetIsNullForSQL() & "((select name from transactiontype where code=d.type),'') as trntype,null as particulars, null as chequenumber,d.depositnumber,d.crdr,ClgBal as amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPadTr _
                  & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode,null as chequedate,d.Supervisor ")
                ' Adds AuthoTime to the batch rows under the same bank-nature and database tests
                ' as the rows they are unioned with (14 on Oracle, 11 or 19 on SQL Server),
                ' keeping the column counts equal.
                Select Case BankNature
                    Case 11, 14, 19
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            If BankNature = 14 Then strSql2.Append(",nvl(d.authorisationtime,nvl(d.entrytime,d.trndate)) as AuthoTime ")
                        Else
                            If BankNature <> 14 Then strSql2.Append(",isnull(d.authorisationtime,isnull(d.entrytime,d.trndate)) as AuthoTime ")
                        End If
                End Select
                ' Only same-value-date rows (strSqlTrDateCond) enter the batch sum, matching
                ' strSql2, which this part is appended to.
                strSql2.Append(" from (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal from clearingslipbooking c,Dailytransactions d where  c.acno=d.acno and c.Dailytrndate = d.Trndate And c.dailyauto = d.auto and c.branchcode=d.branchcode and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0 " & strSqlTrDateCond & " group by c.BatchAuto,c.Acno,c.Dailytrndate) cs," _
                              & "  Dailytransactions d,accounts a  where d.acno = a.acno and  cs.acno=d.acno and cs.Dailytrndate = d.Trndate And cs.dailyauto = d.auto  and d.acno=" & dblAcNo)
                If depositNo > 0 Then strSql2.Append(" and d.depositnumber=" & depositNo & " ")
                If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then
                    strSql2.Append(" and d.branchcode = " & iBranchId)
                End If

                ' The same batch grouping for the scratch-table rows in strsql3, using
                ' strSqlDateCond so it matches strsql3's own date split.
                strsql3.Append(" and m.auto not in(select dailyauto from clearingslipbooking cs where cs.acno = m.acno and cs.dailytrndate = m.trndate and cs.branchcode=m.branchcode) ")
                strsql3.Append(" Union all select " & strSupTransCodeTrnView _
                  & "," & GetIsNullForSQL() & "((select name from transactiontype where code=m.type),'') as trntype,null as particulars, null as chequenumber,m.depositnumber,m.crdr,ClgBal as amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," _
                    & strTrnViewForIntCrtdNPad _
                  & " , m.valuedate as TemValueDate,m.trndate as Temtdate, m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode,null as chequedate,m.Supervisor  ")
                Select Case BankNature
                    Case 11, 14, 19
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            If BankNature = 14 Then strsql3.Append(",nvl(m.authorisationtime,nvl(m.entrytime,m.trndate)) as AuthoTime ")
                        Else
                            If BankNature <> 14 Then strsql3.Append(",isnull(m.authorisationtime,isnull(m.entrytime,m.trndate)) as AuthoTime ")
                        End If
                End Select
                strsql3.Append(" from (select c.acno, c.Dailytrndate, max(c.dailyAuto) as DailyAuto,Sum(c.Amount) as ClgBal from clearingslipbooking c," & strTempMonthlyTransactions & " m where  c.acno=m.acno and c.Dailytrndate = m.Trndate And c.dailyauto = m.auto and c.branchcode=m.branchcode and m.authorised=1 and " & GetIsNullForSQL() & "(m.status,0)=0 " & strSqlDateCond & " group by c.BatchAuto,c.Acno,c.Dailytrndate) cs,  " _
                & strTempMonthlyTransactions & " m,accounts a  where m.acno = a.acno and  cs.acno=m.acno and cs.Dailytrndate = m.Trndate And cs.dailyauto = m.auto  and m.acno=" & dblAcNo)
                If depositNo > 0 Then strsql3.Append(" and m.depositnumber=" & depositNo & " ")
                If dblAcNo > 9999001000000.0 AndAlso iBranchId <> 9999 Then
                    strsql3.Append(" and m.branchcode = " & iBranchId)
                End If

            End If
            ''below line is added for applying Case Start Date
            If OptionId = 6 Then
                ' Option 6 reads only the scratch-table queries, since the range is a single
                ' closed day, and sorts by date then recno. AuthoTime is added to the sort only
                ' for base type 6 with bank nature 14 on Oracle or 11 on SQL Server.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    If (BankNature = 14) And (intBaseType = 6) Then
                        dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by tdate,AuthoTime,recno", "Dailytransactions", True)
                    Else
                        dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by tdate,recno", "Dailytransactions", True)

                    End If


                Else
                    If (BankNature = 11) And (intBaseType = 6) Then
                        dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by m.trndate,AuthoTime,recno", "Dailytransactions", True)
                    Else
                        dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by m.trndate,recno", "Dailytransactions", True)

                    End If


                End If
            Else
                ' Options 2 to 5 can mix monthly and daily rows. Other values, option 1 included,
                ' reach the last Else and read only the daily queries.
                If OptionId = 3 Or OptionId = 2 Or OptionId = 4 Or OptionId = 5 Then
                    ' When the whole option-4 range lies before the working date, the daily
                    ' queries are emptied and only scratch-table rows are read.
                    If OptionId = 4 AndAlso DtFrom < NextdayDate And DtUpTo < NextdayDate Then
                        strSql2.Length = 0
                        StrSql.Length = 0
                    End If
                    ' When the range starts on the working date there is no scratch table, so only
                    ' the daily queries remain.
                    If DtFrom = NextdayDate Then
                        strsql3.Length = 0 'here only actual
                        strsql4.Length = 0 'here only actual
                    End If
                    oBankParameters = New dBankParameters
                    ' With a reporting server, the scratch-table rows and the daily rows are read
                    ' by two queries, both on the main database where the scratch table was made.
                    ' Each result is sorted on its own and then the two are merged in memory.
                    blnReportingServer = oBankParameters.IsReportingServerEnable()
                    ' Scratch-table queries remain, so the monthly rows are read, either on their
                    ' own or together with the daily ones.
                    If strsql3.ToString.Trim <> "" Then
                        If blnReportingServer Then
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                If (BankNature = 14) And (intBaseType <> 6) Then
                                    dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by     tdate,AuthoTime,recno", "Dailytransactions", True)
                                Else
                                    dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by     tdate,recno", "Dailytransactions", True)

                                End If
                            Else
                                If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                                    dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by m.trndate,AuthoTime,recno", "Dailytransactions", True)
                                Else
                                    dtTable = OpenDataTable(strsql3.ToString & " UNION ALL " & strsql4.ToString & " Order by m.trndate,recno", "Dailytransactions", True)

                                End If
                            End If
                            If strSql2.ToString.Trim <> "" Then
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    If (BankNature = 14) And (intBaseType = 6) Then
                                        strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by     tdate,AuthoTime,recno ")
                                    Else
                                        strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by     tdate,recno ")
                                    End If
                                Else
                                    If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                                        strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,AuthoTime,recno ")
                                    Else
                                        strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,recno ")
                                    End If

                                End If

                                dtTable2 = OpenDataTable(strSql2.ToString, "Dailytransactions", True)
                            End If
                            ' DataTable.Merge copies the daily rows into dtTable after the
                            ' scratch-table rows, and AcceptChanges marks them unchanged. Nothing
                            ' re-sorts the merged table, so it holds two separately sorted blocks.
                            If IsNothing(dtTable) Then
                                dtTable = dtTable2
                            Else
                                If dtTable2 IsNot Nothing Then
                                    dtTable.Merge(dtTable2)
                                    dtTable.AcceptChanges()
                                End If
                            End If
                        Else
                            ' Without a reporting server, all four parts go into one statement
                            ' with a single ORDER BY, so monthly and daily rows interleave by
                            ' date.
                            If strSql2.ToString.Trim <> "" Then
                                strSql2.Append(" UNION ALL " & StrSql.ToString & " UNION ALL ")
                                strSql2.Append(strsql3.ToString & " UNION ALL " & strsql4.ToString)
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    If (BankNature = 14) And (intBaseType <> 6) Then
                                        strSql2.Append(" Order by     tdate,AuthoTime,recno")
                                    Else
                                        strSql2.Append(" Order by     tdate,recno")
                                    End If
                                Else
                                    If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                                        strSql2.Append(" Order by d.trndate,AuthoTime,recno")
                                    Else
                                        strSql2.Append(" Order by d.trndate,recno")
                                    End If
                                End If
                            Else
                                ' No daily part is left (option 4 wholly in the past), so the
                                ' statement is just the two scratch-table queries.
                                strSql2.Length = 0
                                strSql2.Append(strsql3.ToString & " UNION ALL " & strsql4.ToString)

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    If (BankNature = 14) And (intBaseType <> 6) Then
                                        strSql2.Append(" Order by tdate,AuthoTime,recno")
                                    Else
                                        strSql2.Append(" Order by tdate,recno")
                                    End If
                                Else
                                    If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                                        strSql2.Append(" Order by m.trndate,AuthoTime,recno")
                                    Else
                                        strSql2.Append(" Order by m.trndate,recno")
                                    End If
                                End If


                            End If
                            dtTable = OpenDataTable(strSql2.ToString, "Dailytransactions", True)
                        End If
                    Else
                        ' No scratch-table rows apply, so only the two daily queries are joined
                        ' and sorted.
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            If (BankNature = 14) And (intBaseType <> 6) Then
                                strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by  tdate,AuthoTime,recno ")
                            Else
                                strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by  tdate,recno ")
                            End If
                        Else
                            If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                                strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,AuthoTime,recno ")
                            Else
                                strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,recno ")
                            End If
                        End If
                        dtTable = OpenDataTable(strSql2.ToString, "Dailytransactions", True)
                    End If

                Else
                    ' Option 1 and any other option not handled above: the working-date daily rows
                    ' only.
                    If (DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                        If (BankNature = 14) And (intBaseType <> 6) Then
                            strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by     tdate,AuthoTime,recno ")
                        Else
                            strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by     tdate,recno ")
                        End If
                    Else
                        If (BankNature = 11 Or BankNature = 19) And (intBaseType <> 6) Then
                            strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,AuthoTime,recno ")
                        Else
                            strSql2.Append(" UNION ALL " & StrSql.ToString & " Order by d.trndate,recno ")
                        End If
                    End If

                    dtTable = OpenDataTable(strSql2.ToString, "Dailytransactions", True)
                End If

            End If

' Reached after the queries ran, and also by the GoTo from option 6 when no closed day exists. The
' opening balance comes from GetOpeningBalForSpecificDates for this account, range and branch. No
' row falls back to the OpeningBalance argument, and a DBNull value becomes 0.
LoadBalances:
            oBalances = New dBalances
            tempTable = oBalances.GetOpeningBalForSpecificDates(dblAcNo, DtFrom, DtUpTo, iBranchId)
            If tempTable.Rows.Count = 0 Then
                'get openingbalance from account master
                crRetOpeningBal = OpeningBalance
            Else
                crRetOpeningBal = IIf(IsDBNull(tempTable.Rows(0)(0)), 0, tempTable.Rows(0)(0))


                If pSkipIntrestVchForRD = True Then
                    ' The recurring-deposit interest up to DtFrom is taken off only when it is
                    ' positive and smaller than the balance. A balance of 10000 with interest 250
                    ' gives 9750. A balance of 200 with interest 250 stays 200.
                    Dim crRDInt As Decimal = oBalances.GetRDInterestAsOnDate(dblAcNo, DtFrom, 0)
                    If crRDInt > 0 And crRetOpeningBal > crRDInt Then
                        crRetOpeningBal = crRetOpeningBal - crRDInt
                    End If
                End If
            End If
            ''Opening balance is 0 for BMA in empty CSV print
            ''THIS CODE REQUIRED ONLY FOR BMA
            If intBaseType = 5 And BankNature = 14 Then
                ' Runs after the deposit-interest step, and also when the opening balance came
                ' from the OpeningBalance argument. It subtracts the amount GetTrnForBalforBMA
                ' returns for DtFrom and base type 5.
                crRetOpeningBal = crRetOpeningBal - oBalances.GetTrnForBalforBMA(dblAcNo, DtFrom, 5)
            End If

            'Opening Balance for Deposit account (RD, FD) in Pigmy and shg modules must be 0 when printing Saving F12 for RD, FD created after start date
            If (intBaseType = 6 And BankNature = 11 And depositNo > 0) AndAlso Not IsNothing(oBalances.GetOverDueDate(dblAcNo, depositNo)) AndAlso Not IsDBNull(oBalances.GetOverDueDate(dblAcNo, depositNo)) AndAlso oBalances.GetOverDueDate(dblAcNo, depositNo) < DtFrom Then
                crRetOpeningBal = 0
            End If

            ' The range used is written back into the ByRef Objects. For example, option 2 hands
            ' back the statement date and the working date, so the caller can print what was
            ' actually covered.
            FromDate = DtFrom
            ToDate = DtUpTo
            Return dtTable
        Catch ex As Exception
            ' Any failure, including one in the scratch-table copy, is rethrown through
            ' LANVOVEXError. The Finally block below still runs.
            Throw LANVOVEXError(ex, "GetListForPartyStatement", gModuleName, True)
        Finally
            ' Runs on every exit, success or exception, so the scratch table does not outlive the
            ' call.
            DropTableExist(strTempMonthlyTransactions, True)
            If strSql2 IsNot Nothing Then
                strSql2.Length = 0
                strSql2 = Nothing
            End If
            If strsql3 IsNot Nothing Then
                strsql3.Length = 0
                strsql3 = Nothing
            End If
            If StrSql IsNot Nothing Then
                StrSql.Length = 0
                StrSql = Nothing
            End If
            If strsql4 IsNot Nothing Then
                strsql4.Length = 0
                strsql4 = Nothing
            End If
            If strBuilder IsNot Nothing Then
                strBuilder.Length = 0
                strBuilder = Nothing
            End If
            ' The branch, balance and daily-result tables are cleared and disposed here. dtTable
            ' is not, because it is the return value. Disposing dtTable2 does not affect it,
            ' because Merge copied those rows into dtTable.
            If dtBranch IsNot Nothing Then
                dtBranch.Clear()
                dtBranch.Dispose()
                dtBranch = Nothing
            End If
            If tempTable IsNot Nothing Then
                tempTable.Clear()
                tempTable.Dispose()
                tempTable = Nothing
            End If
            oBalances = Nothing
            If dtTable2 IsNot Nothing Then
                dtTable2.Clear()
                dtTable2.Dispose()
                dtTable2 = Nothing
            End If
        End Try
    End Function
End Class
