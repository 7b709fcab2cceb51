' Builds a Crystal Reports document that classifies loan and overdraft accounts by how many
' calendar years have passed since an anchor date, with an amount and an account count for each of
' six year bands. The public method first writes one row per qualifying account into a scratch
' table named after the terminal. SQL Server does this with a single SELECT INTO a session
' temporary table; Oracle uses CREATE TABLE from an empty select followed by a matching INSERT. It
' then reads back only the rows whose band total passes a filter and whose Overduedate is before
' the report date, and binds them to one of two templates whose captions and sections it sets. The
' private helper builds the quoted IN-list text that both dialects splice in for the account
' types.
Option Strict Off
Option Explicit On

Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsSociety
    Inherits clsCommon

#Region "Common-Procedures"

    ''' <summary>
    ''' Returns the bound report, or Nothing when the filtered table is empty or the template cannot
    ''' be loaded. blnData is assigned only on the success path, where it becomes True, and
    ''' otherwise keeps whatever value the caller passed. mForDate is the cutoff for every year
    ''' difference and for the Overduedate filter. mAcType is a comma-separated list of type
    ''' alphacodes, mSummary selects the template and its title, mSlab supplies the band caption
    ''' numbers, and mWithoutAccess selects which band totals are kept.
    ''' </summary>
    Public Function DCBLoanYearWiseODReport(ByRef blnData As Boolean, ByVal mForDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mSummary As Boolean, ByVal mSlab() As Integer, ByVal mWithoutAccess As Boolean) As ReportDocument
        Dim sSQL As String
        ' Starts as an empty table and is replaced by the filtered result inside the Try, so it
        ' never holds rows from the unfiltered scratch table.
        Dim dtFullTable As DataTable
        Dim blnDataAvailable As Boolean
        Dim sTableName As String
        ' The numeric id passed to GetReport loads a template, which is then reached through
        ' m_Report. That same report object is the one this method returns on success.
        Dim mCallReport As New clsCallReport
        ' Built once and placed between single quotes inside both dialects' IN clause, so the
        ' helper returns the inner text without the outermost quotes. For example, LN,OD becomes
        ' LN','OD, and the SQL then reads in ('LN','OD').
        Dim sAcTypeList As String = GetAcTypeListForSQL(mAcType)
        dtFullTable = New DataTable
        ' Oracle gets a plain table named MS plus the terminal id. SQL Server gets #MS plus the
        ' terminal id, which is a local temporary table belonging to the connection that creates
        ' it. Because the name carries mTerminalId, runs under different terminal ids use
        ' different tables.
        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
            sTableName = "MS" & mTerminalId
        Else
            sTableName = "#MS" & mTerminalId
        End If

        ' Runs before either create path because SELECT INTO and CREATE TABLE both raise an error
        ' when a table with that name already exists, such as one left by an earlier run on the
        ' same terminal.
        DeleteDummyTable(sTableName)
        ' In the SQL Server text, datediff(yy, x, y) counts calendar-year boundaries crossed, so
        ' it compares years only. An anchor in December and a report date in the following January
        ' give 1. The loan bands move firstinstdate forward by Paidinstalment whole years with
        ' dateadd(yy), while Overduedate moves it forward by Paidinstalment months with
        ' dateadd(mm).
        If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
            ' A single statement creates and fills the temporary table through SELECT ... INTO,
            ' and it only runs later inside the Try. It covers every account not in status 9 whose
            ' type alphacode is in the list. loandetails is left-outer-joined, so accounts without
            ' a loan row still appear with null c columns. The computed columns, bands and filters
            ' match the Oracle CREATE and INSERT text below, which spells them out part by part.
            ' Any change here therefore has to be repeated in both Oracle copies.
            sSQL = "select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname, " & _
                   "overdue=case when b.basetype=5 " & _
                   " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end, " & _
                   "c.firstinstdate, " & _
                   "'" & GetDateStringForSQL(mForDate, False) & "' as WrDate, " & _
                   "Overduedate =case when b.basetype=5 then (select DateAdd(mm,  (Paidinstalment), firstinstdate) from Loandetails where acno=c.acno and " & _
                   "Dueinstalment>Paidinstalment and  firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount " & _
                   " where " & GetIsNullForSQL() & "(status,0)<>9 and acno=a.acno) end, " & _
                   " first=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment)," & _
                   "c.firstinstdate))) <= 1 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "'," & _
                   "dateadd(yy,( C.Paidinstalment),c.firstinstdate)))<>0  then ((recprinciple +  reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end else  " & GetIsNullForSQL() & "((select (sum(clearbalance)) " & _
                   " from accountmaster where acno=a.acno  and acno in (select acno from limitaccount where acno =a.acno  and datediff(" & _
                   "  yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=1 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end,  " & _
                   "NoOfAcfirst=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))" & _
                   " <= 1  then (select count(*) from LoanDetails where acno=c.acno)  else  0 end else (select count(*) from accounts where acno=a.acno " & _
                   " and acno in (select acno from limitaccount where  acno=a.acno  and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=1 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  end,  " & _
                   "second=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) <= 2 " & _
                   "and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > 1 then ((recprinciple+  reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else " & _
                   " 0 end else  " & GetIsNullForSQL() & "((select (sum(clearbalance))  from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in " & _
                   "(select acno from limitaccount where acno =a.acno and  " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>1 " & _
                   "and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=2 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end,   " & _
                   "NoOfAcsecond=Case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',  dateadd(yy,( C.Paidinstalment)," & _
                   "c.firstinstdate))) <= 2 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) > 1 " & _
                   "then (select count(*) from LoanDetails where acno=c.acno) else   0 end else (select count(*) from accounts where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  " & _
                   "and acno in (select acno from limitaccount  where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>1 " & _
                   "and datediff  (yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=2 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  end," & _
                   " Third=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,(  C.Paidinstalment),c.firstinstdate)))  <= 3 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "'," & _
                   "dateadd(yy,(  C.Paidinstalment),c.firstinstdate)))  > 2 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest ))" & _
                   " else  0 end else " & GetIsNullForSQL() & "((select (sum(clearbalance)) from accountmaster where acno=a.acno and " & GetIsNullForSQL() & _
                   "(status,0)<>9  and acno in (select  distinct acno from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>2 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=3 " & _
                   "and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end,  NoOfAcThird=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  <= 3" & _
                   " and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > 2 then (select count(*)" & _
                   " from LoanDetails where acno=c.acno) else  0 end else (select count(*) from accounts where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and " & _
                   "acno in (select distinct acno from  limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')  >2 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=3 and " & _
                   "Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end,  Fourth=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "', dateadd" & _
                   " (yy,( C.Paidinstalment),c.firstinstdate))) <= 4 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,  ( C.Paidinstalment),c.firstinstdate)))  > 3 then ((recprinciple+" & _
                   "reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  else 0 end else  " & GetIsNullForSQL() & "((select (sum(clearbalance)) from accountmaster " & _
                   "where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select  distinct acno from limitaccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and " & _
                   "datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>3 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=4 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end,  NoOfAcFourth=case when b.basetype=5 then " & _
                   " case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy, (C.Paidinstalment),c.firstinstdate))) <= 4 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment)," & _
                   " c.firstinstdate)))  > 3 then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where  acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in " & _
                   "(select distinct acno from limitaccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>3 and " & _
                   "datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=4 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end,  five=case when b.basetype=5 then  case when" & _
                   " abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  <= 5 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,(  C.Paidinstalment),c.firstinstdate))) > 4 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end   else " & GetIsNullForSQL() & _
                   "((select (sum(clearbalance)) from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select distinct acno from  limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>4 and datediff" & _
                   " (yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=5 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end,   NoOfAcfive=case when b.basetype=5 then case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,(C.Paidinstalment) ,c.firstinstdate)))" & _
                   " <= 5 and abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > 4 then (select count(*) from LoanDetails where acno=c.acno) else  0 end  else (select count(*) from accounts where acno=a.acno and  " & GetIsNullForSQL() & "(status,0)<>9  and acno in " & _
                   "(select distinct acno from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>4 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')<=5 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end," & _
                   "  Six=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > 5 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  else 0 end else " & GetIsNullForSQL() & _
                   "((select (sum(clearbalance)) from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select distinct acno  from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>5 and Renewaldate  <'" & GetDateStringForSQL(mForDate, False) & "')),0) end,  " & _
                   "NoOfAcSix=case when b.basetype=5 then  case when abs(datediff(yy,'" & GetDateStringForSQL(mForDate, False) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > 5 then (select count(*) from LoanDetails where  acno=c.acno) else  0 end else (select count(*) " & _
                   "from accounts where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select distinct acno from  limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & GetDateStringForSQL(mForDate, False) & "')>5 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end,  b.basetype " & _
                   "into " & sTableName & " from accounttype b,accounts a left outer join loandetails c on a.acno = c.acno  Where a.AcType = b.code  and " & GetIsNullForSQL() & "(a.status,0)<>9 and b.alphacode in ('" & sAcTypeList & "') "
        ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
            ' Oracle has no SELECT INTO for new tables, so the table is created from the full
            ' select with a false predicate (1 = 2 at the end). This copies the column names and
            ' types without any rows. The INSERT built later repeats the select without that
            ' predicate to fill the table, and because it lists no target columns, both selects
            ' must keep the same columns in the same order.
            sSQL = " CREATE TABLE " & sTableName & " AS  select  "
            ' Both dialects produce the same column names, and the same two templates are bound to
            ' whichever table was built.
            sSQL = sSQL & "a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname,  "
            sSQL = sSQL & "case when b.basetype=5  "
            ' For basetype 5 rows, overdue is the three due columns minus the three received
            ' columns from the joined loandetails row; every other row gets the constant 1.
            ' Example: due 10000 + 500 + 1500 = 12000 and received 8000 + 500 + 1000 = 9500 give
            ' overdue 2500.
            sSQL = sSQL & " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end AS overdue,  "
            ' WrDate places mForDate into every row as the same date string used in all the
            ' literals of this query.
            sSQL = sSQL & " c.firstinstdate,'" & GetDateStringForSQL(mForDate, False) & "' as WrDate, "
            sSQL = sSQL & " case when b.basetype=5 then (select  "
            ' For loan rows, Overduedate is firstinstdate moved forward by Paidinstalment months.
            ' It is found only when instalments remain (Dueinstalment > Paidinstalment) and the
            ' first instalment fell before mForDate; otherwise the subquery yields null. Example:
            ' with 7 instalments paid, Overduedate is seven months after the first instalment
            ' date.
            sSQL = sSQL & " ADD_MONTHS( firstinstdate,Paidinstalment) from Loandetails where acno=c.acno and Dueinstalment>Paidinstalment and  "
            sSQL = sSQL & " firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount  "
            ' Non-loan rows take the latest Renewaldate among their limitaccount rows not in
            ' status 9, and an account with none gets null. A null Overduedate later fails the
            ' Overduedate < mForDate filter, because a comparison with null is never true, so such
            ' rows never reach the report.
            sSQL = sSQL & " where  NVL (status,0)<>9 and acno=a.acno) end AS Overduedate , "
            sSQL = sSQL & " case when b.basetype=5 then  case when  "
            ' The loan band key is d, the absolute difference between the year of mForDate and the
            ' year of firstinstdate moved forward by Paidinstalment*12 months. TO_CHAR with YYYY
            ' gives year text that the subtraction turns into numbers, so only calendar years
            ' count. Example: an anchor three years before the report year gives d = 3, which
            ' lands in Third (2 < d <= 3). When the c columns are null, d is null, every band test
            ' fails and each loan band falls to 0.
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 1 and  "
            sSQL = sSQL & "abs(CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)- "
            ' The amount in the first band also requires d <> 0. A loan whose anchor is in the
            ' same calendar year as mForDate therefore adds to no amount band, and its band total
            ' stays 0.
            sSQL = sSQL & "CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))   <>0  then ((recprinciple +  "
            ' Continuing the earlier figures, the in-band value is 9500 - 12000 = -2500. Since a
            ' whole-number d of 1 or more satisfies exactly one of the six loan band tests, the
            ' row's band total is either -2500 or 0.
            sSQL = sSQL & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end else   NVL ((select (sum(clearbalance))  "
            sSQL = sSQL & " from accountmaster where acno=a.acno  and acno in (select acno from limitaccount where acno =a.acno  and  "
            ' For non-loan rows, the first band sums clearbalance from accountmaster if the
            ' account has a limitaccount row renewed before mForDate whose renewal year is at most
            ' one below the report year. NVL turns a missing sum into 0. Because Renewaldate must
            ' come before mForDate, this year difference cannot be negative, which is why these
            ' tests have no abs.
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=1 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS first,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            ' Each count column follows its amount band. A loan row counts its loandetails rows
            ' when d is in the band. A non-loan row counts itself from accounts (1 or 0) when a
            ' qualifying limit row exists.
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 1  then (select count(*) from LoanDetails where acno=c.acno)  "
            sSQL = sSQL & " else  0 end else (select count(*) from accounts where acno=a.acno  and acno in (select acno from limitaccount where  "
            sSQL = sSQL & " acno=a.acno  and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=1  "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  end AS NoOfAcfirst,   "
            ' Bands first to Six use received minus due, the opposite order from overdue. This
            ' sign decides which rows pass the < 0 filter applied when
            ' mWithoutAccess is False.
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            ' Second covers 1 < d <= 2 for loans. Because of abs, an anchor two years after the
            ' report year also gives d = 2 and lands here. Example: report year minus anchor year
            ' = 2 fails the first band (2 > 1) and passes this one, so only second carries the
            ' received-minus-due value.
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 2 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 1 then ((recprinciple+  "
            sSQL = sSQL & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end else   NVL ((select (sum(clearbalance))  "
            sSQL = sSQL & " from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount where acno =a.acno and  "
            ' From this band on, the non-loan subqueries also require both the accountmaster rows
            ' and the limitaccount rows to have a status other than 9 (null counts as 0 through
            ' NVL). The test here keeps limit rows renewed exactly two calendar years before the
            ' report year.
            sSQL = sSQL & "  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>1 and  "
            sSQL = sSQL & "  CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=2 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS second,   "
            sSQL = sSQL & "Case when b.basetype=5 then  case when  "
            ' For loans the count is the number of loandetails rows for the account, not a fixed
            ' 1. The bounds 1 < d <= 2 match the second amount band, so amount and count always
            ' agree on which band a loan falls in.
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 2 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))   > 1 then (select count(*) from LoanDetails where acno=c.acno) else   "
            ' For non-loan rows this count is 1 when the account's own row and at least one
            ' matching limit row both have a status other than 9, and 0 otherwise. The outer
            ' select reads accounts by the row's own acno.
            sSQL = sSQL & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount  "
            sSQL = sSQL & " where acno =a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " (CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) ) > 1 "
            sSQL = sSQL & " AND (CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) ) <= 2 "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  "
            sSQL = sSQL & " end AS NoOfAcsecond, "
            sSQL = sSQL & " case when b.basetype=5 then  case when  "
            ' Third to five repeat the same pattern, each moved up by one year: Third is 2 < d <=
            ' 3, Fourth is 3 < d <= 4 and five is 4 < d <= 5. Each lower bound equals the previous
            ' upper bound, so no whole-year value falls into two bands or into none.
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 3 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 2 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest "
            sSQL = sSQL & " )) else  0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  "
            sSQL = sSQL & " distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  "
            ' A limit account whose renewal year is three below the report year passes > 2 and <=
            ' 3 here. Its clearbalance sum goes into Third, and every other non-loan band for that
            ' account stays 0.
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>2 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=3  "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Third,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            ' NoOfAcThird uses exactly the bounds of Third, so the count and the amount for a loan
            ' always agree on the band.
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 3 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 2 then (select count(*) from LoanDetails where acno=c.acno) else  "
            sSQL = sSQL & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  "
            sSQL = sSQL & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)  "
            sSQL = sSQL & " >2 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=3 and  "
            sSQL = sSQL & " Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcThird,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            ' Fourth takes d = 4 for loans. With the earlier figures, a loan anchored four years
            ' before the report year shows -2500 here and 0 in every other band.
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 4 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 3 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  "
            sSQL = sSQL & " else 0 end else   NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  "
            sSQL = sSQL & " distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  "
            ' For limit accounts the Fourth test is a renewal year difference of exactly 4, with
            ' the renewal still before mForDate.
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>3 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=4 and Renewaldate< "
            sSQL = sSQL & " '" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Fourth,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 4 and  "
            ' Loan and non-loan counts for Fourth follow the same two bounds as the Fourth amount.
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 3 then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where  "
            sSQL = sSQL & " acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>3 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=4 and Renewaldate< "
            sSQL = sSQL & " '" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcFourth,   "
            ' The closing alias is written without AS ("end five"). Oracle accepts this form, so
            ' the column is named five, and the later filter reads it by that name.
            sSQL = sSQL & "case when b.basetype=5 then  case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     <= 5 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 4 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end   "
            sSQL = sSQL & " else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  "
            sSQL = sSQL & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>4 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=5 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end five,   "
            sSQL = sSQL & "case when b.basetype=5 then case when  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 5 and  "
            ' NoOfAcfive counts for d = 5 and for a limit renewal year difference of exactly 5.
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 4 then (select count(*) from LoanDetails where acno=c.acno) else  0 end  else (select count(*) from accounts where acno=a.acno and  "
            sSQL = sSQL & "  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & "  CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>4 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=5 and Renewaldate< "
            sSQL = sSQL & "  '" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcfive,   "
            sSQL = sSQL & "case when b.basetype=5 then  case  "
            ' Six has no upper bound. Any loan d above 5 and any limit renewal year difference
            ' above 5 land here, so very old anchors all collect in this last band.
            sSQL = sSQL & "when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))  > 5 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  "
            sSQL = sSQL & " else 0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno  "
            sSQL = sSQL & " from limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>5 and Renewaldate  "
            sSQL = sSQL & " <'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Six,   "
            sSQL = sSQL & "case  "
            sSQL = sSQL & " when b.basetype=5 then   "
            sSQL = sSQL & "    case  "
            ' The Six loan count uses the same open upper end as the Six amount.
            sSQL = sSQL & "        when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))  > 5 "
            sSQL = sSQL & "        then (select count(*) from LoanDetails where  acno=c.acno)  "
            sSQL = sSQL & "        else  0 end  "
            sSQL = sSQL & " else  "
            ' For non-loan rows this is 1 when the account and at least one limit row have a
            ' status other than 9 and the renewal was more than five calendar years before the
            ' report year. Otherwise it is 0.
            sSQL = sSQL & "    (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in  "
            sSQL = sSQL & "    (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9  "
            sSQL = sSQL & "    and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) > 5  "
            ' basetype is written into the table as its own column, so the loan/non-loan split is
            ' still available when only the scratch table is read.
            sSQL = sSQL & "    and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcSix,  b.basetype  "
            ' (+) on c marks loandetails as the optional side of an outer join. Accounts with no
            ' loandetails row still appear, and their c columns are null, which is the same effect
            ' as the left outer join in the SQL Server block.
            sSQL = sSQL & "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno= c.acno(+)  "
            ' Accounts in status 9 are excluded before any band is computed, so they appear in no
            ' band and in no count.
            sSQL = sSQL & " and  NVL (a.status,0)<>9  "
            ' Only types whose alphacode is in the quoted list take part. Because the helper
            ' doubles any embedded quotes, each name stays inside its own literal.
            sSQL = sSQL & " and b.alphacode in ('" & sAcTypeList & "')  "
            sSQL = sSQL & " and 1 = 2"
            ' The CREATE runs immediately, outside the Try. sSQL is then overwritten with the
            ' INSERT, which runs inside the Try below, just as the SQL Server statement does.
            ExecuteQuery(sSQL, True, 180)

            ' The INSERT repeats the CREATE's select column for column, without the false
            ' predicate. Any change to a band expression has to be made here, in the CREATE, and
            ' in the SQL Server text, or the three will disagree or the INSERT will no longer fit
            ' the table.
            sSQL = " INSERT INTO " & sTableName & " select  "
            sSQL = sSQL & "a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname,  "
            sSQL = sSQL & "case when b.basetype=5  "
            sSQL = sSQL & " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end AS overdue,  "
            sSQL = sSQL & " c.firstinstdate,'" & GetDateStringForSQL(mForDate, False) & "' as WrDate, "
            sSQL = sSQL & " case when b.basetype=5 then (select  "
            sSQL = sSQL & " ADD_MONTHS( firstinstdate,Paidinstalment) from Loandetails where acno=c.acno and Dueinstalment>Paidinstalment and  "
            sSQL = sSQL & " firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount  "
            sSQL = sSQL & " where  NVL (status,0)<>9 and acno=a.acno) end AS Overduedate , "
            sSQL = sSQL & " case when b.basetype=5 then  case when  "
            ' Same loan band key as in the CREATE: the year of mForDate minus the year of the
            ' anchor, taken as an absolute value.
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 1 and  "
            sSQL = sSQL & "abs(CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)- "
            sSQL = sSQL & "CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))   <>0  then ((recprinciple +  "
            sSQL = sSQL & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end else   NVL ((select (sum(clearbalance))  "
            sSQL = sSQL & " from accountmaster where acno=a.acno  and acno in (select acno from limitaccount where acno =a.acno  and  "
            ' The non-loan first band here, like its CREATE copy, has no status condition on
            ' accountmaster or limitaccount, unlike the later bands.
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=1 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS first,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 1  then (select count(*) from LoanDetails where acno=c.acno)  "
            sSQL = sSQL & " else  0 end else (select count(*) from accounts where acno=a.acno  and acno in (select acno from limitaccount where  "
            sSQL = sSQL & " acno=a.acno  and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=1  "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  end AS NoOfAcfirst,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 2 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 1 then ((recprinciple+  "
            sSQL = sSQL & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end else   NVL ((select (sum(clearbalance))  "
            sSQL = sSQL & " from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount where acno =a.acno and  "
            sSQL = sSQL & "  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>1 and  "
            ' Example for an overdraft: a limit renewed in the calendar year two below the report
            ' year, and before mForDate, puts the account's summed clearbalance in second and 1 in
            ' NoOfAcsecond.
            sSQL = sSQL & "  CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=2 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS second,   "
            sSQL = sSQL & "Case when b.basetype=5 then  case when  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 2 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))   > 1 then (select count(*) from LoanDetails where acno=c.acno) else   "
            sSQL = sSQL & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount  "
            sSQL = sSQL & " where acno =a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " (CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) ) > 1 "
            sSQL = sSQL & " AND (CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) ) <= 2 "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  "
            sSQL = sSQL & " end AS NoOfAcsecond, "
            sSQL = sSQL & " case when b.basetype=5 then  case when  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 3 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 2 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest "
            sSQL = sSQL & " )) else  0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  "
            sSQL = sSQL & " distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>2 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=3  "
            sSQL = sSQL & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Third,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 3 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 2 then (select count(*) from LoanDetails where acno=c.acno) else  "
            sSQL = sSQL & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  "
            sSQL = sSQL & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)  "
            sSQL = sSQL & " >2 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=3 and  "
            sSQL = sSQL & " Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcThird,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 4 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 3 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  "
            sSQL = sSQL & " else 0 end else   NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  "
            sSQL = sSQL & " distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>3 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=4 and Renewaldate< "
            sSQL = sSQL & " '" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Fourth,   "
            sSQL = sSQL & "case when b.basetype=5 then  case when  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 4 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     > 3 then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where  "
            sSQL = sSQL & " acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>3 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=4 and Renewaldate< "
            sSQL = sSQL & " '" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcFourth,   "
            ' The five band accepts d = 5 for loans and a renewal year difference of 5 for limits.
            sSQL = sSQL & "case when b.basetype=5 then  case when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))     <= 5 and  "
            sSQL = sSQL & "abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 4 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end   "
            sSQL = sSQL & " else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  "
            sSQL = sSQL & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>4 and  "
            sSQL = sSQL & " CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=5 and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end five,   "
            sSQL = sSQL & "case when b.basetype=5 then case when  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    <= 5 and  "
            sSQL = sSQL & " abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))    > 4 then (select count(*) from LoanDetails where acno=c.acno) else  0 end  else (select count(*) from accounts where acno=a.acno and  "
            sSQL = sSQL & "  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  "
            sSQL = sSQL & "  CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>4 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=5 and Renewaldate< "
            sSQL = sSQL & "  '" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcfive,   "
            sSQL = sSQL & "case when b.basetype=5 then  case  "
            ' Six again has no upper bound, matching the CREATE text, so the INSERT fills the same
            ' columns the CREATE defined.
            sSQL = sSQL & "when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))  > 5 then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  "
            sSQL = sSQL & " else 0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno  "
            sSQL = sSQL & " from limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT)-CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)>5 and Renewaldate  "
            sSQL = sSQL & " <'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Six,   "
            sSQL = sSQL & "case  "
            sSQL = sSQL & " when b.basetype=5 then   "
            sSQL = sSQL & "    case  "
            sSQL = sSQL & "        when abs(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY')-TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY'))  > 5 "
            sSQL = sSQL & "        then (select count(*) from LoanDetails where  acno=c.acno)  "
            sSQL = sSQL & "        else  0 end  "
            sSQL = sSQL & " else  "
            sSQL = sSQL & "    (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in  "
            sSQL = sSQL & "    (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9  "
            sSQL = sSQL & "    and CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) > 5  "
            sSQL = sSQL & "    and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')) end AS NoOfAcSix,  b.basetype  "
            ' Same joins and filters as the CREATE. A basetype 5 account with no loandetails row
            ' gets null c columns, so every loan band test is unknown and every amount and count
            ' band falls through to 0.
            sSQL = sSQL & "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno= c.acno(+)  "
            sSQL = sSQL & " and  NVL (a.status,0)<>9  "
            sSQL = sSQL & " and b.alphacode in ('" & sAcTypeList & "')  "

        End If

        ' The Oracle CREATE above ran before this Try. A failure there reaches the caller
        ' unwrapped, not through LANVOVEXError.
        Try

            ' For Oracle the statement run here is the INSERT; for SQL Server it is the SELECT
            ' INTO, which creates and fills the temporary table in one step. The two calls differ
            ' only in their second argument.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(sSQL, True, 180)
            Else
                ExecuteQuery(sSQL, False, 180)
            End If
            ' With mWithoutAccess True, any nonzero band total passes, so both a limit account
            ' with a positive clearbalance sum and a loan showing -2500 are kept. Both filters
            ' also require Overduedate before mForDate, and both return rows ordered by acno.
            If mWithoutAccess = True Then
                dtFullTable = OpenDataTable("select * from " & sTableName & " where (first+second+third+fourth+five+six)<>0 and Overduedate<'" & GetDateStringForSQL(mForDate, False) & "' order by acno ", "", True)
            Else
                ' In this mode only rows whose band total is below zero are kept. Bands first to
                ' Six compute received minus due, so an unpaid balance there is negative.
                dtFullTable = OpenDataTable("Select * from " & sTableName & " where (first+second+third+fourth+five+six)<0  and Overduedate<'" & GetDateStringForSQL(mForDate, False) & "' order by acno", "", True)
            End If
            ' An empty result returns Nothing before any template is loaded, and blnData keeps its
            ' incoming value.
            If dtFullTable.Rows.Count <= 0 Then Return Nothing
            ' mSummary False loads template 11021 and True loads 11022. GetReport's return value
            ' tells whether the load succeeded.
            If mSummary = False Then
                blnDataAvailable = mCallReport.GetReport(11021, EnumClass.RptFileTypeEnum.Rpt, True)
            Else
                blnDataAvailable = mCallReport.GetReport(11022, EnumClass.RptFileTypeEnum.Rpt, True)
            End If
            ' If loading fails, the function ends without assigning a result, so it returns
            ' Nothing and blnData is left unchanged.
            If blnDataAvailable = True Then
                ' The filtered rows become the data source of the template's first table, so the
                ' report shows exactly the rows that passed the filter above.
                mCallReport.m_Report.Database.Tables.Item(0).SetDataSource(dtFullTable)
                ' Captions read mSlab indices 1 to 5; index 0 is never read. The array therefore
                ' needs at least six elements, or indexing throws and the Catch wraps the error.
                ' Example: mSlab = {0,1,2,3,4,5} gives "UPto 1-Year", "1 TO2-Year", up to "Above
                ' 5-Year". The captions do not change the SQL, whose bands are set at whole years
                ' 1 to 5.
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtFirst"), TextObject).Text = "UPto " & mSlab(1) & "-Year"
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtSecond"), TextObject).Text = mSlab(1) & " TO" & mSlab(2) & "-Year"
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtThird"), TextObject).Text = mSlab(2) & " TO" & mSlab(3) & "-Year"
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtfourth"), TextObject).Text = mSlab(3) & " TO" & mSlab(4) & "-Year"
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtfive"), TextObject).Text = mSlab(4) & " TO" & mSlab(5) & "-Year"
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtSix"), TextObject).Text = "Above " & mSlab(5) & "-Year"
                ' The summary title formats mForDate as dd/MM/yyyy, while the other title uses the
                ' same date string that the SQL literals use.
                If mSummary = True Then
                    CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Period-wise classification of Individual Overdue Loan & OverDraft (summary) as on : - " & mForDate.ToString("dd/MM/yyyy") & " MS 22"
                Else
                    CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Period-wise classification of Individual Overdue Loan & OverDraft as on : - " & GetDateStringForSQL(mForDate, False) & " MS 22"
                End If
                ' txtBrName takes gStrRepHeader as it is when this runs. txtUser shows the user id
                ' and terminal id separated by " / ".
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(mCallReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' Only the non-summary run changes section suppression. It makes Section3,
                ' Section6, Line1, Line2, txtPname and txtDueDt visible and hides txtRec. A
                ' summary run keeps whatever suppression the template defines.
                If mSummary = False Then
                    mCallReport.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = False
                    mCallReport.m_Report.ReportDefinition.Sections("Section6").SectionFormat.EnableSuppress = False
                    mCallReport.m_Report.ReportDefinition.Sections("Line1").SectionFormat.EnableSuppress = False
                    mCallReport.m_Report.ReportDefinition.Sections("Line2").SectionFormat.EnableSuppress = False
                    mCallReport.m_Report.ReportDefinition.Sections("txtPname").SectionFormat.EnableSuppress = False
                    mCallReport.m_Report.ReportDefinition.Sections("txtRec").SectionFormat.EnableSuppress = True
                    mCallReport.m_Report.ReportDefinition.Sections("txtDueDt").SectionFormat.EnableSuppress = False

                End If
                ' Assigning to the function name sets the return value: the report held by
                ' mCallReport, already bound to dtFullTable and with its captions set.
                DCBLoanYearWiseODReport = mCallReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Every failure inside the Try is rethrown wrapped by LANVOVEXError with this method's
            ' name, so callers see that error rather than the raw database exception.
            Throw LANVOVEXError(ex, "DCBLoanYearWiseODReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each comma-separated item is trimmed, stripped of single quotes at either end, and has any
    ''' inner single quotes doubled. The items are then joined with ',' between them. Example: the
    ''' input LN, 'OD' ,O'X gives items LN, OD and O''X, returned as LN','OD','O''X. Once the caller
    ''' adds the outer quotes and parentheses, this reads ('LN','OD','O''X').
    ''' </summary>
    Private Function GetAcTypeListForSQL(ByVal sAcTypes As String) As String
        ' Nothing gives an empty string instead of a NullReferenceException from Split.
        If sAcTypes Is Nothing Then Return ""
        Dim sItems() As String = sAcTypes.Split(","c)
        For i As Integer = 0 To sItems.Length - 1
            ' Trim("'"c) removes every leading and trailing quote, so ''OD'' and OD give the same
            ' item. Doubling the quotes that remain stops a name such as O'X from closing the SQL
            ' literal early.
            sItems(i) = sItems(i).Trim().Trim("'"c).Replace("'", "''")
        Next
        ' Empty items survive the split, so a trailing comma, as in LN,OD, adds an empty literal
        ' at the end of the list.
        Return String.Join("','", sItems)
    End Function

#End Region

End Class
