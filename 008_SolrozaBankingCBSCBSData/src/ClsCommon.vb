' Provides an abstract base for data classes: it reads report paths and entity details from
' application settings, maps the configured database type, and computes loan overdue figures for a
' range of loan account numbers. Both overdue methods build one SELECT over accounts, balances,
' account types, account codes and loan details. Limit subqueries in that SELECT are filtered by
' renewal rules read from dBankParameters, and the result is either read into a DataTable or
' materialized into a work table named from the terminal. Loan_OverDue_Calculation_Table then
' adjusts each row in memory, returns the figures through ByRef arguments, and writes the rows
' back when it created a table. Loan_OverDue_Calculation_Table_ARS applies the same adjustments as
' a fixed sequence of UPDATE statements on the work table, so each statement depends on columns
' set by the ones before it. DBType decides throughout whether SQL Server or Oracle syntax is
' produced.
Imports Solroza.Banking.CBS.DBConnections.DBOperations
Imports System.Transactions.TransactionScopeOption
Imports System.Transactions

''' <summary>
''' Declared MustInherit, so it is used only through derived classes. It inherits DataCommon and
''' adds settings-derived fields and the overdue calculations, and its two constructors forward
''' directly to the matching base constructors.
''' </summary>
Public MustInherit Class clsCommon
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    'DBConnection Objects Create
    Private Const CONTACTVENDOR As String = "Please contact your software Vendor, Solroza Softwate & Telecommunication Ltd."
    Private Const modName As String = "clsCommon"
    Public Conn As OleDb.OleDbConnection
    Private Const ERRORLOGFILE As String = "Error.log"
    Private ConnectStr As String = ""
    ''' <summary>
    ''' Each of these field initializers runs once, when an instance is built, so a settings change
    ''' reaches only objects created afterwards. Concatenating with &amp; treats a missing setting
    ''' as an empty string, so a missing RPTPath still yields a path of just a backslash instead of
    ''' raising an error.
    ''' </summary>
    Public mRPTPath As String = System.Configuration.ConfigurationManager.AppSettings("RPTPath") & "\"
    ''' <summary>
    ''' Same RPTPath root with a fixed subfolder appended; it behaves like mRPTPath when the setting
    ''' is absent.
    ''' </summary>
    Public mDAP As String = System.Configuration.ConfigurationManager.AppSettings("RPTPath") & "\All1512\"
    ''' <summary>
    ''' Declared without an As clause, so it is typed Object and keeps the setting's raw value, a
    ''' String or Nothing, without conversion.
    ''' </summary>
    Public MReportType = System.Configuration.ConfigurationManager.AppSettings("ReportType")
    Public MQuery As String = String.Empty
    ''' <summary>
    ''' Raw ForexDB setting, left as Nothing when the key is absent; unlike the report paths, no
    ''' separator or suffix is added.
    ''' </summary>
    Public GetForexDB As String = System.Configuration.ConfigurationManager.AppSettings("ForexDB")
    ''' <summary>
    ''' These entity and contact fields are copied verbatim from settings keys of the same names,
    ''' with no validation or formatting, and an absent key leaves the field as Nothing.
    ''' </summary>
    Public mTINID As String = System.Configuration.ConfigurationManager.AppSettings("TINID")
    Public mLegalEntityFullName As String = System.Configuration.ConfigurationManager.AppSettings("LegalEntityFullName")
    Public mHouseNumber As String = System.Configuration.ConfigurationManager.AppSettings("HouseNumber")
    Public mStreetName As String = System.Configuration.ConfigurationManager.AppSettings("StreetName")
    Public mDistrictName As String = System.Configuration.ConfigurationManager.AppSettings("DistrictName")
    Public mLocationName As String = System.Configuration.ConfigurationManager.AppSettings("LocationName")
    Public mCityName As String = System.Configuration.ConfigurationManager.AppSettings("CityName")
    Public mHomePhone As String = System.Configuration.ConfigurationManager.AppSettings("HomePhone")
    Public mBusinessPhone As String = System.Configuration.ConfigurationManager.AppSettings("BusinessPhone")
    Public mMobilePhone As String = System.Configuration.ConfigurationManager.AppSettings("MobilePhone")
    ''' <summary>
    ''' A Const, so any assembly compiled against this class carries the value 9999 inside its own
    ''' code rather than reading it at run time.
    ''' </summary>
    Public Const HOBRANCHCODE As Integer = 9999


    ''' <summary>
    ''' In VB.NET one As clause applies to every name in a Dim list, so all six of these globals are
    ''' Strings, and they stay Nothing until a caller assigns them.
    ''' </summary>
    Public gblUserId, gblTerminalID As String
    Public gblBankName, gblBranchName, gblBranchCity, gblBranchState As String
    ''' <summary>
    ''' Maps the DBTYPE setting to the RDBMS enum that clsSqlParser uses. The text is upper-cased
    ''' first, so any casing of SQLSERVER, ORACLE or MYSQL matches; any other value, including an
    ''' unset key, falls through to SqlServer.
    ''' </summary>
    Public Function DBaseName() As clsSqlParser.RDBMSTypeEnum
        Dim dbaseType As String = System.Configuration.ConfigurationManager.AppSettings("DBTYPE")

        dbaseType = UCase(dbaseType)
        Select Case dbaseType
            Case "SQLSERVER"
                DBaseName = clsSqlParser.RDBMSTypeEnum.SqlServer
            Case "ORACLE"
                DBaseName = clsSqlParser.RDBMSTypeEnum.Oracle
            Case "MYSQL"
                DBaseName = clsSqlParser.RDBMSTypeEnum.MySql
            Case Else
                DBaseName = clsSqlParser.RDBMSTypeEnum.SqlServer
        End Select

    End Function

    ''' <summary>
    ''' Computes overdue figures on mWorkingDate for loan accounts numbered from inpSAcno to
    ''' inpEAcno. It selects one row per account, turns nulls into zero and applies the interest
    ''' grace rule. It then moves recoveries between principal, penal, interest and charges, and
    ''' derives TotDue, totrec, LOANOVERDUE, net dues and the overdue installment count. The ByRef
    ''' outputs are overwritten for each row, so after the loop they hold the last account in Acno
    ''' order, and equal bounds give a single account. Returns True, or False when writing a created
    ''' table back fails.
    ''' </summary>
    Public Function Loan_OverDue_Calculation_Table(ByRef inpSAcno As Double, ByRef inpEAcno As Double, ByRef outLoanOverDue As Decimal, _
                                              ByRef outLimitOverDue As Decimal, ByRef DuePrin As Decimal, ByRef RecPrin As Decimal, _
                                              ByRef DueInt As Decimal, ByRef RecInt As Decimal, ByRef DueChg As Decimal, _
                                              ByRef Recchg As Decimal, ByRef DuePnl As Decimal, ByRef RecPnl As Decimal, _
                                              ByRef outOverDueInstall As Integer, ByRef outDueFrom As Date, ByRef outBalance As Decimal, _
                                              ByRef outRemarks As String, ByRef mWorkingDate As Object, ByRef TerminalID As Object, _
                                              Optional ByRef CreateTable As Boolean = False, Optional ByVal odIntSinceMonths As Short = 0)
        Dim dtOverdue As New DataTable
        Dim mSqlStr As String = ""

        Try
            ' getBankNature controls two branches below: a value of 10 adds a borrower-type filter
            ' to the query, and 15 leaves penal amounts out of TotDue and totrec.
            Dim BankNature As Short = getBankNature()
            ' Appending an empty string before ToUpper stops a missing BankShortName setting from
            ' throwing. The upper-cased value is compared with one literal short name, and that
            ' match chooses a stricter grace test and rounding instead of truncation for paid
            ' installments.
            Dim BankShortName As String = (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper()
            Dim TempPrincipal As Decimal
            Dim TOTDUE As Decimal
            Dim TOTREC As Decimal
            Dim LpRemarks As String
            Dim intDate As Date
            Dim IntAmt As Decimal
            Dim lnTotInst As Short
            Dim oSql As New clsSqlParser

            oSql.RDBMSType = DBaseName()
            Dim processName As String = ""
            ' On SQL Server the # prefix makes a session-local temporary table. On Oracle the name
            ' is a plain table, and the TerminalID suffix keeps terminals from sharing one table.
            ' Both methods derive the name the same way, so a caller finds the results under the
            ' same name either way.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                processName = "#LoanOverDue" & TerminalID
            Else
                processName = "LoanOverDue" & TerminalID
            End If

            ' Any table left by an earlier run under the same name is dropped first, because both
            ' SELECT INTO and CREATE TABLE AS fail when the target table already exists.
            If CreateTable Then
                DropTableExist(processName, True)
            End If

            Dim StockRenewalLimitQry As String = ""
            Dim InspectionRenewalLimitQry As String = ""

            Dim lgDocRenewalDate As Boolean = False
            Dim lgStockRenewalDate As Boolean = False
            Dim lnDPNumOfMonths As Integer = 0

            Dim odParam As New dBankParameters
            ' The DP checking flags come from dBankParameters. Each flag that is on adds a date
            ' clause to the limit subqueries, and when both are off the limit sums count every
            ' authorised limit whose status is not 9, whatever its renewal dates.
            odParam.GetDPChekingDetails(lgDocRenewalDate, lgStockRenewalDate, lnDPNumOfMonths)

            ' Document renewal: a limit counts only while its document renewal date and its
            ' renewal date, each pushed forward by the account type's limitgraceperiod days, are
            ' on or after the working date, and a null date passes. Example: a renewal on day 100
            ' with 15 grace days still counts on working day 115 but not on day 116. The
            ' inspection variant checks only the document date.
            If lgDocRenewalDate Then
                ' Oracle adds a number of days directly to a date, whereas SQL Server needs
                ' DATEADD. In this block the working date is formatted by GetDateStringForSQL for
                ' Oracle and by SQLDATEFORMAT for SQL Server.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    StockRenewalLimitQry = " and (l.docrenewaldate is null or (l.docrenewaldate + nvl(a.limitgraceperiod,0)) >= '" & GetDateStringForSQL(mWorkingDate, False) & _
                                            "') and (l.renewaldate is null or (l.renewaldate + nvl(a.limitgraceperiod,0)) >='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                    InspectionRenewalLimitQry = " and (l.docrenewaldate is null or (l.docrenewaldate + nvl(a.limitgraceperiod,0)) >= '" & GetDateStringForSQL(mWorkingDate, False) & "')"
                Else
                    StockRenewalLimitQry = " and (l.docrenewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.docrenewaldate) >= '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & _
                                            "') and (l.renewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.renewaldate)>='" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "') "
                    InspectionRenewalLimitQry = " and (l.docrenewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.docrenewaldate) >= '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "')"
                End If

            End If

            'Stock Renewal Date
            If lgStockRenewalDate Then
                ' The stock renewal clause is appended to whatever the document clause built. A
                ' limit with a stock renewal date passes only if that date plus the grace days is
                ' not past and its todatint, with null read as 0, equals 0. A limit with no stock
                ' renewal date passes.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    StockRenewalLimitQry = StockRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (l.stockrenewaldate + nvl(a.limitgraceperiod,0))>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                    InspectionRenewalLimitQry = InspectionRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (l.stockrenewaldate + nvl(a.limitgraceperiod,0))>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                Else
                    StockRenewalLimitQry = StockRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY,isnull(a.limitgraceperiod,0),l.stockrenewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                    InspectionRenewalLimitQry = InspectionRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY,isnull(a.limitgraceperiod,0),l.stockrenewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                End If
            End If


            ' Builds one row per loan account holding balances, loan detail amounts, limit totals,
            ' earliest renewal dates from the filtered limit subqueries, and placeholder columns
            ' from TotDue to OverDueInstall that the loop fills in. The $0.00 literals are money
            ' values, so SELECT INTO types those columns as money. The 50-space Remarks literal
            ' sets that column's width. A null DrInterestApplDate is replaced by the working date,
            ' so such rows always pass the grace date test when the grace period is not negative.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                mSqlStr = "SELECT m.Acno,m.customernumber as custno,m.Actype,m.currencycode,m.Name,m.Ledger,b.clearbalance as rbal,isnull(b.pendingclg,0) as pclg," & _
                                "isnull(b.InterestInd7 + b.PenalInterestInd7,0) as unDebitInt, " & _
                                " (select top 1 rate1 from intratemaster where acno = m.acno and '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' between startingdate and endingdate and ratetype =2 order by startingdate,endingdate desc) as intratedr, " & _
                                " A.BaseType, A.AccountName,A.AlphaCode, ld.InstalmentAmount,ld.Principle,ld.DuePrinciple, " & _
                                " ld.DueInterest,ld.DueCharges,ld.duepenal,ld.RecPrinciple,ld.RecInterest,ld.RecCharges,ld.recpenal,ld.FirstInstDate, " & _
                                " ld.LastDisbDate , m.OpeningDate , ld.LoanMaturityDate  , ld.NextInstDate,ld.NumberOfInst,ld.dueinstalment as DueInst,ld.paidinstalment as PaidInst, ld.instfrequency as InstFreq, ld.InstallmentType, " & _
                                " (select IsNull(sum(l.amount), 0) from limitaccount l where l.acno=m.acno and isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limit, " & _
                                " (select IsNull(sum(l.drawingpower),0) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") drawingpower, " & _
                                " (select IsNull(sum(l.stockvalue),0) from limitaccount l where l.acno=m.acno and Isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") stockvalue, " & _
                                " (select min(l.SanctionDate) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & InspectionRenewalLimitQry & " and (l.SanctionDate is null or l.SanctionDate<='" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "')) limitSanctionDate, " & _
                                " (select min(l.renewaldate) from limitaccount l where l.acno=m.acno and Isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limitrenewaldate, " & _
                                " (select min(l.docrenewaldate) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") DocumentRenewalDate, " & _
                                " (select min(l.StockRenewalDate) from limitaccount l where l.acno = m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") StockRenewalDate, " & _
                                " (select min(i.renewaldate) from insurancemaster i, limitaccount l where i.acno=m.acno and l.limitnumber= i.limitno and i.acno = l.acno and IsNull(l.status,0)<>9 and l.authorised = 0 " & StockRenewalLimitQry & ") insrenewaldate, " & _
                                " (select min(l.InspRenewalDate) from limitaccount l where l.acno = m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") InspectionRenewalDate, " & _
                                " $0.00 TotDue,$0.00 TotRec,$0.00 NetDuePrn,$0.00 NetDueInt,$0.00 NetDueChg,$0.00 NetDuePenal,$0.00 LoanOverDue,$0.00 LimitOverDue,0 as OverDueInstall, " & _
                                " (SELECT rp.instalmentdate from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1) as DueFrom, " & _
                                " IsNull(b.clearbalance,0)+IsNull(b.pendingclg,0) as Balance,'                                                  ' Remarks,Ac.Purpose , isnull(a.intgracePeriod,0)  as intgracePeriod ,isnull(b.InterestIndDr,0) as InterestIndDr , case when isnull(b.DrInterestApplDate,'')='' then '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' else b.DrInterestApplDate end  as  DrInterestApplDate "

                ' SELECT INTO needs the INTO clause after the select list and before FROM, which
                ' is why it is inserted here, between the two halves of the text.
                If CreateTable Then mSqlStr = mSqlStr & " INTO " & processName

                ' Comma joins are used, with the join conditions in the WHERE clause added below.
                ' The optional INNER JOIN attaches to loandetails, the last table in the list.
                mSqlStr = mSqlStr & " from accounts m, accountmaster b, accounttype a,AccountCodes Ac, loandetails ld "

                ' When positive, an account stays only if some nature 1 interest applied by the
                ' working date is more than odIntSinceMonths month boundaries older than both the
                ' working date and LAstDtRec, where a null LAstDtRec counts as the working date.
                ' Example with 3: interest applied four months back and no LAstDtRec gives 4 > 3
                ' on both tests, so the account is kept.
                If odIntSinceMonths > 0 Then
                    mSqlStr = mSqlStr & " inner join (select distinct acno from interestmaster where acno in(select acno from accounts where status <> 9 and basetype=5) and intnature = 1 and intapplydate <='" & (GetDateStringForSQL(mWorkingDate, False)) & "' "
                    mSqlStr = mSqlStr & " and datediff(m,IntApplydate,isnull(LAstDtRec,'" & (GetDateStringForSQL(mWorkingDate, False)) & "')) >" & odIntSinceMonths & _
                                    " and datediff(m,IntApplydate,'" & (GetDateStringForSQL(mWorkingDate, False)) & "') >" & odIntSinceMonths & ") IM on ld.Acno = IM.Acno "
                End If

                ' Keeps base type 5 accounts with authorised = 0 and a status other than 9. The
                ' account-number range is inclusive at both ends.
                mSqlStr = mSqlStr & " where m.acno = b.acno and m.acno =ld.acno and m.actype = a.code and m.currencycode=a.currencycode and b.acno=Ac.Acno and  a.basetype =5 and m.authorised =0 and IsNull(m.status,0) <>9 and m.acno between " & inpSAcno & " and " & inpEAcno

                ' When getBankNature returns 10, only account types flagged as borrower types with
                ' a non-zero borroweractype are kept.
                If BankNature = 10 Then
                    mSqlStr = mSqlStr & " and isnull(a.isborrowertype,0) <> 0 and isnull(borroweractype,0) <>0 "
                End If
                ' Sorting by Acno makes the row loop visit accounts in number order, which decides
                ' whose figures are left in the ByRef outputs.
                mSqlStr = mSqlStr & " ORDER BY M.Acno"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The Oracle text builds the table with CREATE TABLE AS when a table is wanted,
                ' and uses nvl, so null amounts are already 0 when read.
                mSqlStr = " SELECT m.Acno,m.customernumber as custno,m.Actype,m.currencycode,m.Name,m.Ledger,b.clearbalance as rbal,nvl(b.pendingclg,0) as pclg," & _
                    "nvl(b.InterestInd7,0) + nvl(b.PenalInterestInd7,0) as unDebitInt, " & _
                    " (select rate1 from (select rate1,startingdate,endingdate,acno from intratemaster where '" & GetDateStringForSQL(mWorkingDate, False) & "' between startingdate and endingdate  and ratetype =2 order by startingdate,endingdate desc) where acno = m.acno and rownum <2) as intratedr, " & _
                    " A.BaseType, A.AccountName,A.AlphaCode, nvl(ld.InstalmentAmount,0) as InstalmentAmount,nvl(ld.Principle,0) as Principle,nvl(ld.DuePrinciple,0) as DuePrinciple, " & _
                    " nvl(ld.DueInterest,0) as DueInterest,nvl(ld.DueCharges,0) as DueCharges,nvl(ld.duepenal,0) as duepenal,nvl(ld.RecPrinciple,0) as RecPrinciple,nvl(ld.RecInterest,0) as RecInterest,nvl(ld.RecCharges,0) as RecCharges,nvl(ld.recpenal,0) as recpenal,ld.FirstInstDate, " & _
                    " ld.LastDisbDate , m.OpeningDate , ld.LoanMaturityDate , ld.NextInstDate,nvl(ld.NumberOfInst,0) as NumberOfInst,nvl(ld.dueinstalment,0) as DueInst,nvl(ld.paidinstalment,0) as PaidInst, nvl(ld.instfrequency,0) as InstFreq, nvl(ld.InstallmentType,0) as InstallmentType, " & _
                    " (select nvl(sum(l.amount), 0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limit, " & _
                    " (select nvl(sum(l.drawingpower),0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") drawingpower, " & _
                    " (select nvl(sum(l.stockvalue),0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") stockvalue, " & _
                    " (select min(l.SanctionDate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & InspectionRenewalLimitQry & " and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mWorkingDate, False) & "')) limitSanctionDate, " & _
                    " (select min(l.renewaldate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limitrenewaldate, " & _
                    " (select min(l.docrenewaldate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") DocumentRenewalDate, " & _
                    " (select min(l.StockRenewalDate) from limitaccount l where l.acno = m.acno and NVL(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") StockRenewalDate, " & _
                    " (select min(i.renewaldate) from insurancemaster i, limitaccount l where i.acno=m.acno and l.limitnumber= i.limitno and i.acno = l.acno and NVL(l.status,0)<>9 and l.authorised = 0 " & StockRenewalLimitQry & ") insrenewaldate, " & _
                    " (select min(l.InspRenewalDate) from limitaccount l where l.acno = m.acno and NVL(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") InspectionRenewalDate, " & _
                    " 0.00 TotDue,0.00 TotRec,0.00 NetDuePrn,0.00 NetDueInt,0.00 NetDueChg,0.00 NetDuePenal,0.00 LoanOverDue,0.00 LimitOverDue,0 as OverDueInstall, " & _
                    " (SELECT rp.instalmentdate from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1) as DueFrom, " & _
                    " nvl(b.clearbalance,0)+nvl(b.pendingclg,0) as Balance,'                                                  ' Remarks ,Ac.Purpose , nvl(a.intgracePeriod,0)  as intgracePeriod ,nvl(b.InterestIndDr,0) as InterestIndDr , " & _
                    " case when b.DrInterestApplDate is null then to_date('" & GetDateStringForSQL(mWorkingDate, False) & "') else b.DrInterestApplDate end  as  DrInterestApplDate "

                If CreateTable Then mSqlStr = "create table " & processName & " as " & mSqlStr

                ' The Oracle text has no odIntSinceMonths join, so that argument has no effect
                ' when DBType is Oracle.
                mSqlStr = mSqlStr & " from accounts m, accountmaster b, loandetails ld, accounttype a, AccountCodes ac " & _
                    " where m.acno = b.acno and m.acno =ld.acno and m.actype = a.code and m.currencycode=a.currencycode and b.acno = ac.acno and  a.basetype =5 and m.authorised =0 and nvl(m.status,0) <>9 and m.acno between " & inpSAcno & " and " & inpEAcno
                If BankNature = 10 Then
                    mSqlStr = mSqlStr & " and nvl(a.isborrowertype,0) <> 0 and nvl(borroweractype,0) <>0 "
                End If
                mSqlStr = mSqlStr & " ORDER BY M.Acno"
            End If
            ' With CreateTable the rows are first materialized, then read back with SELECT * so
            ' the DataTable's columns match the table, and only then is acno made the primary key.
            ' SQL Server calls pass False as the second argument and Oracle calls pass True. A #
            ' table is visible only in the session that created it, so every SQL Server step has
            ' to reach it through that session.
            If CreateTable Then
                dtOverdue = New DataTable
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(mSqlStr, False, 180) ' for sql
                    dtOverdue = OpenDataTable("select * from " & processName, processName, False)
                    mSqlStr = " alter table " & processName & " add constraint  Pk_Key_" & processName & "  PRIMARY KEY (acno)" ' for sql
                    ExecuteQuery(mSqlStr, False, 180)
                Else
                    ExecuteQuery(mSqlStr, True, 180) ' for oracle
                    dtOverdue = OpenDataTable("select * from " & processName, processName, True)
                    mSqlStr = " alter table " & processName & " add constraint  Pk_Key_" & processName & "  PRIMARY KEY (acno)" ' for oracle
                    ExecuteQuery(mSqlStr, True, 180)
                End If
            Else
                ' Without CreateTable the select is only read into memory under processName. No
                ' table is created, and the loop's changes stay in dtOverdue.
                dtOverdue = OpenDataTable(mSqlStr, processName, True)
            End If

            ' An empty result skips the loop, leaves every ByRef output as the caller passed it,
            ' and still returns True.
            If dtOverdue.Rows.Count > 0 Then
                For NewLoop As Integer = 0 To dtOverdue.Rows.Count - 1
                    ' TempPrincipal and LpRemarks are reset for each row, and LpRemarks stays
                    ' empty, so Remarks is always written as an empty string.
                    TempPrincipal = 0
                    LpRemarks = ""
                    ' Nulls in the due and recovered columns become 0 before any arithmetic,
                    ' because DBNull in the sums and comparisons below would throw. This step
                    ' matters for SQL Server rows, whose loan amounts are not wrapped in a null
                    ' replacement.
                    dtOverdue.Rows(NewLoop)("DuePrinciple") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("DuePrinciple")), 0, dtOverdue.Rows(NewLoop)("DuePrinciple"))
                    dtOverdue.Rows(NewLoop)("DueInterest") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("DueInterest")), 0, dtOverdue.Rows(NewLoop)("DueInterest"))
                    ' The interest grace rule applies only when InterestIndDr is 0. The grace end
                    ' is DrInterestApplDate plus intgracePeriod days. While the working date has
                    ' not passed that end, the last applied interest from
                    ' GetLastAppliedIntrestAmount is taken off DueInterest, but only if it does
                    ' not exceed DueInterest, so this step cannot make DueInterest negative.
                    ' Example: interest applied on day 10 with 5 grace days gives an end of day
                    ' 15.
                    If Val(dtOverdue.Rows(NewLoop)("InterestIndDr")) = 0 Then
                        If Not dtOverdue.Rows(NewLoop)("DrInterestApplDate") Is Nothing Then
                            If Not IsDBNull(dtOverdue.Rows(NewLoop)("DrInterestApplDate")) Then
                                intDate = dtOverdue.Rows(NewLoop)("DrInterestApplDate")
                                intDate = DateAdd(DateInterval.Day, CDbl(dtOverdue.Rows(NewLoop)("intgracePeriod")), intDate)

                                ' For the one bank short name tested here, the grace end day
                                ' itself does not count. With an end of day 15, working day 15
                                ' keeps the full DueInterest for that bank, while other banks
                                ' still reduce it on day 15.
                                If BankShortName = "JAIHIND" Then
                                    If mWorkingDate <= intDate And mWorkingDate <> intDate Then
                                        IntAmt = GetLastAppliedIntrestAmount(dtOverdue.Rows(NewLoop)("AcNo"), mWorkingDate, dtOverdue.Rows(NewLoop)("intgracePeriod"))
                                        If IntAmt <= dtOverdue.Rows(NewLoop)("DueInterest") Then
                                            dtOverdue.Rows(NewLoop)("DueInterest") = dtOverdue.Rows(NewLoop)("DueInterest") - IntAmt
                                        End If
                                    End If
                                Else
                                    If mWorkingDate <= intDate Then
                                        IntAmt = GetLastAppliedIntrestAmount(dtOverdue.Rows(NewLoop)("AcNo"), mWorkingDate, dtOverdue.Rows(NewLoop)("intgracePeriod"))
                                        If IntAmt <= dtOverdue.Rows(NewLoop)("DueInterest") Then
                                            dtOverdue.Rows(NewLoop)("DueInterest") = dtOverdue.Rows(NewLoop)("DueInterest") - IntAmt
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    dtOverdue.Rows(NewLoop)("DueCharges") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("DueCharges")), 0, dtOverdue.Rows(NewLoop)("DueCharges"))
                    dtOverdue.Rows(NewLoop)("DuePenal") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("DuePenal")), 0, dtOverdue.Rows(NewLoop)("DuePenal"))
                    dtOverdue.Rows(NewLoop)("RecPrinciple") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("RecPrinciple")), 0, dtOverdue.Rows(NewLoop)("RecPrinciple"))
                    dtOverdue.Rows(NewLoop)("RecInterest") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("RecInterest")), 0, dtOverdue.Rows(NewLoop)("RecInterest"))
                    dtOverdue.Rows(NewLoop)("RecCharges") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("RecCharges")), 0, dtOverdue.Rows(NewLoop)("RecCharges"))
                    dtOverdue.Rows(NewLoop)("RecPenal") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("RecPenal")), 0, dtOverdue.Rows(NewLoop)("RecPenal"))
                    ' dueinst and paidinst default to 0 as well, and a dueinst of 0 later forces
                    ' LOANOVERDUE to 0.
                    dtOverdue.Rows(NewLoop)("dueinst") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("dueinst")), 0, dtOverdue.Rows(NewLoop)("dueinst"))
                    dtOverdue.Rows(NewLoop)("paidinst") = IIf(IsDBNull(dtOverdue.Rows(NewLoop)("paidinst")), 0, dtOverdue.Rows(NewLoop)("paidinst"))


                    ' For InstallmentType 1, any DuePrinciple above the loan's Principle is moved
                    ' into interest. Example: DuePrinciple 12000 on a Principle of 10000 adds 2000
                    ' to DueInterest and caps TempPrincipal at 10000. When Principle is null,
                    ' nothing is moved.
                    If dtOverdue.Rows(NewLoop)("InstallmentType") = 1 Then
                        TempPrincipal = dtOverdue.Rows(NewLoop)("DuePrinciple")
                        If Not IsDBNull(dtOverdue.Rows(NewLoop)("Principle")) Then
                            If TempPrincipal > dtOverdue.Rows(NewLoop)("Principle") Then
                                dtOverdue.Rows(NewLoop)("DueInterest") = dtOverdue.Rows(NewLoop)("DueInterest") + (TempPrincipal - dtOverdue.Rows(NewLoop)("Principle"))
                                TempPrincipal = dtOverdue.Rows(NewLoop)("Principle")
                            End If
                        End If

                        If Not IsDBNull(dtOverdue.Rows(NewLoop)("Principle")) Then
                            If TempPrincipal > dtOverdue.Rows(NewLoop)("DuePrinciple") Then
                                dtOverdue.Rows(NewLoop)("DuePrinciple") = TempPrincipal
                            End If
                        End If

                    Else
                        ' For other installment types, a negative DuePrinciple is floored at 0
                        ' before recoveries are moved between heads.
                        If dtOverdue.Rows(NewLoop)("DuePrinciple") < 0 Then
                            dtOverdue.Rows(NewLoop)("DuePrinciple") = 0
                        End If
                        TempPrincipal = dtOverdue.Rows(NewLoop)("DuePrinciple") + dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DueCharges") + dtOverdue.Rows(NewLoop)("DuePenal")
                        ' Recovered principal first covers unpaid penal, then interest, then
                        ' charges, and each step uses whatever principal is left. Example:
                        ' DuePenal 100, RecPenal 40 and RecPrinciple 500 give 540, which exceeds
                        ' 100, so RecPenal becomes 100 and RecPrinciple 440. With RecPrinciple 30
                        ' the sum is 70, which does not exceed 100, so RecPenal becomes 70 and
                        ' RecPrinciple 0.
                        If (dtOverdue.Rows(NewLoop)("DuePenal") > dtOverdue.Rows(NewLoop)("RecPenal")) And (dtOverdue.Rows(NewLoop)("RecPrinciple") > 0) Then
                            If ((dtOverdue.Rows(NewLoop)("RecPenal") + dtOverdue.Rows(NewLoop)("RecPrinciple")) > dtOverdue.Rows(NewLoop)("DuePenal")) Then
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecPenal") - dtOverdue.Rows(NewLoop)("DuePenal")
                                dtOverdue.Rows(NewLoop)("RecPenal") = dtOverdue.Rows(NewLoop)("DuePenal")
                            Else
                                dtOverdue.Rows(NewLoop)("RecPenal") = dtOverdue.Rows(NewLoop)("RecPenal") + dtOverdue.Rows(NewLoop)("RecPrinciple")
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = 0
                            End If
                        End If


                        ' Interest gets the same treatment from the principal the penal step left.
                        ' A row whose principal was used up above is skipped, because RecPrinciple
                        ' is no longer above 0.
                        If (dtOverdue.Rows(NewLoop)("DueInterest") > dtOverdue.Rows(NewLoop)("RecInterest")) And (dtOverdue.Rows(NewLoop)("RecPrinciple") > 0) Then
                            If ((dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecPrinciple")) > dtOverdue.Rows(NewLoop)("DueInterest")) Then
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecInterest") - dtOverdue.Rows(NewLoop)("DueInterest")
                                dtOverdue.Rows(NewLoop)("RecInterest") = dtOverdue.Rows(NewLoop)("DueInterest")
                            Else
                                dtOverdue.Rows(NewLoop)("RecInterest") = dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecPrinciple")
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = 0
                            End If
                        End If

                        ' Charges come last, so they receive recovered principal only after penal
                        ' and interest are covered.
                        If (dtOverdue.Rows(NewLoop)("DueCharges") > dtOverdue.Rows(NewLoop)("RecCharges")) And (dtOverdue.Rows(NewLoop)("RecPrinciple") > 0) Then
                            If ((dtOverdue.Rows(NewLoop)("RecCharges") + dtOverdue.Rows(NewLoop)("RecPrinciple")) > dtOverdue.Rows(NewLoop)("DueCharges")) Then
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecCharges") - dtOverdue.Rows(NewLoop)("DueCharges")
                                dtOverdue.Rows(NewLoop)("RecCharges") = dtOverdue.Rows(NewLoop)("DueCharges")
                            Else
                                dtOverdue.Rows(NewLoop)("RecCharges") = dtOverdue.Rows(NewLoop)("RecCharges") + dtOverdue.Rows(NewLoop)("RecPrinciple")
                                dtOverdue.Rows(NewLoop)("RecPrinciple") = 0
                            End If
                        End If

                    End If

                    ' For every installment type, any recovery above its due is moved back to
                    ' principal, so afterwards recovered penal, interest and charges do not exceed
                    ' their dues. Example: RecInterest 300 against DueInterest 250 adds 50 to
                    ' RecPrinciple and sets RecInterest to 250.
                    If (dtOverdue.Rows(NewLoop)("RecPenal") > dtOverdue.Rows(NewLoop)("DuePenal")) Then
                        dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecPenal") - dtOverdue.Rows(NewLoop)("DuePenal")
                        dtOverdue.Rows(NewLoop)("RecPenal") = dtOverdue.Rows(NewLoop)("DuePenal")
                    End If

                    If (dtOverdue.Rows(NewLoop)("RecInterest") > dtOverdue.Rows(NewLoop)("DueInterest")) Then
                        dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecInterest") - dtOverdue.Rows(NewLoop)("DueInterest")
                        dtOverdue.Rows(NewLoop)("RecInterest") = dtOverdue.Rows(NewLoop)("DueInterest")
                    End If

                    If (dtOverdue.Rows(NewLoop)("RecCharges") > dtOverdue.Rows(NewLoop)("DueCharges")) Then
                        dtOverdue.Rows(NewLoop)("RecPrinciple") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecCharges") - dtOverdue.Rows(NewLoop)("DueCharges")
                        dtOverdue.Rows(NewLoop)("RecCharges") = dtOverdue.Rows(NewLoop)("DueCharges")
                    End If
                    ' lnTotInst records whether the matured-loan pass has run. It is reset before
                    ' the Checked label, so the GoTo below repeats the totals at most once per
                    ' row.
                    lnTotInst = 0
Checked:
                    ' With bank nature 15, penal is left out of both totals and so does not feed
                    ' LOANOVERDUE, although it still flows into NetDueInt and the DueInt output.
                    If BankNature = 15 Then
                        dtOverdue.Rows(NewLoop)("TotDue") = dtOverdue.Rows(NewLoop)("DuePrinciple") + dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DueCharges")
                        dtOverdue.Rows(NewLoop)("totrec") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecCharges")
                    Else
                        dtOverdue.Rows(NewLoop)("TotDue") = dtOverdue.Rows(NewLoop)("DuePrinciple") + dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DueCharges") + dtOverdue.Rows(NewLoop)("DuePenal")
                        dtOverdue.Rows(NewLoop)("totrec") = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecCharges") + dtOverdue.Rows(NewLoop)("RecPenal")
                    End If

                    ' Overdue is total due minus total recovered. It is then set to 0 when it is
                    ' negative, when the clear balance plus pending clearing is above zero, or
                    ' when no installments are due.
                    dtOverdue.Rows(NewLoop)("LOANOVERDUE") = dtOverdue.Rows(NewLoop)("TotDue") - dtOverdue.Rows(NewLoop)("totrec")
                    If ((dtOverdue.Rows(NewLoop)("LOANOVERDUE") < 0) Or (dtOverdue.Rows(NewLoop)("rbal") + dtOverdue.Rows(NewLoop)("pclg") > 0) Or (dtOverdue.Rows(NewLoop)("dueinst") = 0)) Then
                        dtOverdue.Rows(NewLoop)("LOANOVERDUE") = 0
                    End If

                    ' Overdue is capped at the absolute balance. DuePrinciple is rebuilt so that
                    ' TotDue equals totrec plus that balance, which keeps TotDue minus totrec
                    ' equal to the cap. Example: a Balance of -8000 with overdue 9000 sets
                    ' LOANOVERDUE to 8000.
                    If ((dtOverdue.Rows(NewLoop)("LOANOVERDUE") > 0) And (dtOverdue.Rows(NewLoop)("dueinst") <> 0)) Then
                        If dtOverdue.Rows(NewLoop)("LOANOVERDUE") > Math.Abs(dtOverdue.Rows(NewLoop)("Balance")) Then
                            dtOverdue.Rows(NewLoop)("DuePrinciple") = dtOverdue.Rows(NewLoop)("totrec") - dtOverdue.Rows(NewLoop)("DueInterest") - dtOverdue.Rows(NewLoop)("DueCharges") - dtOverdue.Rows(NewLoop)("DuePenal") + Math.Abs(dtOverdue.Rows(NewLoop)("Balance"))
                            dtOverdue.Rows(NewLoop)("TotDue") = dtOverdue.Rows(NewLoop)("DuePrinciple") + dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DueCharges") + dtOverdue.Rows(NewLoop)("DuePenal")
                            dtOverdue.Rows(NewLoop)("LOANOVERDUE") = Math.Abs(dtOverdue.Rows(NewLoop)("Balance"))
                        End If
                    End If

                    ' When dueinst reaches NumberOfInst, the whole outstanding becomes overdue.
                    ' Any shortfall against the absolute balance is added to DueCharges so the
                    ' totals can reach it, and LOANOVERDUE becomes the negated balance, or 0 for a
                    ' non-negative balance. Control then returns once to Checked to recompute the
                    ' totals with the larger charges. Example: Balance -5000 with overdue 3000
                    ' adds 2000 to DueCharges.
                    If dtOverdue.Rows(NewLoop)("dueinst") >= dtOverdue.Rows(NewLoop)("NumberOfInst") And lnTotInst = 0 Then
                        If dtOverdue.Rows(NewLoop)("LOANOVERDUE") < Math.Abs(dtOverdue.Rows(NewLoop)("Balance")) Then
                            dtOverdue.Rows(NewLoop)("DueCharges") = dtOverdue.Rows(NewLoop)("DueCharges") + Math.Abs(dtOverdue.Rows(NewLoop)("Balance")) - dtOverdue.Rows(NewLoop)("LOANOVERDUE")
                            dtOverdue.Rows(NewLoop)("LOANOVERDUE") = dtOverdue.Rows(NewLoop)("LOANOVERDUE") + Math.Abs(dtOverdue.Rows(NewLoop)("Balance")) - dtOverdue.Rows(NewLoop)("LOANOVERDUE")
                        End If
                        If dtOverdue.Rows(NewLoop)("Balance") < 0 Then
                            dtOverdue.Rows(NewLoop)("LOANOVERDUE") = -dtOverdue.Rows(NewLoop)("Balance")
                        Else
                            dtOverdue.Rows(NewLoop)("LOANOVERDUE") = 0
                        End If
                        lnTotInst = 1
                        ' The jump repeats the totals and the cap, and lnTotInst = 1 stops this
                        ' block from running a second time.
                        GoTo Checked
                    End If

                    ' Net dues are computed after the last pass, with NetDueInt folding penal into
                    ' interest. LOANOVERDUE is reset to TotDue minus totrec, so the zeroing
                    ' conditions are applied again further down.
                    dtOverdue.Rows(NewLoop)("NetDuePrn") = dtOverdue.Rows(NewLoop)("DuePrinciple") - dtOverdue.Rows(NewLoop)("RecPrinciple")
                    dtOverdue.Rows(NewLoop)("NetDueInt") = dtOverdue.Rows(NewLoop)("DueInterest") - dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("DuePenal") - dtOverdue.Rows(NewLoop)("RecPenal")
                    dtOverdue.Rows(NewLoop)("NetDueChg") = dtOverdue.Rows(NewLoop)("DueCharges") - dtOverdue.Rows(NewLoop)("RecCharges")
                    dtOverdue.Rows(NewLoop)("LOANOVERDUE") = (dtOverdue.Rows(NewLoop)("TotDue") - dtOverdue.Rows(NewLoop)("totrec"))
                    ' Paid installments are worked out again from the money figures instead of
                    ' taken from the loan record, and only when an installment amount is present
                    ' and non-zero, which also keeps the divisions below from dividing by zero.
                    If Not IsDBNull(dtOverdue.Rows(NewLoop)("InstalmentAmount")) Then

                        If dtOverdue.Rows(NewLoop)("InstalmentAmount") <> 0 Then
                            ' Type 0 compares principal, interest and charges together against a
                            ' full installment, while other types compare principal alone. Penal
                            ' is left out in both cases.
                            If dtOverdue.Rows(NewLoop)("InstallmentType") = 0 Then 'Due amount considering complete EMI
                                TOTDUE = dtOverdue.Rows(NewLoop)("DuePrinciple") + dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DueCharges")
                                TOTREC = dtOverdue.Rows(NewLoop)("RecPrinciple") + dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecCharges")
                            Else
                                TOTDUE = dtOverdue.Rows(NewLoop)("DuePrinciple")
                                TOTREC = dtOverdue.Rows(NewLoop)("RecPrinciple")
                            End If
                            ' The shortfall or surplus, counted in installments, is subtracted
                            ' from or added to dueinst. Example: dueinst 10, a shortfall of 1400
                            ' and an installment of 1000 give 8.6, which Int truncates to 8, while
                            ' Math.Round gives 9 for the one named bank. A surplus of 1500 gives
                            ' 11.5, truncated to 11 for every bank.
                            If BankShortName = "JAIHIND" Then
                                If TOTDUE >= TOTREC Then
                                    dtOverdue.Rows(NewLoop)("paidinst") = Math.Round(dtOverdue.Rows(NewLoop)("dueinst") - ((TOTDUE - TOTREC) / dtOverdue.Rows(NewLoop)("InstalmentAmount")), 0)
                                Else
                                    dtOverdue.Rows(NewLoop)("paidinst") = Int(dtOverdue.Rows(NewLoop)("dueinst") + ((TOTREC - TOTDUE) / dtOverdue.Rows(NewLoop)("InstalmentAmount")))
                                End If
                            Else
                                If TOTDUE >= TOTREC Then
                                    dtOverdue.Rows(NewLoop)("paidinst") = Int(dtOverdue.Rows(NewLoop)("dueinst") - ((TOTDUE - TOTREC) / dtOverdue.Rows(NewLoop)("InstalmentAmount")))
                                Else
                                    dtOverdue.Rows(NewLoop)("paidinst") = Int(dtOverdue.Rows(NewLoop)("dueinst") + ((TOTREC - TOTDUE) / dtOverdue.Rows(NewLoop)("InstalmentAmount")))
                                End If
                            End If

                        End If
                    End If
                    ' Overdue installments are dueinst minus the derived paidinst: 10 and 8 give
                    ' 2, and a surplus that makes paidinst 11 gives -1.
                    dtOverdue.Rows(NewLoop)("OverDueInstall") = (dtOverdue.Rows(NewLoop)("dueinst") - dtOverdue.Rows(NewLoop)("paidinst"))
                    dtOverdue.Rows(NewLoop)("Remarks") = LpRemarks
                    ' Balance is negated for output, so a debit balance held as a negative number
                    ' is reported as a positive amount. Every earlier step used the unflipped
                    ' value, so this line has to stay after them.
                    dtOverdue.Rows(NewLoop)("Balance") = -1 * dtOverdue.Rows(NewLoop)("Balance")


                    ' The same three zeroing conditions are checked again because LOANOVERDUE was
                    ' recomputed from the totals after the first check.
                    If (dtOverdue.Rows(NewLoop)("LOANOVERDUE") < 0) Or (dtOverdue.Rows(NewLoop)("rbal") + dtOverdue.Rows(NewLoop)("pclg") > 0) Or (dtOverdue.Rows(NewLoop)("dueinst") = 0) Then


                        dtOverdue.Rows(NewLoop)("LOANOVERDUE") = 0

                    End If

                    ' The outputs are overwritten for every row, so after the loop they hold the
                    ' last account in Acno order. DueInt and RecInt include penal, and DuePnl and
                    ' RecPnl report the penal amounts separately as well.
                    outLoanOverDue = dtOverdue.Rows(NewLoop)("LOANOVERDUE")
                    outLimitOverDue = dtOverdue.Rows(NewLoop)("LimitOverDue")
                    DuePrin = dtOverdue.Rows(NewLoop)("DuePrinciple")
                    RecPrin = dtOverdue.Rows(NewLoop)("RecPrinciple")
                    DueInt = dtOverdue.Rows(NewLoop)("DueInterest") + dtOverdue.Rows(NewLoop)("DuePenal")
                    RecInt = dtOverdue.Rows(NewLoop)("RecInterest") + dtOverdue.Rows(NewLoop)("RecPenal")
                    DueChg = dtOverdue.Rows(NewLoop)("DueCharges")
                    Recchg = dtOverdue.Rows(NewLoop)("RecCharges")
                    DuePnl = dtOverdue.Rows(NewLoop)("DuePenal")
                    RecPnl = dtOverdue.Rows(NewLoop)("RecPenal")

                    outOverDueInstall = dtOverdue.Rows(NewLoop)("OverDueInstall")
                    ' outDueFrom defaults to the OLE Automation zero date. DueFrom comes from the
                    ' schedule row numbered one past the loan record's stored paidinstalment, not
                    ' the count derived above, so 7 paid reads serial 8, and it is null when that
                    ' row does not exist.
                    outDueFrom = DateTime.FromOADate(0)
                    If Not IsDBNull(dtOverdue.Rows(NewLoop)("DueFrom")) Then outDueFrom = dtOverdue.Rows(NewLoop)("DueFrom")
                    outBalance = dtOverdue.Rows(NewLoop)("Balance")
                    outRemarks = dtOverdue.Rows(NewLoop)("Remarks")
                Next
            End If
            ' When a table was created, the edited rows are written back, through
            ' UpdateDataTableOpenConn on SQL Server and UpdateDataTable on Oracle. A failed write
            ' sets the result to False and jumps to ExitPoint, skipping the True assignment.
            If CreateTable Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    If UpdateDataTableOpenConn(dtOverdue) = False Then
                        Loan_OverDue_Calculation_Table = False
                        GoTo ExitPoint
                    End If
                Else
                    If UpdateDataTable(dtOverdue) = False Then
                        Loan_OverDue_Calculation_Table = False
                        GoTo ExitPoint
                    End If
                End If
            End If
            Loan_OverDue_Calculation_Table = True

        Catch Excp As Exception
            ' Any error is wrapped by LANVOVEXError with the method and module names and then
            ' rethrown, so callers get an exception rather than a False result.
            Throw LANVOVEXError(Excp, "Loan_OverDue_Calculation_Table", "ClsCommon", True)
        End Try
' Both normal completion and a failed write-back arrive here. The function returns whatever was
' last assigned to its name.
ExitPoint:

    End Function
    ''' <summary>
    ''' Thin wrapper that lets callers drop a work table, such as the terminal-named one, passing
    ''' True as the second argument just as the overdue methods do.
    ''' </summary>
    Public Sub DeleteDummyTable(ByVal strTableName As String)
        DropTableExist(strTableName, True)
    End Sub
    ''' <summary>
    ''' Looks up the regional calendar date stored in RegionDateMst for PassDate and returns it
    ''' after PreFixString. An empty string comes back when showsecondDate is False, when the report
    ''' type is Excel, or when no value is found, and in those cases the prefix is dropped too.
    ''' CloseConnection is passed straight to ExecuteScalar.
    ''' </summary>
    Protected Function GetRegionDateString(ByRef PassDate As DateTime, Optional ByRef showsecondDate As Boolean = True, Optional ByRef mByteReportType As Byte = EnumClass.ReportTypeEnum.Html, Optional ByRef PreFixString As String = "", Optional ByRef CloseConnection As Boolean = True) As String
        GetRegionDateString = PreFixString
        Dim RtnStr As Object
        If showsecondDate = True And mByteReportType <> EnumClass.ReportTypeEnum.Excel Then
            Dim strQuery As String

            strQuery = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(PassDate, False) & "'"
            RtnStr = ExecuteScalar(strQuery, CloseConnection)

            ' IsNothing covers a lookup that returns no row, and IsDBNull covers a row whose
            ' regionDate is null.
            If IsNothing(RtnStr) Or IsDBNull(RtnStr) Then
                GetRegionDateString = ""
            Else
                GetRegionDateString = GetRegionDateString + RtnStr
            End If
        Else
            GetRegionDateString = ""
        End If
    End Function

    ''' <summary>
    ''' Returns the name of the current thread's UI culture, read through TextInfo.CultureName, for
    ''' example en-US.
    ''' </summary>
    Protected Function GetLangId() As String
        Dim langID As String = ""
        Dim LngPath As String = String.Empty
        Dim cul As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture

        langID = cul.TextInfo.CultureName
        GetLangId = langID
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes pUseReportingServer unchanged to DataCommon's constructor.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
    End Sub

    ''' <summary>
    ''' Set-based counterpart of Loan_OverDue_Calculation_Table. After building the same account
    ''' query, it runs the row loop's steps as UPDATE statements over the work table, so every
    ''' account in range is adjusted at once and the results stay in that table for callers to read.
    ''' The ByRef figures are not assigned here. Grace interest comes from interestmaster sums
    ''' instead of GetLastAppliedIntrestAmount, and paid installments are not truncated or rounded
    ''' by this code. Returns True once all statements have run.
    ''' </summary>
    Public Function Loan_OverDue_Calculation_Table_ARS(ByRef inpSAcno As Double, ByRef inpEAcno As Double, ByRef outLoanOverDue As Decimal, _
                                             ByRef outLimitOverDue As Decimal, ByRef DuePrin As Decimal, ByRef RecPrin As Decimal, _
                                             ByRef DueInt As Decimal, ByRef RecInt As Decimal, ByRef DueChg As Decimal, _
                                             ByRef Recchg As Decimal, ByRef DuePnl As Decimal, ByRef RecPnl As Decimal, _
                                             ByRef outOverDueInstall As Integer, ByRef outDueFrom As Date, ByRef outBalance As Decimal, _
                                             ByRef outRemarks As String, ByRef mWorkingDate As Object, ByRef TerminalID As Object, _
                                             Optional ByRef CreateTable As Boolean = False, Optional ByVal odIntSinceMonths As Short = 0)
        Dim processName As String
        Dim ResultOverDue As Object
        Dim BankNature As Short
        Dim DtLoanOverDue As System.Data.DataTable = New System.Data.DataTable
        Dim mSqlStr As String = ""
        Dim oSql As clsSqlParser
        Dim lgDocRenewalDate, lgStockRenewalDate As Boolean
        Dim lnDPNumOfMonths As Integer
        Dim odParam As dBankParameters
        Dim StockRenewalLimitQry As String
        Dim InspectionRenewalLimitQry As String

        Try
            BankNature = getBankNature()
            ResultOverDue = False
            oSql = New clsSqlParser
            oSql.RDBMSType = DBaseName()

            ' Uses the same naming rule as the row-based method, so for a given terminal both
            ' methods leave their results in a table of the same name.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                processName = "#LoanOverDue" & TerminalID
            Else
                processName = "LoanOverDue" & TerminalID
            End If

            If CreateTable Then
                DropTableExist(processName, True)
            End If

            StockRenewalLimitQry = ""
            InspectionRenewalLimitQry = ""

            lgDocRenewalDate = False
            lgStockRenewalDate = False
            lnDPNumOfMonths = 0

            odParam = New dBankParameters
            odParam.GetDPChekingDetails(lgDocRenewalDate, lgStockRenewalDate, lnDPNumOfMonths)

            ' The renewal filters are built exactly as in the row-based method, so both methods
            ' count the same limits.
            If lgDocRenewalDate Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    StockRenewalLimitQry = " and (l.docrenewaldate is null or (l.docrenewaldate + nvl(a.limitgraceperiod,0)) >= '" & GetDateStringForSQL(mWorkingDate, False) & _
                                            "') and (l.renewaldate is null or (l.renewaldate + nvl(a.limitgraceperiod,0)) >='" & GetDateStringForSQL(mWorkingDate, False) & "') "
                    InspectionRenewalLimitQry = " and (l.docrenewaldate is null or (l.docrenewaldate + nvl(a.limitgraceperiod,0)) >= '" & GetDateStringForSQL(mWorkingDate, False) & "')"
                Else
                    StockRenewalLimitQry = " and (l.docrenewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.docrenewaldate) >= '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & _
                                            "') and (l.renewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.renewaldate)>='" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "') "
                    InspectionRenewalLimitQry = " and (l.docrenewaldate is null or DATEADD(day, isnull(a.limitgraceperiod,0),l.docrenewaldate) >= '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "')"
                End If

            End If

            'Stock Renewal Date
            If lgStockRenewalDate Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    StockRenewalLimitQry = StockRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (l.stockrenewaldate + nvl(a.limitgraceperiod,0))>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                    InspectionRenewalLimitQry = InspectionRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (l.stockrenewaldate + nvl(a.limitgraceperiod,0))>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                Else
                    StockRenewalLimitQry = StockRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY,isnull(a.limitgraceperiod,0),l.stockrenewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                    InspectionRenewalLimitQry = InspectionRenewalLimitQry & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY,isnull(a.limitgraceperiod,0),l.stockrenewaldate)>='" & GetDateStringForSQL(mWorkingDate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                End If
            End If


            ' The SQL Server select text matches the row-based method's, including the money-typed
            ' placeholder columns that the later UPDATE statements fill in place.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                mSqlStr = "SELECT m.Acno,m.customernumber as custno,m.Actype,m.currencycode,m.Name,m.Ledger,b.clearbalance as rbal,isnull(b.pendingclg,0) as pclg," & _
                                "isnull(b.InterestInd7 + b.PenalInterestInd7,0) as unDebitInt, " & _
                                " (select top 1 rate1 from intratemaster where acno = m.acno and '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' between startingdate and endingdate and ratetype =2 order by startingdate,endingdate desc) as intratedr, " & _
                                " A.BaseType, A.AccountName,A.AlphaCode, ld.InstalmentAmount,ld.Principle,ld.DuePrinciple, " & _
                                " ld.DueInterest,ld.DueCharges,ld.duepenal,ld.RecPrinciple,ld.RecInterest,ld.RecCharges,ld.recpenal,ld.FirstInstDate, " & _
                                " ld.LastDisbDate , m.OpeningDate , ld.LoanMaturityDate  , ld.NextInstDate,ld.NumberOfInst,ld.dueinstalment as DueInst,ld.paidinstalment as PaidInst, ld.instfrequency as InstFreq, ld.InstallmentType, " & _
                                " (select IsNull(sum(l.amount), 0) from limitaccount l where l.acno=m.acno and isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limit, " & _
                                " (select IsNull(sum(l.drawingpower),0) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") drawingpower, " & _
                                " (select IsNull(sum(l.stockvalue),0) from limitaccount l where l.acno=m.acno and Isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") stockvalue, " & _
                                " (select min(l.SanctionDate) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & InspectionRenewalLimitQry & " and (l.SanctionDate is null or l.SanctionDate<='" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "')) limitSanctionDate, " & _
                                " (select min(l.renewaldate) from limitaccount l where l.acno=m.acno and Isnull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limitrenewaldate, " & _
                                " (select min(l.docrenewaldate) from limitaccount l where l.acno=m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") DocumentRenewalDate, " & _
                                " (select min(l.StockRenewalDate) from limitaccount l where l.acno = m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") StockRenewalDate, " & _
                                " (select min(i.renewaldate) from insurancemaster i, limitaccount l where i.acno=m.acno and l.limitnumber= i.limitno and i.acno = l.acno and IsNull(l.status,0)<>9 and l.authorised = 0 " & StockRenewalLimitQry & ") insrenewaldate, " & _
                                " (select min(l.InspRenewalDate) from limitaccount l where l.acno = m.acno and IsNull(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") InspectionRenewalDate, " & _
                                " $0.00 TotDue,$0.00 TotRec,$0.00 NetDuePrn,$0.00 NetDueInt,$0.00 NetDueChg,$0.00 NetDuePenal,$0.00 LoanOverDue,$0.00 LimitOverDue,0 as OverDueInstall, " & _
                                " (SELECT rp.instalmentdate from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1) as DueFrom, " & _
                                " IsNull(b.clearbalance,0)+IsNull(b.pendingclg,0) as Balance,'                                                  ' Remarks,Ac.Purpose , isnull(a.intgracePeriod,0)  as intgracePeriod ,isnull(b.InterestIndDr,0) as InterestIndDr , case when isnull(b.DrInterestApplDate,'')='' then '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' else b.DrInterestApplDate end  as  DrInterestApplDate "

                If CreateTable Then mSqlStr = mSqlStr & " INTO " & processName

                mSqlStr = mSqlStr & " from accounts m, accountmaster b, accounttype a,AccountCodes Ac, loandetails ld "

                ' As in the row-based method, odIntSinceMonths narrows the account set only on SQL
                ' Server.
                If odIntSinceMonths > 0 Then
                    mSqlStr = mSqlStr & " inner join (select distinct acno from interestmaster where acno in(select acno from accounts where status <> 9 and basetype=5) and intnature = 1 and intapplydate <='" & (GetDateStringForSQL(mWorkingDate, False)) & "' "
                    mSqlStr = mSqlStr & " and datediff(m,IntApplydate,isnull(LAstDtRec,'" & (GetDateStringForSQL(mWorkingDate, False)) & "')) >" & odIntSinceMonths & _
                                    " and datediff(m,IntApplydate,'" & (GetDateStringForSQL(mWorkingDate, False)) & "') >" & odIntSinceMonths & ") IM on ld.Acno = IM.Acno "
                End If

                mSqlStr = mSqlStr & " where m.acno = b.acno and m.acno =ld.acno and m.actype = a.code and m.currencycode=a.currencycode and b.acno=Ac.Acno and  a.basetype =5 and m.authorised =0 and IsNull(m.status,0) <>9 and m.acno between " & inpSAcno & " and " & inpEAcno

                If BankNature = 10 Then
                    mSqlStr = mSqlStr & " and isnull(a.isborrowertype,0) <> 0 and isnull(borroweractype,0) <>0 "
                End If
                mSqlStr = mSqlStr & " ORDER BY M.Acno"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle builds the work table with CREATE TABLE AS, and nvl makes null amounts 0
                ' as the table is created.
                mSqlStr = "create table " & processName & " as  SELECT m.Acno,m.customernumber as custno,m.Actype,m.currencycode,m.Name,m.Ledger,b.clearbalance as rbal,nvl(b.pendingclg,0) as pclg," & _
                    "nvl(b.InterestInd7,0) + nvl(b.PenalInterestInd7,0) as unDebitInt, " & _
                    " (select rate1 from (select rate1,startingdate,endingdate,acno from intratemaster where '" & GetDateStringForSQL(mWorkingDate, False) & "' between startingdate and endingdate  and ratetype =2 order by startingdate,endingdate desc) where acno = m.acno and rownum <2) as intratedr, " & _
                    " A.BaseType, A.AccountName,A.AlphaCode, nvl(ld.InstalmentAmount,0) as InstalmentAmount,nvl(ld.Principle,0) as Principle,nvl(ld.DuePrinciple,0) as DuePrinciple, " & _
                    " nvl(ld.DueInterest,0) as DueInterest,nvl(ld.DueCharges,0) as DueCharges,nvl(ld.duepenal,0) as duepenal,nvl(ld.RecPrinciple,0) as RecPrinciple,nvl(ld.RecInterest,0) as RecInterest,nvl(ld.RecCharges,0) as RecCharges,nvl(ld.recpenal,0) as recpenal,ld.FirstInstDate, " & _
                    " ld.LastDisbDate , m.OpeningDate , ld.LoanMaturityDate , ld.NextInstDate,nvl(ld.NumberOfInst,0) as NumberOfInst,nvl(ld.dueinstalment,0) as DueInst,nvl(ld.paidinstalment,0) as PaidInst, nvl(ld.instfrequency,0) as InstFreq, nvl(ld.InstallmentType,0) as InstallmentType, " & _
                    " (select nvl(sum(l.amount), 0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limit, " & _
                    " (select nvl(sum(l.drawingpower),0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") drawingpower, " & _
                    " (select nvl(sum(l.stockvalue),0) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") stockvalue, " & _
                    " (select min(l.SanctionDate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & InspectionRenewalLimitQry & " and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mWorkingDate, False) & "')) limitSanctionDate, " & _
                    " (select min(l.renewaldate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") limitrenewaldate, " & _
                    " (select min(l.docrenewaldate) from limitaccount l where l.acno=m.acno and nvl(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") DocumentRenewalDate, " & _
                    " (select min(l.StockRenewalDate) from limitaccount l where l.acno = m.acno and NVL(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") StockRenewalDate, " & _
                    " (select min(i.renewaldate) from insurancemaster i, limitaccount l where i.acno=m.acno and l.limitnumber= i.limitno and i.acno = l.acno and NVL(l.status,0)<>9 and l.authorised = 0 " & StockRenewalLimitQry & ") insrenewaldate, " & _
                    " (select min(l.InspRenewalDate) from limitaccount l where l.acno = m.acno and NVL(l.status,0)<>9 and l.authorised=0 " & StockRenewalLimitQry & ") InspectionRenewalDate, " & _
                    " 0.00 TotDue,0.00 TotRec,0.00 NetDuePrn,0.00 NetDueInt,0.00 NetDueChg,0.00 NetDuePenal,0.00 LoanOverDue,0.00 LimitOverDue,0 as OverDueInstall, " & _
                    " (SELECT rp.instalmentdate from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1) as DueFrom, " & _
                    " nvl(b.clearbalance,0)+nvl(b.pendingclg,0) as Balance,'                                                  ' Remarks ,Ac.Purpose , nvl(a.intgracePeriod,0)  as intgracePeriod ,nvl(b.InterestIndDr,0) as InterestIndDr , " & _
                    " case when b.DrInterestApplDate is null then to_date('" & GetDateStringForSQL(mWorkingDate, False) & "') else b.DrInterestApplDate end  as  DrInterestApplDate "

                mSqlStr = mSqlStr & " from accounts m, accountmaster b, loandetails ld, accounttype a, AccountCodes ac " & _
                    " where m.acno = b.acno and m.acno =ld.acno and m.actype = a.code and m.currencycode=a.currencycode and b.acno = ac.acno and  a.basetype =5 and m.authorised =0 and nvl(m.status,0) <>9 and m.acno between " & inpSAcno & " and " & inpEAcno
                If BankNature = 10 Then
                    mSqlStr = mSqlStr & " and nvl(a.isborrowertype,0) <> 0 and nvl(borroweractype,0) <>0 "
                End If
                mSqlStr = mSqlStr & " ORDER BY M.Acno"
            End If

            ' Materializes, reads back and keys the table on acno in the same order as the
            ' row-based method. The DataTable read here is used only for its row count, and every
            ' later change happens in the database table.
            If CreateTable Then
                DtLoanOverDue = New System.Data.DataTable
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(mSqlStr, False, 360) ' for sql
                    DtLoanOverDue = OpenDataTable("select * from " & processName, processName, False)
                    mSqlStr = " alter table " & processName & " add constraint  Pk_Key_" & processName & "  PRIMARY KEY (acno)" ' for sql
                    ExecuteQuery(mSqlStr, False, 180)
                Else
                    ExecuteQuery(mSqlStr, True, 180) ' for oracle
                    DtLoanOverDue = OpenDataTable("select * from " & processName, processName, True)
                    mSqlStr = " alter table " & processName & " add constraint  Pk_Key_" & processName & "  PRIMARY KEY (acno)" ' for oracle
                    ExecuteQuery(mSqlStr, True, 180)
                End If
            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    DtLoanOverDue = OpenDataTable(mSqlStr, processName, False)
                Else
                    DtLoanOverDue = OpenDataTable(mSqlStr, processName, True)
                End If

            End If


            ' With no matching accounts, none of the UPDATE statements run, and the method still
            ' returns True.
            If DtLoanOverDue.Rows.Count > 0 Then

                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Null amounts and counts become 0 first, because in SQL a null anywhere in a
                    ' sum makes the result null and makes the comparisons in later WHERE clauses
                    ' fail for that row.
                    mSqlStr = "update " & processName & " set DuePrinciple = isnull(DuePrinciple,0)," & _
                           "DueInterest=isnull(DueInterest,0)," & _
                           "DueCharges=isnull(DueCharges,0), " & _
                           "DuePenal=isnull(DuePenal,0)," & _
                           "RecPrinciple=isnull(RecPrinciple,0)," & _
                           "RecInterest = isnull(RecInterest,0)," & _
                           "RecCharges = isnull(RecCharges,0)," & _
                           "RecPenal=isnull(RecPenal,0)," & _
                           "dueinst=isnull(dueinst,0)," & _
                           "paidinst = isnull(paidinst,0)"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' WorkingDate is stored on every row so that the grace UPDATE can compare
                    ' dates row by row inside one statement.
                    mSqlStr = "alter table " & processName & " add Workingdate datetime"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set Workingdate = '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                    ExecuteQuery(mSqlStr, False, 180)
                    ' For rows with InterestIndDr = 0 that are still inside the grace window,
                    ' DueInterest is reduced by the sum of nature 1 and 2 interest effective within
                    ' intgracePeriod days before the working date. This happens only when that sum
                    ' does not exceed the current DueInterest.
                    mSqlStr = "update l1 set DueInterest = l1.DueInterest - intamount from " & processName & " l1, " & _
                                                "(select l.Acno,sum(IntAmount) as intamount " & _
                                                " from " & processName & " l,(select acno,Effdate,sum(Amount) as IntAmount " & _
                                                " from interestmaster  " & _
                                                " where intnature in(1,2) and acno in(select acno from " & processName & ") group by acno,effdate) a " & _
                                                "where a.acno = l.acno and a.EffDate between  DateAdd(d, -l.IntGracePeriod, l.WorkingDate) " & _
                                                 " and  l.WorkingDate  and  l.InterestIndDr = 0  and  l.workingdate <= dateadd(d,l.intgracePeriod,l.DrInterestApplDate)" & _
                                                " group by l.acno having sum(intamount) <= max(l.DueInterest) )b " & _
                                                "where l1.acno =b.acno and intamount < =l1.dueinterest " & _
                                                " and InterestIndDr = 0  " & _
                                                " and  workingdate <= dateadd(d,intgracePeriod,DrInterestApplDate)"
                    ExecuteQuery(mSqlStr, False, 180)

                    mSqlStr = "update " & processName & " set DuePrinciple = isnull(DuePrinciple,0)," & _
                        "DueInterest=isnull(DueInterest,0)," & _
                        "DueCharges=isnull(DueCharges,0), " & _
                        "DuePenal=isnull(DuePenal,0)," & _
                        "RecPrinciple=isnull(RecPrinciple,0)," & _
                        "RecInterest = isnull(RecInterest,0)," & _
                        "RecCharges = isnull(RecCharges,0)," & _
                        "RecPenal=isnull(RecPenal,0)," & _
                        "dueinst=isnull(dueinst,0)," & _
                        "paidinst = isnull(paidinst,0)"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' Adds a scratch column, dueamt, typed money on SQL Server and number on
                    ' Oracle. It is first filled with DuePrinciple for InstallmentType 1 rows.
                    mSqlStr = "alter table  " & processName & " add dueamt money"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set dueamt = dueprinciple where installmenttype = 1"
                    ExecuteQuery(mSqlStr, False, 180)

                    ' Every right-hand side in one UPDATE sees the row's values from before the
                    ' statement, so dueinterest grows by the old dueamt minus principle. Example:
                    ' DuePrinciple 12000 on a Principle of 10000 adds 2000 to dueinterest and sets
                    ' dueamt to 10000.
                    mSqlStr = "update " & processName & " set dueamt = principle ,dueinterest = dueinterest + dueamt -principle where installmenttype = 1 " & _
                                            " and DueAmt > Principle"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set dueprinciple = dueamt where installmenttype = 1 " & _
                                            " and DueAmt > duePrinciple"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' For InstallmentType 0, a negative DuePrinciple is floored at 0, as in the
                    ' row loop's Else branch.
                    mSqlStr = "update " & processName & " set DuePrinciple = 0 where installmenttype = 0 and DuePrinciple <0"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set dueamt = DuePrinciple + DueInterest + DueCharges + DuePenal where installmenttype = 0"
                    ExecuteQuery(mSqlStr, False, 180)


                    ' Each pair of UPDATE statements splits one step of the row loop's penal,
                    ' interest and charges allocation by whether recovered principal covers the
                    ' gap. The first statement of a pair sets the recovered column equal to its
                    ' due, which drops those rows out of the second statement's test, so no row
                    ' moves twice. The pairs must run in penal, interest, charges order because
                    ' each one uses the principal the previous one left.
                    mSqlStr = "update " & processName & " set RecPrinciple=RecPrinciple+ RecPenal -DuePenal,RecPenal =DuePenal " & _
                    "where installmenttype = 0 and duepenal > recpenal and recprinciple > 0 and RecPenal + RecPrinciple > DuePenal"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecPenal = RecPenal + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and duepenal > recpenal and recprinciple > 0 and RecPenal + RecPrinciple <= DuePenal"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple+ RecInterest -DueInterest ,RecInterest = DueInterest  " & _
                    "where installmenttype = 0 and DueInterest > RecInterest and RecPrinciple > 0 and RecInterest + RecPrinciple > DueInterest"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecInterest = RecInterest + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and DueInterest > RecInterest and RecPrinciple > 0 and RecInterest + RecPrinciple <= DueInterest"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple+ RecCharges -DueCharges ,RecCharges = DueCharges  " & _
                    "where installmenttype = 0 and DueCharges > RecCharges and RecPrinciple > 0 and RecCharges + RecPrinciple > DueCharges"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecCharges = RecCharges + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and DueCharges > RecCharges and RecPrinciple > 0 and RecCharges + RecPrinciple <= DueCharges"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' Recoveries above their dues flow back to principal for every installment
                    ' type, as in the row loop.
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecPenal - DuePenal,RecPenal = DuePenal " & _
                    "where RecPenal > DuePenal"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecInterest - DueInterest,RecInterest = DueInterest " & _
                    "where RecInterest > DueInterest"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecCharges - DueCharges,RecCharges = DueCharges " & _
                    "where RecCharges > DueCharges"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' With bank nature 15, penal is left out of both totals.
                    If BankNature = 15 Then
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges"
                        ExecuteQuery(mSqlStr, False, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges"
                        ExecuteQuery(mSqlStr, False, 180)
                    Else
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges + DuePenal"
                        ExecuteQuery(mSqlStr, False, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges + RecPenal"
                        ExecuteQuery(mSqlStr, False, 180)
                    End If
                    mSqlStr = "update " & processName & " set LOANOVERDUE = TotDue - totrec"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' The zeroing check, the cap at abs(Balance) and the matured-loan steps follow
                    ' in the row loop's order. The cap takes three statements, and LOANOVERDUE is
                    ' changed last because the first two test it in their WHERE clause; changing
                    ' it earlier would stop them matching.
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = 0 " & _
                                                        " where LOANOVERDUE < 0 Or rbal + pclg > 0 Or dueinst = 0 "
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & _
                                                        " set DuePrinciple = totrec-DueInterest-DueCharges-DuePenal + abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & _
                                                        " set TotDue = DuePrinciple +DueInterest+DueCharges+DuePenal" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, False, 180)

                    ' For matured loans, DueCharges takes the shortfall while LOANOVERDUE still
                    ' holds its old value, and only then is LOANOVERDUE raised to abs(Balance). In
                    ' the opposite order the shortfall would compute as zero.
                    mSqlStr = "update " & processName & _
                                                        " set DueCharges = DueCharges + abs(Balance) - LOANOVERDUE" & _
                                                        " where dueinst >= NumberOfInst and " & _
                                                        " LOANOVERDUE < abs(Balance)"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = LOANOVERDUE + abs(Balance) - LOANOVERDUE" & _
                                                        " where dueinst >= NumberOfInst and " & _
                                                        " LOANOVERDUE < abs(Balance)"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' A matured loan's overdue is then set from the sign of Balance: the negated
                    ' balance when it is below 0, otherwise 0, whatever the two statements above
                    ' produced.
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = -Balance" & _
                                                        " where  dueinst >= NumberOfInst and Balance < 0"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & _
                                                         " set LOANOVERDUE = 0" & _
                                                         " where  dueinst >= NumberOfInst and Balance >= 0"
                    ExecuteQuery(mSqlStr, False, 180)
                    ' RecheckInd flags the matured rows so that the second round of totals and
                    ' caps applies only to them, taking the place of the row loop's jump back to
                    ' Checked.
                    mSqlStr = "alter table  " & processName & " add RecheckInd tinyint"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set recheckind = 1 where dueinst >= NumberOfInst"
                    ExecuteQuery(mSqlStr, False, 180)

                    If BankNature = 15 Then
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges where recheckind = 1"
                        ExecuteQuery(mSqlStr, False, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges where recheckind = 1"
                        ExecuteQuery(mSqlStr, False, 180)
                    Else

                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges + DuePenal where recheckind = 1"
                        ExecuteQuery(mSqlStr, False, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges + RecPenal where recheckind = 1"
                        ExecuteQuery(mSqlStr, False, 180)
                    End If
                    mSqlStr = "update " & processName & " set LOANOVERDUE = TotDue - totrec where recheckind = 1"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = 0 where LOANOVERDUE < 0 Or rbal + pclg > 0 Or dueinst = 0  and  recheckind = 1"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set DuePrinciple = totrec-DueInterest-DueCharges-DuePenal + abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set TotDue = DuePrinciple +DueInterest+DueCharges+DuePenal " & _
                                                        "where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, False, 180)

                    ' Net dues and LOANOVERDUE are recomputed for every row after the second
                    ' round.
                    mSqlStr = "update " & processName & " set  NetDuePrn = DuePrinciple - RecPrinciple"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set  NetDueInt = DueInterest -  RecInterest + DuePenal-RecPenal"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set  NetDueChg = DueCharges -  RecCharges"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set  LOANOVERDUE = TotDue -  totrec"
                    ExecuteQuery(mSqlStr, False, 180)

                    mSqlStr = "select * from " & processName & " where loanoverdue < 0"
                    ExecuteQuery(mSqlStr, False, 180)


                    ' paidinst is worked out in installment units for rows with a non-zero
                    ' InstalmentAmount, using principal, interest and charges for type 0 and
                    ' principal alone for type 1, with penal excluded. No Int or Round is applied,
                    ' so how a value such as 8.6 is stored depends on the type of the paidinst
                    ' column.
                    mSqlStr = "update " & processName & " set paidinst = dueinst - (((DuePrinciple +DueInterest +DueCharges) " & _
                                                        "-(RecPrinciple +RecInterest +RecCharges))/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 0 and " & _
                                                        "(DuePrinciple +DueInterest +DueCharges) > = (RecPrinciple +RecInterest +RecCharges) "

                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set paidinst = dueinst + (((RecPrinciple +RecInterest +RecCharges) " & _
                                                        "- (DuePrinciple +DueInterest +DueCharges))/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 0 and " & _
                                                        "(DuePrinciple +DueInterest +DueCharges) < (RecPrinciple +RecInterest +RecCharges) "
                    ExecuteQuery(mSqlStr, False, 180)

                    mSqlStr = "update " & processName & " set paidinst = dueinst - ((DuePrinciple - RecPrinciple)/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 1 and " & _
                                                        "(DuePrinciple ) >= (RecPrinciple ) "
                    ExecuteQuery(mSqlStr, False, 180)

                    mSqlStr = "update " & processName & " set paidinst = dueinst + ((RecPrinciple-DuePrinciple  )/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 1 and " & _
                                                        "(DuePrinciple ) < (RecPrinciple ) "
                    ExecuteQuery(mSqlStr, False, 180)

                    ' OverDueInstall, the sign flip of Balance and the final zeroing check end the
                    ' sequence in the row loop's order. Balance has to flip only after every step
                    ' that used abs(Balance) or tested Balance < 0.
                    mSqlStr = "update " & processName & " set OverDueInstall = dueinst -paidinst"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set Balance = - Balance"
                    ExecuteQuery(mSqlStr, False, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = 0 where LOANOVERDUE < 0 or rbal +pclg > 0 or dueinst = 0"
                    ExecuteQuery(mSqlStr, False, 180)
                Else
                    ' The Oracle branch repeats the same sequence, using nvl in place of isnull
                    ' and number and date column types.
                    mSqlStr = "update " & processName & " set DuePrinciple = nvl(DuePrinciple,0)," & _
                       "DueInterest=nvl(DueInterest,0)," & _
                       "DueCharges=nvl(DueCharges,0), " & _
                       "DuePenal=nvl(DuePenal,0)," & _
                       "RecPrinciple=nvl(RecPrinciple,0)," & _
                       "RecInterest = nvl(RecInterest,0)," & _
                       "RecCharges = nvl(RecCharges,0)," & _
                       "RecPenal=nvl(RecPenal,0)," & _
                       "dueinst=nvl(dueinst,0)," & _
                       "paidinst = nvl(paidinst,0)"
                    ExecuteQuery(mSqlStr, True, 180)
                    ' The working date is written into the Oracle date column as text formatted
                    ' with SQLDATEFORMAT, so it depends on Oracle's implicit conversion of that
                    ' text to a date.
                    mSqlStr = "alter table " & processName & " add Workingdate date"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set Workingdate = '" & CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                    ExecuteQuery(mSqlStr, True, 180)

                    ' Oracle uses MERGE to update from a derived table and writes the date window
                    ' as plain day arithmetic instead of DATEADD. The WHERE on the matched branch
                    ' repeats the per-row guards of the SQL Server UPDATE.
                    mSqlStr = "merge into " & processName & " l1 using " & _
                                                "(select l.Acno,sum(IntAmount) as intamount " & _
                                                " from " & processName & " l,(select acno,Effdate,sum(Amount) as IntAmount " & _
                                                " from interestmaster  " & _
                                                " where intnature in(1,2) and acno in(select acno from " & processName & ") group by acno,effdate) a " & _
                                                "where a.acno = l.acno and a.EffDate between  l.WorkingDate - l.IntGracePeriod " & _
                                                 " and  l.WorkingDate  and  l.InterestIndDr = 0  and  l.workingdate <= l.DrInterestApplDate + l.intgracePeriod" & _
                                                " group by l.acno having sum(intamount) <= max(l.DueInterest) ) b " & _
                                                "on (l1.acno = b.acno) when matched then update set l1.DueInterest = l1.DueInterest - b.intamount where b.intamount <= l1.dueinterest " & _
                                                " and l1.InterestIndDr = 0  " & _
                                                " and  l1.workingdate <= l1.DrInterestApplDate + l1.intgracePeriod"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set DuePrinciple = nvl(DuePrinciple,0)," & _
                        "DueInterest=nvl(DueInterest,0)," & _
                        "DueCharges=nvl(DueCharges,0), " & _
                        "DuePenal=nvl(DuePenal,0)," & _
                        "RecPrinciple=nvl(RecPrinciple,0)," & _
                        "RecInterest = nvl(RecInterest,0)," & _
                        "RecCharges = nvl(RecCharges,0)," & _
                        "RecPenal=nvl(RecPenal,0)," & _
                        "dueinst=nvl(dueinst,0)," & _
                        "paidinst = nvl(paidinst,0)"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "alter table  " & processName & " add dueamt number"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set dueamt = dueprinciple where installmenttype = 1"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set dueamt = principle ,dueinterest = dueinterest + dueamt -principle where installmenttype = 1  and DueAmt > Principle"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set dueprinciple = dueamt where installmenttype = 1 " & _
                                            " and DueAmt > duePrinciple"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set DuePrinciple = 0 where installmenttype = 0 and DuePrinciple <0"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set dueamt = DuePrinciple + DueInterest + DueCharges + DuePenal where installmenttype = 0"
                    ExecuteQuery(mSqlStr, True, 180)


                    mSqlStr = "update " & processName & " set RecPrinciple=RecPrinciple+ RecPenal -DuePenal,RecPenal =DuePenal " & _
                    "where installmenttype = 0 and duepenal > recpenal and recprinciple > 0 and RecPenal + RecPrinciple > DuePenal"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecPenal = RecPenal + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and duepenal > recpenal and recprinciple > 0 and RecPenal + RecPrinciple <= DuePenal"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple+ RecInterest -DueInterest ,RecInterest = DueInterest  " & _
                    "where installmenttype = 0 and DueInterest > RecInterest and RecPrinciple > 0 and RecInterest + RecPrinciple > DueInterest"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecInterest = RecInterest + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and DueInterest > RecInterest and RecPrinciple > 0 and RecInterest + RecPrinciple <= DueInterest"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple+ RecCharges -DueCharges ,RecCharges = DueCharges  " & _
                    "where installmenttype = 0 and DueCharges > RecCharges and RecPrinciple > 0 and RecCharges + RecPrinciple > DueCharges"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecCharges = RecCharges + RecPrinciple,RecPrinciple = 0 " & _
                    "where installmenttype = 0 and DueCharges > RecCharges and RecPrinciple > 0 and RecCharges + RecPrinciple <= DueCharges"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecPenal - DuePenal,RecPenal = DuePenal " & _
                    "where RecPenal > DuePenal"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecInterest - DueInterest,RecInterest = DueInterest " & _
                    "where RecInterest > DueInterest"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set RecPrinciple = RecPrinciple + RecCharges - DueCharges,RecCharges = DueCharges " & _
                    "where RecCharges > DueCharges"
                    ExecuteQuery(mSqlStr, True, 180)

                    If BankNature = 15 Then
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges"
                        ExecuteQuery(mSqlStr, True, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges"
                        ExecuteQuery(mSqlStr, True, 180)
                    Else
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges + DuePenal"
                        ExecuteQuery(mSqlStr, True, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges + RecPenal"
                        ExecuteQuery(mSqlStr, True, 180)
                    End If
                    mSqlStr = "update " & processName & " set LOANOVERDUE = TotDue - totrec"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = 0 " & _
                                                        " where LOANOVERDUE < 0 Or rbal + pclg > 0 Or dueinst = 0 "
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                        " set DuePrinciple = totrec-DueInterest-DueCharges-DuePenal + abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                        " set TotDue = DuePrinciple +DueInterest+DueCharges+DuePenal" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance)"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & _
                                                        " set DueCharges = DueCharges + abs(Balance) - LOANOVERDUE" & _
                                                        " where dueinst >= NumberOfInst and " & _
                                                        " LOANOVERDUE < abs(Balance)"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = LOANOVERDUE + abs(Balance) - LOANOVERDUE" & _
                                                        " where dueinst >= NumberOfInst and " & _
                                                        " LOANOVERDUE < abs(Balance)"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & _
                                                        " set LOANOVERDUE = -Balance" & _
                                                        " where  dueinst >= NumberOfInst and Balance < 0"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & _
                                                         " set LOANOVERDUE = 0" & _
                                                         " where  dueinst >= NumberOfInst and Balance >= 0"
                    ExecuteQuery(mSqlStr, True, 180)
                    ' On Oracle the flag column is number(3) in place of tinyint.
                    mSqlStr = "alter table  " & processName & " add RecheckInd number(3)"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set recheckind = 1 where dueinst >= NumberOfInst"
                    ExecuteQuery(mSqlStr, True, 180)

                    If BankNature = 15 Then
                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges where recheckind = 1"
                        ExecuteQuery(mSqlStr, True, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges where recheckind = 1"
                        ExecuteQuery(mSqlStr, True, 180)
                    Else

                        mSqlStr = "update " & processName & " set TotDue = DuePrinciple + DueInterest + DueCharges + DuePenal where recheckind = 1"
                        ExecuteQuery(mSqlStr, True, 180)
                        mSqlStr = "update " & processName & " set totrec = RecPrinciple + RecInterest + RecCharges + RecPenal where recheckind = 1"
                        ExecuteQuery(mSqlStr, True, 180)
                    End If
                    mSqlStr = "update " & processName & " set LOANOVERDUE = TotDue - totrec where recheckind = 1"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = 0 where LOANOVERDUE < 0 Or rbal + pclg > 0 Or dueinst = 0  and  recheckind = 1"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set DuePrinciple = totrec-DueInterest-DueCharges-DuePenal + abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set TotDue = DuePrinciple +DueInterest+DueCharges+DuePenal " & _
                                                        "where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = abs(Balance)" & _
                                                        " where LOANOVERDUE > 0 and dueinst <> 0" & _
                                                        " and LOANOVERDUE > abs(Balance) and recheckind = 1"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set  NetDuePrn = DuePrinciple - RecPrinciple"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set  NetDueInt = DueInterest -  RecInterest + DuePenal-RecPenal"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set  NetDueChg = DueCharges -  RecCharges"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set  LOANOVERDUE = TotDue -  totrec"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "select * from " & processName & " where loanoverdue < 0"
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set paidinst = dueinst - (((DuePrinciple +DueInterest +DueCharges) " & _
                                                        "-(RecPrinciple +RecInterest +RecCharges))/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 0 and " & _
                                                        "(DuePrinciple +DueInterest +DueCharges) > = (RecPrinciple +RecInterest +RecCharges) "

                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set paidinst = dueinst + (((RecPrinciple +RecInterest +RecCharges) " & _
                                                        "- (DuePrinciple +DueInterest +DueCharges))/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 0 and " & _
                                                        "(DuePrinciple +DueInterest +DueCharges) < (RecPrinciple +RecInterest +RecCharges) "
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set paidinst = dueinst - ((DuePrinciple - RecPrinciple)/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 1 and " & _
                                                        "(DuePrinciple ) >= (RecPrinciple ) "
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set paidinst = dueinst + ((RecPrinciple-DuePrinciple  )/InstalmentAmount) " & _
                                                        " where InstalmentAmount <> 0 and installmenttype = 1 and " & _
                                                        "(DuePrinciple ) < (RecPrinciple ) "
                    ExecuteQuery(mSqlStr, True, 180)

                    mSqlStr = "update " & processName & " set OverDueInstall = dueinst -paidinst"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set Balance = - Balance"
                    ExecuteQuery(mSqlStr, True, 180)
                    mSqlStr = "update " & processName & " set LOANOVERDUE = 0 where LOANOVERDUE < 0 or rbal +pclg > 0 or dueinst = 0"
                    ExecuteQuery(mSqlStr, True, 180)
                End If


            End If
            ' Reached only after every statement has run; any failure goes to the Catch block and
            ' is rethrown.
            ResultOverDue = True

        Catch Excp As Exception
            ' The error is wrapped and rethrown as in the row-based method, using the same
            ' method-name string.
            Throw LANVOVEXError(Excp, "Loan_OverDue_Calculation_Table", "ClsCommon", True)

        End Try
        Return ResultOverDue


    End Function

End Class
