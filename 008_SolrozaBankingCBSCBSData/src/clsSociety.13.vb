' Produces the principal Demand, Collection and Balance statement for loan accounts as a Crystal
' Reports document. It also holds the helper that turns a caller-supplied purpose list into an SQL
' IN list. DCBInterestFormat1Report picks one of four SQL texts by format (2 or anything else) and
' by database type (SQL Server or Oracle). It runs that text and, when rows come back, fills the
' header of report 11062 loaded through clsCallReport. Every variant compares two overduehistory
' snapshots, the latest one inside the period and the latest one before it, and splits recovered
' principal among arrears, current demand and advance. PurposeListForSQL validates and re-quotes
' the purpose filter before it is spliced into each query.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsSociety
    Inherits clsCommon
#Region "DCB AND Interest Reports"
    ''' <summary>
    ''' Returns the filled report, or Nothing when the query yields no rows or the template cannot
    ''' be loaded. blnData is set True only on the success path and is otherwise left as passed.
    ''' mFromAcNo and mToAcNo bound account numbers inclusively, and mPurpose must be a list
    ''' PurposeListForSQL accepts. mFormat 2 gives the account-level layout with opening balance and
    ''' limit; any other value gives the layout grouped under loan-type headers. strOption is copied
    ''' verbatim into the header, and INDBoth changes only the title wording.
    ''' </summary>
    Public Function DCBInterestFormat1Report(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mFromAcNo As Double, ByVal mToAcNo As Double, ByVal mAcSociety As Integer, ByVal mDetailSummary As Boolean, ByVal mFormat As Integer, ByVal mPurpose As String, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mAccess As Boolean, ByVal strOption As String, ByVal INDBoth As Boolean) As ReportDocument
        Dim mCallReports As clsCallReport
        Dim mSQLStr As String
        Dim mCultureInfo As CultureInfo
        Dim mLangCode As String = ""

        Try
            ' The current UI culture name, for example en-US, selects which language rows of
            ' Purpose the SQL Server queries join against.
            mCultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            mLangCode = mCultureInfo.TextInfo.CultureName

            Dim mTable As DataTable

            ' Only mFormat 2 takes this branch; the template-loading step further down treats 1
            ' specially and every other value alike.
            If mFormat = 2 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Format 2 on SQL Server. Snapshot a holds every overduehistory row dated the
                    ' single latest trndate inside the period, and b every row dated the latest
                    ' trndate before mFromDate. b is left-joined, so an account absent from b
                    ' counts zeros. Each max is taken over the whole table, so an account with no
                    ' row on that exact date is dropped. The outer select keeps accounts found in
                    ' the limitAccount totals (l), opened by mToDate, with a listed purpose and an
                    ' in-range number, ordered by type then number.
                    mSQLStr = "select d.code as AcCode, d.alphacode, am.Acno as Acno, p.code as Purpose, p.descr as PurposeDescr,c.Name,  " & _
                    " c.Clearbalance as bal, c.Limit as lmt ,c.cdemand , c.ademand, c.tdemand, C.arecovery, c.crecovery, " & _
                    " c.advrecovery, c.trecovery, c.Overdue ,c.POverdue ,convert(datetime,null) as DueFrom, c.CustomerNumber as Custno, " & _
                    " am.status, d.AccountName ,c.ClearBalance as bal," & _
                    " case when openingdate>='" & GetDateStringForSQL(mFromDate, False) & "' " & _
                    " then 0 else c.pbal end as pbal ," & _
                    " limit = case when am.basetype = 4 then c.limit" & _
                    " when am.openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' then l.limit else 0 end " & _
                    " from (Select *, ademand + cdemand as tdemand," & _
                    " arecovery = (case when trecovery <> 0 and ademand <> 0 and " & _
                    " ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end)," & _
                    " crecovery  = (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery - " & _
                    " ademand > 0 then trecovery - ademand when trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand " & _
                    " > 0 then cdemand else 0 end)," & _
                    " advrecovery = (case when trecovery <> 0 and ademand + cdemand <> 0 and " & _
                    " trecovery - ademand -cdemand > 0 then trecovery - ademand - cdemand when ademand + cdemand =0 then " & _
                    " trecovery else 0 end ), convert(datetime,null) as DueFrom from (Select ac.customernumber,Purpose, " & _
                    " (Select top 1 Descr from Purpose where Code = acs.purpose) as PurposeDescr ,ac.status, ac.acno, ac.name, " & _
                    " at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst, " & _
                    " Limit = (case when ac.basetype = 5 then (Select sum(Amount) from Monthlytransactions mt where mt.acno = " & _
                    " ac.acno and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and mt.status  = 0) when ac.basetype = 4 then (Select " & _
                    " sum(amount) from Monthlytransactions mt where mt.acno = ac.acno and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and " & _
                    " mt.status  = 0 and mt.acno in (Select acno from limitaccount where acno = mt.acno and renewaldate > '" & GetDateStringForSQL(mToDate, False) & "' and DocRenewalDate > '" & GetDateStringForSQL(mToDate, False) & "' and " & _
                    " stockrenewaldate > '" & GetDateStringForSQL(mToDate, False) & "'))else 0 end), poverdue = (" & GetIsNullForSQL() & "(b.dueprinciple,0)  - " & GetIsNullForSQL() & "(b.recprinciple,0)) , ademand = (case when (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) > 0 then " & _
                    " (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) else  0 end ) , cdemand = (case when (" & GetIsNullForSQL() & "(a.dueprinciple,0)  - " & GetIsNullForSQL() & "(b.dueprinciple,0)) > 0 then (" & GetIsNullForSQL() & "(a.dueprinciple,0) - " & GetIsNullForSQL() & "(b.dueprinciple,0)) else 0 end ), trecovery = " & _
                    " (" & GetIsNullForSQL() & "(a.recprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)), OverDue = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0)  + " & GetIsNullForSQL() & "(a.duecharges,0)) - (" & GetIsNullForSQL() & "(a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0)), " & _
                    " a.Clearbalance, actype from (Select * from overduehistory where trndate = (Select max(trndate) from " & _
                    " overduehistory where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a " & _
                    " left outer join (Select * from overduehistory where trndate = (Select max(trndate) from overduehistory where trndate < '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs " & _
                    " where ac.acno =acs.acno and a.acno = ac.acno and at.code = ac.actype  and ac.status <> 9) z where trecovery <> 0 )  c,accountType d ,accounts Am, Purpose p , AccountCodes acs, (select acno,sum(Amount) as limit  from limitAccount  where status <> 9 group by acno) as l" & _
                    " Where acs.acno = c.acno and c.acno = l.acno and c.AcNo = am.AcNo And c.AcType  = d.code And acs.Purpose = p.code and am.openingdate <= '" & GetDateStringForSQL(mToDate, False) & "' and p.LangId = '" & mLangCode & "' and acs.Purpose in (" & PurposeListForSQL(mPurpose) & ") and c.Acno between " & mFromAcNo & " and " & mToAcNo & " order by am.actype,am.acno"
                ElseIf (DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle) Then

                    ' Same query in Oracle syntax: aliases follow their expressions, cast(null as
                    ' date) replaces convert, rownum = 1 replaces top 1, and NVL is written
                    ' directly.
                    mSQLStr = " select d.code as AcCode, d.alphacode, am.Acno as Acno, p.code as Purpose, p.descr as PurposeDescr,c.Name,   "
                    mSQLStr = mSQLStr & " c.Clearbalance as bal, c.Limit as lmt ,c.cdemand , c.ademand, c.tdemand, C.arecovery, c.crecovery,  "
                    mSQLStr = mSQLStr & " c.advrecovery, c.trecovery, c.Overdue ,c.POverdue ,cast(null as date) as DueFrom, c.CustomerNumber as Custno,  "
                    ' pbal, the balance at the prior snapshot, is forced to 0 for accounts opened
                    ' on or after mFromDate, so they show no opening balance.
                    mSQLStr = mSQLStr & " am.status, d.AccountName ,c.ClearBalance as bal, case when openingdate>='" & GetDateStringForSQL(mFromDate, False) & "'  "
                    mSQLStr = mSQLStr & " then 0 else c.pbal end as pbal ,  "
                    ' Reported limit: for base type 4 it is the in-period sum computed inside c.
                    ' For other types it is the limitAccount total l, but only when the account
                    ' was opened within the period; otherwise 0.
                    mSQLStr = mSQLStr & " case when am.basetype = 4 then c.limit  "
                    mSQLStr = mSQLStr & " when am.openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' then l.limit else 0 end AS limit "
                    ' z.* is qualified because Oracle rejects a bare * alongside other select
                    ' items. tdemand is arrears plus current demand, for example 500 + 300 = 800.
                    mSQLStr = mSQLStr & " from (Select z.*, ademand + cdemand as tdemand,   "
                    ' arecovery applies recovery to arrears first: the smaller of ademand and
                    ' trecovery when both are non-zero. With ademand 500 it is 500 for trecovery
                    ' 1000 and 200 for trecovery 200.
                    mSQLStr = mSQLStr & " (case when trecovery <> 0 and ademand <> 0 and  "
                    mSQLStr = mSQLStr & " ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end) as arecovery "
                    ' crecovery takes what is left after arrears, capped at cdemand. With ademand
                    ' 500 and cdemand 300: trecovery 1000 gives 300, since 800 is not above 1000.
                    ' Trecovery 600 gives 600 - 500 = 100. Trecovery 400 gives 0, because nothing
                    ' remains after arrears.
                    mSQLStr = mSQLStr & " , (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery -  "
                    mSQLStr = mSQLStr & " ademand > 0 then trecovery - ademand when trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand  "
                    mSQLStr = mSQLStr & " > 0 then cdemand else 0 end) as crecovery,  "
                    ' advrecovery is the excess beyond total demand, 1000 - 800 = 200 in the
                    ' example above, or all of trecovery when there was no demand at all. In each
                    ' of these examples arecovery, crecovery and advrecovery add back to
                    ' trecovery.
                    mSQLStr = mSQLStr & " (case when trecovery <> 0 and ademand + cdemand <> 0 and  "
                    mSQLStr = mSQLStr & " trecovery - ademand -cdemand > 0 then trecovery - ademand - cdemand when ademand + cdemand =0 then  "
                    mSQLStr = mSQLStr & " trecovery else 0 end ) as advrecovery, cast(null as date) as DueFrom  "
                    ' PurposeDescr takes the first matching Purpose row regardless of language.
                    mSQLStr = mSQLStr & " from (Select ac.customernumber,Purpose,  "
                    mSQLStr = mSQLStr & " (Select Descr from Purpose where Code = acs.purpose and rownum = 1) as PurposeDescr ,ac.status, ac.acno, ac.name,  "
                    mSQLStr = mSQLStr & " at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst,  "
                    ' Limit inside c: for base type 5 it is the sum of in-period
                    ' Monthlytransactions with crdr above 3 and status 0. For base type 4 it is
                    ' the same sum, but only when the account's limitaccount row has renewal,
                    ' document-renewal and stock-renewal dates all after mToDate. Other types get
                    ' 0, and a sum over no rows is null.
                    mSQLStr = mSQLStr & " (case when ac.basetype = 5 then (Select sum(Amount) from Monthlytransactions mt where mt.acno =  "
                    mSQLStr = mSQLStr & " ac.acno and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and mt.status  = 0) when ac.basetype = 4 then (Select  "
                    mSQLStr = mSQLStr & " sum(amount) from Monthlytransactions mt where mt.acno = ac.acno  "
                    mSQLStr = mSQLStr & " and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and  "
                    mSQLStr = mSQLStr & " mt.status  = 0 and mt.acno in (Select acno from limitaccount where acno = mt.acno and renewaldate > '" & GetDateStringForSQL(mToDate, False)
                    mSQLStr = mSQLStr & "' and DocRenewalDate > '" & GetDateStringForSQL(mToDate, False) & "' and  stockrenewaldate > '" & GetDateStringForSQL(mToDate, False) & "'))else 0 end) as Limit,  "
                    ' poverdue is principal unpaid at the prior snapshot and can be negative.
                    ' ademand is that value floored at 0, so principal paid ahead before the
                    ' period is not counted as arrears.
                    mSQLStr = mSQLStr & " ( NVL (b.dueprinciple,0)  "
                    mSQLStr = mSQLStr & " -  NVL (b.recprinciple,0)) as poverdue,  "
                    mSQLStr = mSQLStr & "  (case when ( NVL (b.dueprinciple,0) -  NVL (b.recprinciple,0)) > 0 then  "
                    mSQLStr = mSQLStr & " ( NVL (b.dueprinciple,0) -  NVL (b.recprinciple,0)) else  0 end ) as ademand,  "
                    ' cdemand is principal that fell due during the period: a.dueprinciple minus
                    ' b.dueprinciple, floored at 0. An account missing from b gets its whole
                    ' a.dueprinciple here.
                    mSQLStr = mSQLStr & "  (case when ( NVL (a.dueprinciple,0)  "
                    mSQLStr = mSQLStr & " -  NVL (b.dueprinciple,0)) > 0 then ( NVL (a.dueprinciple,0) -  NVL (b.dueprinciple,0)) else 0 end ) as cdemand,  "
                    ' trecovery is the rise in recovered principal between the snapshots. OverDue
                    ' is everything still unpaid at snapshot a across principal, interest and
                    ' charges.
                    mSQLStr = mSQLStr & "  ( NVL (a.recprinciple,0) -  NVL (b.recprinciple,0)) as trecovery,  "
                    mSQLStr = mSQLStr & "  ( NVL (a.dueprinciple,0) +  NVL (a.dueinterest,0)  "
                    mSQLStr = mSQLStr & " +  NVL (a.duecharges,0)) - ( NVL (a.recprinciple,0) +   "
                    mSQLStr = mSQLStr & " NVL (a.recinterest,0) +  NVL (a.reccharges,0)) as OverDue,  "
                    mSQLStr = mSQLStr & " a.Clearbalance, actype from (Select * from overduehistory where trndate = (Select max(trndate) from  "
                    mSQLStr = mSQLStr & " overduehistory where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a  "
                    mSQLStr = mSQLStr & " left outer join (Select * from overduehistory where trndate = (Select max(trndate) from overduehistory  "
                    mSQLStr = mSQLStr & " where trndate < '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs  "
                    ' Accounts with status 9 are excluded, and only accounts whose trecovery is
                    ' non-zero reach the outer select.
                    mSQLStr = mSQLStr & " where ac.acno =acs.acno and a.acno = ac.acno and at.code = ac.actype  and ac.status <> 9) z where trecovery <> 0 )  "
                    mSQLStr = mSQLStr & "  c,accountType d ,accounts Am, Purpose p , AccountCodes acs,  "
                    mSQLStr = mSQLStr & "  (select acno,sum(Amount) as limit  from limitAccount  "
                    ' The join on l means an account needs at least one limitAccount row with
                    ' status other than 9 to appear, even when its reported limit comes from c.
                    mSQLStr = mSQLStr & " where status <> 9 group by acno)  l Where acs.acno = c.acno and c.acno = l.acno and c.AcNo = am.AcNo And c.AcType  "
                    ' The Oracle text filters purpose descriptions on the fixed en-US code,
                    ' whereas the SQL Server text uses the current UI culture name.
                    mSQLStr = mSQLStr & " = d.code And acs.Purpose = p.code and am.openingdate <= '" & GetDateStringForSQL(mToDate, False) & "' and p.LangId = 'en-US' "
                    mSQLStr = mSQLStr & " and acs.Purpose in (" & PurposeListForSQL(mPurpose) & ")  "
                    mSQLStr = mSQLStr & " and c.Acno between " & mFromAcNo & " and " & mToAcNo & "   "
                    mSQLStr = mSQLStr & " order by am.actype,am.acno "
                End If
            Else
                ' Every mFormat other than 2 builds this loan-type layout. It reuses the same
                ' snapshot and recovery derivation but adds loan-type headers and omits pbal and
                ' the limit columns.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' LP is joined to its account type (B), its mapping in ACTYPEMAP and the
                    ' header in LOANTYPEHEADER, giving LOANDESC, MAINACTYPE and PDESC. Unlike
                    ' format 2 there is no limitAccount join and no opening-date cut-off, and rows
                    ' sort by account number only.
                    mSQLStr = "SELECT B.ACCOUNTNAME AS LOANDESC,LH.CODE AS MAINACTYPECODE, LH.DESCR AS MAINACTYPE, " & _
                    " B.ALPHACODE,  AM.ACNO AS ACNO, AM.NAME AS PARTYNAME,Acs.Purpose AS PCODE, P.DESCR AS PDESC," & _
                    " ADEMAND, CDEMAND, TDEMAND ,  ARECOVERY, CRECOVERY, ADVRECOVERY, TRECOVERY, am.STATUS ,LP.CLEARBALANCE as BAL, LP.Overdue" & _
                    " FROM  ACCOUNTTYPE B,LOANTYPEHEADER LH, " & _
                    " (Select *, ademand + cdemand as tdemand, arecovery = (case when " & _
                    " trecovery <> 0 and ademand <> 0 and ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0 " & _
                    " then ademand else 0 end), crecovery = (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand + " & _
                    " cdemand > trecovery and trecovery - ademand > 0 then trecovery - ademand when trecovery <> 0 and ademand + " & _
                    " cdemand <> 0 and trecovery - ademand > 0 then cdemand else 0 end), advrecovery = (case when trecovery <> 0 " & _
                    " and ademand + cdemand <> 0 and trecovery - ademand -cdemand > 0 then trecovery - ademand - cdemand when " & _
                    " ademand + cdemand =0 then trecovery else 0 end ), convert(datetime,null) as DueFrom from (" & _
                    " Select ac.customernumber ,Purpose," & _
                    " (Select top 1 Descr from Purpose where Code = acs.purpose) as PurposeDescr ,ac.status, ac.acno, " & _
                    " ac.name, at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst, " & _
                    " Limit = (case when ac.basetype = 5 then (Select sum(Amount) from Monthlytransactions mt where mt.acno = ac.acno " & _
                    " and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  and mt.crdr > 3 and mt.status  = 0) when ac.basetype = 4 then (Select sum(amount) from Monthlytransactions mt " & _
                    " where mt.acno = ac.acno and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and mt.status  = 0 and mt.acno in (Select acno " & _
                    " from limitaccount where acno = mt.acno and renewaldate > '" & GetDateStringForSQL(mToDate, False) & "' and " & _
                    " DocRenewalDate > '" & GetDateStringForSQL(mToDate, False) & "' and stockrenewaldate > '" & GetDateStringForSQL(mToDate, False) & "'))else 0 end), poverdue = (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) , " & _
                    " ademand = (case when (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) > 0 then (" & GetIsNullForSQL() & "(b.dueprinciple,0) -  " & GetIsNullForSQL() & "(b.recprinciple,0)) else  0 end ) , cdemand = (case when (" & GetIsNullForSQL() & "(a.dueprinciple,0) - " & GetIsNullForSQL() & "(b.dueprinciple,0))  > 0 then (" & GetIsNullForSQL() & "(a.dueprinciple,0) - " & GetIsNullForSQL() & "(b.dueprinciple,0)) else 0 end ), trecovery =  (" & GetIsNullForSQL() & "(a.recprinciple,0)  - " & GetIsNullForSQL() & "(b.recprinciple,0)), OverDue = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & "(a.duecharges,0))  - (" & GetIsNullForSQL() & "(a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0))," & _
                    " a.Clearbalance, actype from " & _
                    " (Select * from overduehistory where trndate = (Select max(trndate) from overduehistory where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a left outer join (Select * " & _
                    " from overduehistory where trndate = (Select max(trndate) from overduehistory where trndate < '" & GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs " & _
                    " where ac.acno =acs.acno and a.acno = ac.acno and at.code = ac.actype  and ac.status <> 9) z where trecovery <> 0 )  LP,Purpose P  ,ACTYPEMAP TM, ACCOUNTS AM , AccountCodes acs" & _
                     " Where p.langid = '" & mLangCode & "' and acs.acno = am.acno " & _
                    " and LP.AcType = b.CODE And TM.CODE = b.CODE AND Acs.Purpose =P.CODE " & _
                    " AND LH.CODE = TM.MAPCODE AND AM.ACNO = LP.ACNO " & _
                    " and am.acno between " & mFromAcNo & " and " & mToAcNo & " and Acs.Purpose in (" & PurposeListForSQL(mPurpose) & ")" & _
                    " order by am.acno"

                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle form of the loan-type layout, with the same dialect changes as the
                    ' format 2 Oracle query and the purpose language again fixed to en-US.
                    mSQLStr = " SELECT B.ACCOUNTNAME AS LOANDESC,LH.CODE AS MAINACTYPECODE, LH.DESCR AS MAINACTYPE,  B.ALPHACODE,  "
                    mSQLStr = mSQLStr & " AM.ACNO AS ACNO, AM.NAME AS PARTYNAME,Acs.Purpose AS PCODE, P.DESCR AS PDESC, ADEMAND, CDEMAND, TDEMAND ,  "
                    mSQLStr = mSQLStr & " ARECOVERY, CRECOVERY, ADVRECOVERY, TRECOVERY, am.STATUS ,LP.CLEARBALANCE as BAL, LP.Overdue FROM  "
                    mSQLStr = mSQLStr & " ACCOUNTTYPE B,LOANTYPEHEADER LH,  (Select z.*, ademand + cdemand as tdemand,  "
                    mSQLStr = mSQLStr & " (case when  trecovery <> 0 and ademand <> 0 and ademand > trecovery then trecovery when trecovery <> 0 and ademand <> 0  "
                    mSQLStr = mSQLStr & " then ademand else 0 end) as arecovery,  "
                    mSQLStr = mSQLStr & " (case when trecovery <> 0 and ademand + cdemand <> 0 and ademand +  "
                    mSQLStr = mSQLStr & " cdemand > trecovery and trecovery - ademand > 0 then trecovery - ademand when trecovery <> 0 and ademand +  "
                    mSQLStr = mSQLStr & " cdemand <> 0 and trecovery - ademand > 0 then cdemand else 0 end) as crecovery,  "
                    mSQLStr = mSQLStr & " (case when trecovery <> 0  and ademand + cdemand <> 0 and trecovery - ademand -cdemand > 0 then trecovery - ademand - cdemand when  "
                    mSQLStr = mSQLStr & " ademand + cdemand =0 then trecovery else 0 end ) as advrecovery,  "
                    mSQLStr = mSQLStr & " cast(null as date) as DueFrom from ( Select ac.customernumber "
                    mSQLStr = mSQLStr & " ,Purpose, (Select  Descr from Purpose where Code = acs.purpose and rownum = 1) as PurposeDescr ,ac.status, ac.acno,  "
                    mSQLStr = mSQLStr & " ac.name, at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst,  "
                    mSQLStr = mSQLStr & " (case when ac.basetype = 5 then (Select sum(Amount) from Monthlytransactions mt where mt.acno = ac.acno  "
                    mSQLStr = mSQLStr & " and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'  "
                    mSQLStr = mSQLStr & " and mt.crdr > 3 and mt.status  = 0) when ac.basetype = 4 then (Select sum(amount) from Monthlytransactions mt  "
                    mSQLStr = mSQLStr & " where mt.acno = ac.acno and mt.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and mt.crdr > 3 and mt.status  = 0 and mt.acno in (Select acno  "
                    mSQLStr = mSQLStr & " from limitaccount where acno = mt.acno and renewaldate > '" & GetDateStringForSQL(mToDate, False) & "' and  "
                    mSQLStr = mSQLStr & " DocRenewalDate > '" & GetDateStringForSQL(mToDate, False) & "' and stockrenewaldate > '" & GetDateStringForSQL(mToDate, False) & "'))else 0 end) as Limit,  "
                    mSQLStr = mSQLStr & "( NVL (b.dueprinciple,0) -  NVL (b.recprinciple,0)) as poverdue,  "
                    mSQLStr = mSQLStr & " (case when ( NVL (b.dueprinciple,0) -  NVL (b.recprinciple,0)) > 0 then ( NVL (b.dueprinciple,0) -  "
                    mSQLStr = mSQLStr & "  NVL (b.recprinciple,0)) else  0 end ) as ademand,  "
                    mSQLStr = mSQLStr & "  (case when ( NVL (a.dueprinciple,0) -  NVL (b.dueprinciple,0))  "
                    mSQLStr = mSQLStr & " > 0 then ( NVL (a.dueprinciple,0) -  NVL (b.dueprinciple,0)) else 0 end ) as cdemand,  "
                    mSQLStr = mSQLStr & " ( NVL (a.recprinciple,0)  "
                    mSQLStr = mSQLStr & " -  NVL (b.recprinciple,0)) as trecovery,  "
                    mSQLStr = mSQLStr & " ( NVL (a.dueprinciple,0) +  NVL (a.dueinterest,0) +  NVL (a.duecharges,0))  "
                    mSQLStr = mSQLStr & " - ( NVL (a.recprinciple,0) +  NVL (a.recinterest,0) +  NVL (a.reccharges,0)) as OverDue, a.Clearbalance, actype from  "
                    mSQLStr = mSQLStr & " (Select * from overduehistory where trndate = (Select max(trndate) from overduehistory  "
                    mSQLStr = mSQLStr & " where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a left outer join (Select *  "
                    mSQLStr = mSQLStr & " from overduehistory where trndate = (Select max(trndate) from overduehistory where trndate < '" & GetDateStringForSQL(mFromDate, False)
                    mSQLStr = mSQLStr & "')) b on a.acno = b.acno, Accounts ac, Accounttype at, Accountcodes acs  "
                    mSQLStr = mSQLStr & " where ac.acno =acs.acno and a.acno = ac.acno and at.code = ac.actype  and ac.status <> 9) z where trecovery <> 0 )  "
                    mSQLStr = mSQLStr & " LP,Purpose P  ,ACTYPEMAP TM, ACCOUNTS AM , AccountCodes acs Where p.langid = 'en-US' and acs.acno = am.acno  "
                    mSQLStr = mSQLStr & " and LP.AcType = b.CODE And TM.CODE = b.CODE AND Acs.Purpose =P.CODE  AND LH.CODE = TM.MAPCODE AND AM.ACNO = LP.ACNO  "
                    mSQLStr = mSQLStr & " and am.acno between " & mFromAcNo & "  "
                    mSQLStr = mSQLStr & " and " & mToAcNo & " and Acs.Purpose in (" & PurposeListForSQL(mPurpose) & ")  "
                    mSQLStr = mSQLStr & " order by am.acno "

                End If
            End If

            ' OpenDataTable runs whichever text was built for the current format and database
            ' type.
            mTable = OpenDataTable(mSQLStr, "", True)
            ' No rows returns Nothing before any report is loaded, leaving blnData as the caller
            ' passed it.
            If mTable.Rows.Count <= 0 Then
                DCBInterestFormat1Report = Nothing
                Exit Function
            Else
                ' For format 1 the template is loaded only when mDetailSummary is False, and its
                ' SupTableNotFound formula is then set to the text True.
                If mFormat = 1 Then
                    mCallReports = New clsCallReport
                    If mDetailSummary = False Then
                        If mCallReports.GetReport(11062, Enums.EnumClass.RptFileTypeEnum.Excel, True) = True Then
                            mCallReports.m_Report.DataDefinition.FormulaFields("SupTableNotFound").Text = CStr(True)
                        Else
                            DCBInterestFormat1Report = Nothing
                            Exit Function
                        End If
                    End If
                Else
                    ' Every other format requests report 11062 in Excel mode whatever mAcSociety
                    ' is; a failed load returns Nothing.
                    mCallReports = New clsCallReport
                    If mAcSociety = 1 Then
                        If mCallReports.GetReport(11062, Enums.EnumClass.RptFileTypeEnum.Excel, True) = True Then
                        Else
                            DCBInterestFormat1Report = Nothing
                            Exit Function
                        End If
                    Else
                        If mCallReports.GetReport(11062, Enums.EnumClass.RptFileTypeEnum.Excel, True) = True Then
                        Else
                            DCBInterestFormat1Report = Nothing
                            Exit Function
                        End If
                    End If
                End If
            End If

            ' The first section of the PH area must hold text objects named txtRepTitle,
            ' txtSelection and txtUser.
            With mCallReports.m_Report.ReportDefinition.Areas("PH")

                ' With INDBoth False the title reads "Demand,Collection And Balance Statement
                ' (Principal) Date From : " followed by both dates as GetDateStringForSQL formats
                ' them.
                CType(.Sections.Item(1).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Demand,Collection And Balance Statement (" & IIf(INDBoth = True, "Both", "Principal") & ") Date From : " & GetDateStringForSQL(mFromDate, False) & "  To  " & GetDateStringForSQL(mToDate, False)
                CType(.Sections.Item(1).ReportObjects.Item("txtSelection"), TextObject).Text = strOption
                ' User and terminal are joined with a slash, so user ABC on terminal 3 shows "User
                ' ID: ABC/3".
                CType(.Sections.Item(1).ReportObjects.Item("txtUser"), TextObject).Text = "User ID: " & mUserId & "/" & mTerminalId
            End With
            ' blnData is flagged only after every header field has been written, so an exception
            ' above leaves it unset.
            DCBInterestFormat1Report = mCallReports.m_Report
            blnData = True
        Catch ex As Exception
            ' Any failure, including a malformed purpose list, is rethrown through LANVOVEXError under
            ' the name DCBInterestReport.
            Throw LANVOVEXError(ex, "DCBInterestReport", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Validates a comma-separated purpose list and rebuilds it for an SQL IN clause. Each item is
    ''' either a single-quoted string, where '' stands for one quote, or a decimal number with
    ''' optional sign and point in invariant culture. Whitespace around items is ignored, so "
    ''' 'A''B' , 12 ,-3.5" becomes "'A''B',12,-3.5". A null or blank list returns an empty string.
    ''' Other malformed input, such as a trailing comma or an unclosed quote, throws
    ''' ArgumentException.
    ''' </summary>
    Private Shared Function PurposeListForSQL(ByVal list As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        ' Nothing is treated the same as an empty list.
        Dim text As String = If(list, "")
        Dim pos As Integer = 0
        Dim value As Decimal
        ' Each pass consumes one item and the comma after it. pos only moves forward, so the loop
        ' ends at the end of the text or on an exception.
        Do
            While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                pos += 1
            End While
            ' Reaching the end before an item is allowed only for an empty list; after at least
            ' one item it means the text ended in a comma, as in "12,".
            If pos >= text.Length Then
                If items.Count = 0 Then Exit Do
                Throw New ArgumentException("Invalid purpose list.", "list")
            End If
            ' Quoted item: characters are copied until an unpaired quote closes it.
            If text(pos) = "'"c Then
                Dim sb As New System.Text.StringBuilder()
                Dim closed As Boolean = False
                pos += 1
                While pos < text.Length
                    If text(pos) = "'"c Then
                        ' A doubled quote inside the string is one literal quote, so 'O''K' puts
                        ' O'K in the buffer.
                        If pos + 1 < text.Length AndAlso text(pos + 1) = "'"c Then
                            sb.Append("'"c)
                            pos += 2
                        Else
                            pos += 1
                            closed = True
                            Exit While
                        End If
                    Else
                        sb.Append(text(pos))
                        pos += 1
                    End If
                End While
                ' An item such as 'abc with no closing quote is rejected.
                If Not closed Then Throw New ArgumentException("Invalid purpose list.", "list")
                ' The unescaped text is re-escaped and re-quoted, so O'K is emitted as 'O''K' with
                ' every quote doubled.
                items.Add("'" & sb.ToString().Replace("'", "''") & "'")
            Else
                ' Unquoted item: it runs to the next comma or the end. Because commas always split
                ' items, "1,000" is read as two items, 1 and 000, and an empty slot as in "1,,2"
                ' fails the parse below.
                Dim stopAt As Integer = text.IndexOf(","c, pos)
                If stopAt < 0 Then stopAt = text.Length
                Dim token As String = text.Substring(pos, stopAt - pos).Trim()
                ' Only a leading sign and a decimal point are allowed, so "12a", "1 2" and "1e3"
                ' throw. The trimmed token itself is emitted rather than the parsed value, so
                ' "-3.50" stays as written.
                If Not Decimal.TryParse(token, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, value) Then
                    Throw New ArgumentException("Invalid purpose list.", "list")
                End If
                items.Add(token)
                pos = stopAt
            End If
            ' After an item only whitespace and then a comma or the end may follow, so 'A' B fails
            ' at the B.
            While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                pos += 1
            End While
            If pos >= text.Length Then Exit Do
            If text(pos) <> ","c Then Throw New ArgumentException("Invalid purpose list.", "list")
            pos += 1
        Loop
        ' Items are joined with bare commas; an empty list yields an empty string.
        Return String.Join(",", items.ToArray())
    End Function
#End Region



End Class
