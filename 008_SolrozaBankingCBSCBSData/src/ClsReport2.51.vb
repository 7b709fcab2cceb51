' Builds two Crystal Reports documents from SQL whose text differs by database type, Oracle or SQL
' Server. The first lists overdraft accounts already marked NPA (NPACode above 1) that meet at
' least one of four overdue criteria; it stages rows in work tables that its Finally block drops.
' The second lists accounts opened in a date range whose earliest entry is a credit made on the
' opening day and reaches a given amount. Each method loads a template through clsCallReport,
' binds the query result to the template's first table and fills header text objects. The ByRef
' blnData flag tells the caller whether any rows were found, and the method returns Nothing when
' none were.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Collections.Generic

Imports System.Data.OleDb
Imports System.IO
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS


Partial Public Class ClsReport2
    Inherits clsCommon

    '=============================== START OF REPORTS ============================

    Public Function GetListOfAdvanceNPAOverDraftReport(ByRef blnData As Boolean, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returns the NPA overdraft report for one branch, limited to the given account-type and
        ' account-number ranges. The three work-table names start empty, so the Finally block
        ' drops only the tables that the chosen path actually named.
        Dim strSQL As String
        Dim rsCust As DataTable
        Dim DateSql As String
        Dim mTableDate As String
        Dim mTmp_AcMaster As String
        Dim strtrnMonthly As String
        Dim GetReport As New clsCallReport
        mTableDate = ""
        mTmp_AcMaster = ""
        strtrnMonthly = ""
        Try
            ' DateSql is the working date as SQL literal text, and every date window below counts
            ' back from it.
            DateSql = GetDateStringForSQL(mworkingdate, False)
            ' Report 10160 is loaded from file, and the queries are built only when that load
            ' succeeds.
            If GetReport.GetReport(10160, RptFileTypeEnum.File, True) = True Then
                If DBType = DataBaseTypeEnum.Oracle = True Then
                    ' These are real tables, so each run gets its own names from the time, a
                    ' random number and the terminal. Leftovers with the same names are dropped
                    ' first so the Create table does not fail.
                    mTmp_AcMaster = "tmpNPAOverDraft" & Now.ToString("hhmmss") & (Int(Rnd() * 1000)) & terminalid
                    strtrnMonthly = "trnMonthly" & Now.ToString("hhmmss") & (Int(Rnd() * 1000)) & terminalid
                    DropTableExist(mTmp_AcMaster, True)
                    DropTableExist(strtrnMonthly, True)
                    ' Stages the candidate accounts: overdraft accounts (BaseType 4) not in status
                    ' 9, in the branch and ranges, with NPACode above 1 and at least one limit row
                    ' that is not status 9 and has Authorised=0. TotalLimit sums the DrawingPower
                    ' of those limit rows, and RenewalDate is the earliest of their renewal dates.
                    strSQL = "Create table " & mTmp_AcMaster & " as " _
                                & " SELECT a.AcNo, a.Name AS AcName,b.ClearBalance," & GetIsNullForSQL() & "(Ac.Health,0) as Health ," & _
                                 GetIsNullForSQL() & "(a.Status,0) as status, " _
                                & " (SELECT " & GetIsNullForSQL() & "(SUM(l.DrawingPower),0) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS TotalLimit ," _
                                & " (SELECT MIN(RenewalDate) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS RenewalDate  " _
                                & " FROM Accounts a,AccountMaster b,Accountcodes Ac WHERE a.BaseType=4 AND a.AcNo=b.AcNo AND a.Status <> 9 AND a.BranchCode=" & mbranchcode _
                                & " AND a.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & " AND a.AcType BETWEEN " & pFromAcType & " AND " & pToAcType _
                                & " AND b.NPACode > 1  AND a.AcNo IN " _
                                & "(SELECT DISTINCT AcNo FROM LimitAccount l WHERE " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) and Ac.acno =a.acno and Ac.branchCode = a.BranchCode "
                    ExecuteQuery(strSQL, False, 180)

                    ' Collects transaction dates (status 0, authorised, CrDr up to 3) for the
                    ' staged accounts only. Monthly rows start six months before the working date
                    ' and leave out the working date itself. Every matching daily row is added
                    ' with no date filter.
                    strSQL = "Create table " & strtrnMonthly & " as SELECT m.AcNo,m.TrnDate FROM MonthlyTransactions m," & mTmp_AcMaster & " t " _
                        & " WHERE m.BranchCode=" & mbranchcode & " AND m.AcNo=t.AcNo AND m.Status=0 AND m.Authorised=1 AND m.CrDr <= 3" _
                        & " AND m.TrnDate >= add_months('" & DateSql & "',-6) and m.TrnDate <> '" & DateSql & "'"
                    strSQL = strSQL & " union all SELECT m.AcNo,m.TrnDate FROM DailyTransactions m," & mTmp_AcMaster & " t " _
                            & " WHERE m.BranchCode=" & mbranchcode & " AND m.AcNo=t.AcNo AND m.Status=0 AND m.Authorised=1 AND m.CrDr <= 3"
                    ExecuteQuery(strSQL, False, 180)

                    ' Each criterion is 1 or 0, and only accounts with at least one 1 are kept.
                    ' With a working date of 15 June the window starts 15 March. Criteria1 is 1
                    ' when the earliest renewal falls on or before 15 March. Criteria2 is 1 when
                    ' no staged transaction falls in the window. Criteria4 is 1 when the absolute
                    ' clear balance exceeds the absolute limit, e.g. -60000 against 50000.
                    ' Criteria3 uses the smallest absolute closing balance in the window, or the
                    ' clear balance when there is none; -55000, -48000 and -52000 against 50000
                    ' give 48000, so 0.
                    strSQL = "Select * from ( SELECT t.AcNo,t.AcName,t.ClearBalance,t.TotalLimit,t.RenewalDate,t.Health,t.status,  im.interest AS IntDr  " _
                    & "," & vbTab & "CASE WHEN t.RenewalDate <= add_months('" & DateSql & "',-3) THEN 1 ELSE 0 END  AS Criteria1, " _
                    & " (SELECT CASE WHEN COUNT(*)=0 THEN 1 ELSE 0 END FROM " & strtrnMonthly & " m WHERE m.AcNo=t.AcNo AND m.TrnDate BETWEEN  add_months('" & DateSql & "',-3) AND '" & DateSql & "' ) " _
                    & " AS Criteria2, " _
                    & " CASE WHEN  abs(" & GetIsNullForSQL() & "(t.ClearBalance,0)) > abs(" & GetIsNullForSQL() & "(t.totallimit,0))     then 1 else 0 END AS Criteria4  " _
                    & ",CASE WHEN  Abs(" & GetIsNullForSQL() & "((Select Min(abs(ClosingBalance)) From Balances Where AcNo = t.AcNo And TrnDate BETWEEN add_months('" & DateSql & "',-3) AND '" & DateSql & "' ),t.ClearBalance)) > Abs(" & GetIsNullForSQL() & "(t.totallimit,0)) THEN 1 ELSE 0 END  AS Criteria3  " _
                    & ",(SELECT " & GetIsNullForSQL() & "(SUM(Amount),0) FROM InterestMaster im WHERE im.AcNo=t.AcNo AND im.IntNature=1 AND im.IntApplyDate BETWEEN  add_months('" & DateSql & "',-3) AND '" & DateSql & "' AND im.LastDtRec IS NULL)  AS CrAmtReqd  " _
                    & ",(SELECT " & GetIsNullForSQL() & "(SUM(Amount),0) - " & GetIsNullForSQL() & "(sum(AmountRec),0) FROM InterestMaster im WHERE im.AcNo=t.AcNo AND im.IntNature=1)  AS NewCrAmtReqd " _
                    & " FROM " & mTmp_AcMaster & " t , (SELECT Acno, " & GetIsNullForSQL() & "(SUM(Amount),0) as interest FROM InterestMaster im WHERE im.IntNature=1 AND im.IntApplyDate BETWEEN  Add_Months('" & DateSql & "',-3) AND '" & DateSql & "' group by acno) im where t.acno = im.acno(+)) a where Criteria4 + Criteria3 + Criteria2 + Criteria1 <> 0 order by Acno"
                Else
                    ' On SQL Server the work tables are session temporary tables with fixed names,
                    ' so no drop-before-create is done. mTableDate receives the filtered result,
                    ' because this path stores the result instead of leaving a query to open.
                    mTmp_AcMaster = "#tmpNPAOverDraft"
                    strtrnMonthly = "#trnMonthly"
                    mTableDate = "#OverDueNPAList"
                    strSQL = " SELECT a.AcNo, a.Name AS AcName,b.ClearBalance," & GetIsNullForSQL() & "(Ac.Health,0) as Health ," & _
                                 GetIsNullForSQL() & "(a.Status,0) as status, " _
                                & " (SELECT " & GetIsNullForSQL() & "(SUM(l.DrawingPower),0) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS TotalLimit ," _
                                & " (SELECT MIN(RenewalDate) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS RenewalDate  " _
                                & " INTO " & mTmp_AcMaster & " FROM Accounts a,AccountMaster b,Accountcodes Ac WHERE a.BaseType=4 AND a.AcNo=b.AcNo AND a.Status <> 9 AND a.BranchCode=" & mbranchcode _
                                & " AND a.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & " AND a.AcType BETWEEN " & pFromAcType & " AND " & pToAcType _
                                & " AND b.NPACode > 1  AND a.AcNo IN " _
                                & "(SELECT DISTINCT AcNo FROM LimitAccount l WHERE " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) and Ac.acno =a.acno and Ac.branchCode = a.BranchCode "
                    ' The AcNo index is built in the same batch, so the later joins on AcNo read
                    ' an indexed table.
                    strSQL = strSQL & "; CREATE NONCLUSTERED INDEX [ix_" & mTmp_AcMaster & "] ON " & mTmp_AcMaster & " ([ACNO] ASC) "
                    ExecuteQuery(strSQL, False, 180)

                    ' Builds the same transaction set as the Oracle path, using DATEADD for the
                    ' six-month start.
                    strSQL = " SELECT m.AcNo,m.TrnDate INTO " & strtrnMonthly & " FROM MonthlyTransactions m," & mTmp_AcMaster & " t " _
                  & " WHERE m.BranchCode=" & mbranchcode & " AND m.AcNo=t.AcNo AND m.Status=0 AND m.Authorised=1 AND m.CrDr <= 3" _
                  & " AND m.TrnDate >= DATEADD(m,-6,'" & DateSql & "') And m.trndate <> '" & DateSql & "' "
                    strSQL = strSQL & " union all SELECT m.AcNo,m.TrnDate FROM DailyTransactions m," & mTmp_AcMaster & " t " _
                            & " WHERE m.BranchCode=" & mbranchcode & " AND m.AcNo=t.AcNo AND m.Status=0 AND m.Authorised=1 AND m.CrDr <= 3 "
                    ' The (AcNo, TrnDate) index matches CR2's per-account count over a date
                    ' window.
                    strSQL = strSQL & "; CREATE NONCLUSTERED INDEX [ix_" & strtrnMonthly & "] ON " & strtrnMonthly & " ([ACNO] ASC,[TrnDate] ASC) "
                    ExecuteQuery(strSQL, False, 180)


                    ' These CTEs aggregate per account what the Oracle query computes in
                    ' correlated subqueries. CR2 counts the staged transactions in the three-month
                    ' window. CR3 takes the smallest absolute closing balance in that window over
                    ' all Balances rows, and the join below keeps only the staged accounts.
                    strSQL = " with CR2(cnt,acno) as (SELECT COUNT(acno) cnt,acno FROM " & strtrnMonthly & " m" _
                            & " WHERE m.TrnDate BETWEEN  DATEADD(m,-3,'" & DateSql & "') AND '" & DateSql & "' group by acno), " _
                            & " CR3(clgBalance,Acno) as (Select Min(abs(ClosingBalance)) clgBalance,acno From Balances Where TrnDate BETWEEN DATEADD(m,-3,'" & DateSql & "') AND '" & DateSql & "' group by acno), "

                    ' NewCrAmt and CrAmt mirror NewCrAmtReqd and CrAmtReqd. Because they are
                    ' outer-joined, an account with no interest rows gets null here, whereas the
                    ' Oracle subqueries return 0 for it.
                    strSQL = strSQL & " NewCrAmt(Amt,Acno) as (SELECT isnull(SUM(Amount),0) - isnull(sum(AmountRec),0) amt,acno FROM InterestMaster im WHERE im.IntNature=1 group by acno), " _
                    & " CrAmt(Amt,Acno) as (SELECT isnull(SUM(Amount),0) amt,acno FROM InterestMaster im WHERE im.IntNature=1 AND im.IntApplyDate BETWEEN  DATEADD(m,-3,'" & DateSql & "') AND '" & DateSql & "' AND im.LastDtRec IS NULL  group by acno) "


                    ' Criteria2 is 1 when CR2 has no row for the account. Criteria3 falls back to
                    ' the clear balance when CR3 has no row. The filtered rows are written into
                    ' mTableDate.
                    strSQL = strSQL & " Select * into " & mTableDate & " from ( SELECT t.AcNo,t.AcName,t.ClearBalance,t.TotalLimit,t.RenewalDate,t.Health,t.status,  im.interest AS IntDr  " _
                    & "," & vbTab & "CASE WHEN t.RenewalDate <= DATEADD(m,-3,'" & DateSql & "') THEN 1 ELSE 0 END  AS Criteria1, " _
                    & " CASE WHEN isnull(CR2.cnt,0)=0 THEN 1 ELSE 0 END AS Criteria2, " _
                    & "  CASE WHEN  abs(isnull(t.ClearBalance,0)) > abs(isnull(t.totallimit,0))     then 1 else 0 END AS Criteria4  " _
                    & ",CASE WHEN  Abs(isnull((CR3.clgBalance),t.ClearBalance)) > Abs(isnull(t.totallimit,0)) THEN 1 ELSE 0 END AS Criteria3  " _
                    & " , CA.Amt CrAmtReqd,NCA.amt AS NewCrAmtReqd  " _
                    & " FROM " & mTmp_AcMaster & " t " _
                    & " left outer join (SELECT Acno, isnull(SUM(Amount),0) as interest FROM InterestMaster im WHERE im.IntNature=1 AND im.IntApplyDate BETWEEN  DATEADD(m,-3,'" & DateSql & "') AND '" & DateSql & "' group by acno) im on im.acno = t.acno " _
                    & " left outer join CrAmt CA on CA.AcNo=t.AcNo " _
                    & " left outer join NewCrAmt NCA on NCA.AcNo=t.AcNo " _
                    & " left outer join CR2 on CR2.ACno = t.acno " _
                    & " left outer join CR3 on CR3.ACno = t.acno " _
                    & " ) a where Criteria4 + Criteria3 + Criteria2 + Criteria1 <> 0 order by Acno"
                    ExecuteQuery(strSQL, False, 180)
                    ' The report reads the stored result back from the temporary table.
                    strSQL = "select * from " & mTableDate
                End If
            End If

            AddToLog("GetInformationOfAdvanceOverDraftReport", strSQL)
            ' On Oracle, strSQL still holds the criteria query, so that query runs here for the
            ' first time; on SQL Server this reads #OverDueNPAList.
            rsCust = OpenDataTable(strSQL, "", True)
            ' An empty result leaves blnData False and returns Nothing, and the Finally block
            ' still drops the work tables.
            If rsCust.Rows.Count = 0 Then
                blnData = False
                GetListOfAdvanceNPAOverDraftReport = Nothing
                Exit Function
            End If
            ' The result table is bound to the template's first database table; the text objects
            ' below are then set by name.
            GetReport.m_Report.Database.Tables(0).SetDataSource(rsCust)
            ' The title carries the working date formatted as dd/MM/yyyy.
            CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "List Of NPA - Overdraft A/Cs As On Date " & mworkingdate.ToString("dd/MM/yyyy")
            CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return GetReport.m_Report

        Catch ex As Exception
            ' Every failure is wrapped through LANVOVEXError and rethrown, so the caller never
            ' receives a partial report.
            Throw LANVOVEXError(ex, "GetListOfAdvanceNPAOverDraftReport", g_modName, True)

        Finally

            ' The Finally block runs on success, on an empty result and on error alike. On Oracle
            ' mTableDate stays empty, so only the two staged tables are dropped there.
            If mTmp_AcMaster.Trim.Length <> 0 Then
                DropTableExist(mTmp_AcMaster, True)
            End If
            If strtrnMonthly.Trim.Length <> 0 Then
                DropTableExist(strtrnMonthly, True)
            End If
            If mTableDate.Trim.Length <> 0 Then
                DropTableExist(mTableDate, True)
            End If
        End Try

    End Function

    Public Function GetListAcAboveOneLac(ByRef blnData As Boolean, ByVal mAmount As Decimal, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mvarStDate As Date = Nothing, Optional ByVal mvarEnDate As Date = Nothing, Optional ByVal RepSubTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returns the report of accounts opened between mvarStDate and mvarEnDate whose earliest
        ' entry is a credit on the opening day of at least mAmount. rsCust starts as an empty
        ' table, so if the template fails to load, the row check below returns Nothing.
        Dim rsCust As New DataTable
        Dim strSQL As String
        Dim mTrnTable As String
        Dim GetReport As New clsCallReport
        mTrnTable = String.Empty
        Dim dtMaxStr As String = ""
        Dim gTmpTable As String = ""
        Try
            ' Chooses the transaction source. With a working date of 15 May: a range of 15 May to
            ' 15 May uses DailyTransactions; 1 April to 30 April uses the April table from
            ' GetTrnMonthTableName; 1 May to 15 May, or any range that crosses months, uses
            ' MonthlyTransactions, which the paths below pair with DailyTransactions.
            If (mvarStDate = mworkingdate) And (mvarEnDate = mworkingdate) Then
                mTrnTable = "DailyTransactions"
            ElseIf ((Month(mvarStDate) = Month(mvarEnDate)) And (Year(mvarStDate) = Year(mvarEnDate)) And (mvarStDate <> mworkingdate) And (mvarEnDate <> mworkingdate)) Then
                mTrnTable = GetTrnMonthTableName(mvarStDate, True)
            Else
                mTrnTable = "MonthlyTransactions"
            End If
            ' Report 10169 comes from the embedded template, and the query is built and opened
            ' only when that load succeeds.
            If GetReport.GetReport(10169, RptFileTypeEnum.Embedded, True) = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    If mTrnTable = "MonthlyTransactions" Then
                        Dim strTmpSQL As String = ""
                        ' A real Oracle table, named from the time, a random number and the
                        ' terminal, which the Finally block drops.
                        gTmpTable = "tmpMonthTrns" & Now.ToString("hhmmss") & (Int(Rnd() * 1000)) & terminalid

                        ' Copies only authorised, live credit rows (crdr 1, status 0, type below
                        ' 26) in the range. The minimum EntryTime per account below is therefore
                        ' the earliest such credit.
                        strTmpSQL = "create table " & gTmpTable & " as select acno,amount,trndate,EntryTime,crdr,authorised,status,type from MonthlyTransactions " _
            & " where crdr=1 and  authorised=1   and nvl(status,0)=0 and type<26  " _
            & " and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' "
                        Call ExecuteQuery(strTmpSQL, True, 180)
                        ' Keeps, for each account, the row at its earliest EntryTime. In the
                        ' DailyTransactions half the minimum is taken over all of the account's
                        ' daily entries, so an account whose first daily entry is not a qualifying
                        ' credit adds no daily row. Date is quoted because it is an Oracle
                        ' reserved word.
                        dtMaxStr = "  (  select  q.acno as acno,  q.amount as amount," _
                                & "  q.trndate as ""Date"" " _
                                & " from  " _
                                & gTmpTable & "  q  where q.EntryTime = " _
                                & "(SElect Min(p.EntryTime) from " _
                                & gTmpTable & " p   where   q.acno = p.acno  ) " _
                                & " and q.crdr=1 and  q.authorised=1   and nvl(q.status,0)=0 and q.type<26  " _
                                & " and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                & " Union all" _
                                & "  select  q.acno as acno,  q.amount as amount," _
                                & "  q.trndate as ""Date"" " _
                                & " from  DailyTransactions  q " _
                                & " where q.EntryTime = " _
                                & "(SElect Min(p.EntryTime) from DailyTransactions p   where   q.acno = p.acno  ) " _
                                & " and q.crdr=1 and  q.authorised=1   and nvl(q.status,0)=0 and q.type<26  " _
                                & " and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' ) dr"
                    Else
                        ' For a single daily or monthly table the minimum-EntryTime subquery is
                        ' unfiltered, so the same earliest-entry rule as the daily half applies.
                        dtMaxStr = "  (  select  q.acno as acno,  q.amount as amount," _
                                & "  q.trndate as ""Date"" " _
                                & " from  " _
                                & mTrnTable & "  q  where q.EntryTime = " _
                                & "(SElect Min(p.EntryTime) from " _
                                & mTrnTable & " p   where   q.acno = p.acno  )  and q.crdr=1 and  q.authorised=1   and nvl(q.status,0)=0 and q.type<26   and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' )  dr"
                    End If
                    ' Keeps accounts of base types 2, 3 and 4 whose opening date lies in the range
                    ' and equals that earliest entry's date, with an amount of at least mAmount.
                    ' With mAmount 100000, an account opened 3 April with a first credit of 150000
                    ' that day is listed. A first credit of 80000, or one made 4 April, is
                    ' excluded.
                    strSQL = "select ac.acno,dr.amount,dr.""Date"", ac.Name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPin " _
                                    & " from Accounts Ac, Customer C, " _
                                    & dtMaxStr _
                                    & "  where  ac.basetype in (2,3,4) and dr.acno=ac.acno and ac.customernumber =c.Code and dr.""Date""=ac.OpeningDate" _
                                    & " and dr.amount >= " & mAmount & " and ac.OpeningDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'" _
                                    & " order by  ac.OpeningDate,ac.Acno "
                Else
                    ' The SQL Server counterpart uses a # temporary table filled by SELECT INTO,
                    ' isnull in place of nvl, and Date unquoted.
                    If mTrnTable = "MonthlyTransactions" Then
                        Dim strTmpSQL As String = ""
                        gTmpTable = "#tmpMonthTrns" & Now.ToString("hhmmss") & (Int(Rnd() * 1000)) & terminalid
                        strTmpSQL = "select acno,amount,trndate,EntryTime,crdr,authorised,status,type into " & gTmpTable & " from MonthlyTransactions " _
                        & " where crdr=1 and  authorised=1   and isnull(status,0)=0 and type<26  " _
                        & " and trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' "
                        Call ExecuteQuery(strTmpSQL, False, 180)
                        dtMaxStr = "  (  select  q.acno as acno,  q.amount as amount," _
                                & "  q.trndate as Date " _
                                & " from  " _
                                & gTmpTable & " q  where q.EntryTime = " _
                                & "(SElect Min(p.EntryTime) from " _
                                & gTmpTable & " p   where   q.acno = p.acno  ) " _
                                & " and q.crdr=1 and  q.authorised=1   and isnull (q.status,0)=0 and q.type<26  " _
                                & " and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                & " Union all" _
                                & "  select  q.acno as acno,  q.amount as amount," _
                                & "  q.trndate as Date " _
                                & " from  DailyTransactions  q " _
                                & " where q.EntryTime = " _
                                & "(SElect Min(p.EntryTime) from DailyTransactions p   where   q.acno = p.acno  ) " _
                                & " and q.crdr=1 and  q.authorised=1   and isnull (q.status,0)=0 and q.type<26  " _
                                & " and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' )as dr"
                    Else

                        ' The single-table case, with the same earliest-entry rule as the Oracle
                        ' branch.
                        dtMaxStr = "  (  select  q.acno as acno,  q.amount as amount," _
                       & "  q.trndate as Date " _
                       & " from  " _
                       & mTrnTable & "  q  where q.EntryTime = " _
                       & "(SElect Min(p.EntryTime) from " _
                       & mTrnTable & " p   where   q.acno = p.acno  )  and q.crdr=1 and  q.authorised=1   and isnull (q.status,0)=0 and q.type<26   and q.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and  '" & GetDateStringForSQL(mvarEnDate, False) & "' )as dr"
                    End If

                    ' Applies the same opening-date, amount and base-type filter as the Oracle
                    ' query, with the same ordering by opening date and then account.
                    strSQL = "select ac.acno,dr.amount,dr.Date, ac.Name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPin " _
                                                    & " from Accounts Ac, Customer C, " _
                                                    & dtMaxStr _
                                                    & "  where  ac.basetype in (2,3,4) and dr.acno=ac.acno and ac.customernumber =c.Code and dr.Date=ac.OpeningDate" _
                                                    & " and dr.amount >= " & mAmount & " and ac.OpeningDate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'" _
                                                    & " order by  ac.OpeningDate,ac.Acno "
                End If
                ' Opened only when the template loaded; otherwise rsCust stays the empty table
                ' created above.
                rsCust = OpenDataTable(strSQL, "", True)
            End If
            AddToLog("GetListAcAboveOneLac", strSQL)

            ' No rows, including the case where the template failed to load, gives blnData False
            ' and Nothing.
            If rsCust.Rows.Count = 0 Then
                blnData = False
                GetListAcAboveOneLac = Nothing
                Exit Function
            End If

            ' Sets the branch header and the user / terminal text on the template's page header.
            CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            ' The subtitle object is set separately, and any failure while setting it is ignored,
            ' so the rest of the report is still returned.
            Try
                CType(GetReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepSubTitle
            Catch ex As Exception
                'Do Nothing
            End Try

            ' The data source is bound after the header text, and the order does not matter for
            ' the result.
            GetReport.m_Report.Database.Tables(0).SetDataSource(rsCust)

            blnData = True
            GetListAcAboveOneLac = GetReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAcAboveOneLac", g_modName, True)
        Finally
            ' On SQL Server the Finally block calls cnClose; on Oracle it drops gTmpTable, the one
            ' real table this method can create.
            Select Case DBType
                Case DataBaseTypeEnum.SQLSERVER
                    cnClose()
                Case DataBaseTypeEnum.Oracle
                    DropTableExist(gTmpTable, True)
            End Select
        End Try
    End Function

End Class
