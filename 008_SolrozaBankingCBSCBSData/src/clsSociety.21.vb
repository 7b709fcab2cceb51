' Builds a Crystal Reports statement of overdue balances spread across six year-age slabs for the
' account types passed in. The single method first drops and rebuilds a per-terminal work table
' from accounts, accounttype, loandetails, limitaccount and accountmaster. It does this with a SQL
' Server SELECT INTO, or with an Oracle CREATE followed by an INSERT. It then reads back only the
' rows that are past their overdue date and carry a qualifying slab total, and binds them as the
' report's data source. The slab limits in mSlab feed both the SQL range tests and the column
' headings, so the two describe the same boundaries. Callers learn of success through the returned
' ReportDocument and the ByRef blnData flag.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports VstlCKBarcode128
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsSociety
    Inherits clsCommon
    ''' <summary>
    ''' Returns the configured ReportDocument, or Nothing when no row qualifies or the report layout
    ''' cannot be loaded. blnData is set to True only on the success path and is never reset to
    ''' False here, so callers must initialise it. mSlab is read at indexes 1 through 5 only, so it
    ''' needs at least six elements, with ascending values so the six slabs do not overlap, e.g.
    ''' {0,1,2,3,5,10}. mAcType is pasted inside an SQL IN list and must already be a
    ''' comma-separated list of codes in literal form. mForDate drives ageing and filtering, while
    ''' mWorkingDate only appears in the title.
    ''' </summary>
    Public Function DCBLoanYearWiseODsummary(ByRef blnData As Boolean, ByVal mForDate As Date, ByVal mUserId As String, _
                                            ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                            ByVal mAcType As String, ByVal mSummary As Boolean, ByVal mWithoutAccess As Boolean, _
                                            ByVal mSlab() As Integer) As ReportDocument
        ' Holds the statement that the Try block executes. For SQL Server that is the SELECT INTO.
        ' For Oracle it first holds the CREATE TABLE text, which runs at once, and is then
        ' overwritten with the INSERT.
        Dim strSQL As String
        ' Report loader. GetReport fills its m_Report member, which is bound, captioned and handed
        ' back to the caller as the result.
        Dim clsRpt As New clsCallReport
        ' Starts empty and is replaced by the filtered rows read back from the work table. Its row
        ' count decides whether any report is produced at all.
        Dim rsCr As New DataTable
        ' Result of GetReport. When it is False, control leaves the Try without assigning a return
        ' value, so the caller receives Nothing and blnData is untouched.
        Dim blnOK As Boolean
        ' Computed once and used for the drop, the build and the read-back query, so all three
        ' always address the same table.
        Dim strTable1 As String
        ' The work table is named per terminal, so terminal 7 gives MS7. Reports run from
        ' different terminals at the same time keep separate tables, while two runs from the same
        ' terminal id share and replace one table.
        strTable1 = "MS" & CStr(mTerminalId)
        ' Drops any table left by an earlier run, because this method never removes the table
        ' after reading it. Both SELECT INTO and CREATE TABLE fail if the name already exists.
        ' This call sits outside the Try, so its errors are not wrapped by LANVOVEXError.
        DeleteDummyTable(strTable1)
        ' SQL Server can create and fill the work table in one SELECT INTO, while Oracle needs a
        ' CREATE TABLE AS SELECT for the structure and a separate INSERT for the rows. Both
        ' dialects yield the same columns, including WrDate (mForDate stored as text in every
        ' row), six slab amounts first through Six and six counts NoOfAcfirst through NoOfAcSix. A
        ' row's slab is chosen by its year age: first takes ages up to mSlab(1), and basetype 5
        ' amounts there also need a non-zero age. Second takes ages above mSlab(1) up to mSlab(2),
        ' and so on through five, with Six above mSlab(5).
        If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
            ' Builds one row per account whose type code is in mAcType and whose status is not 9,
            ' left-joined to loandetails so accounts without instalment data still appear. For
            ' basetype 5, overdue is total due minus total received, and Overduedate is
            ' firstinstdate plus Paidinstalment months. The slab age is the absolute count of
            ' calendar years between mForDate and firstinstdate moved forward by Paidinstalment
            ' years. Each slab column holds received minus due, so an arrear is negative: due
            ' 12000 against received 9000 gives overdue 3000 and -3000 in one slab. Other
            ' basetypes get overdue 1.
            strSQL = "select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname, " _
                   & "overdue=case when b.basetype=5 " _
                   & " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end, c.firstinstdate, " _
                   & "'" & mForDate.ToString(SQLDATEFORMAT(False)) & "' as WrDate, " _
                   & "Overduedate =case when b.basetype=5 then (select DateAdd(mm,  (Paidinstalment), firstinstdate) from Loandetails where " _
                   & "acno=c.acno and Dueinstalment>Paidinstalment and  firstinstdate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "') else (select " _
                   & " Max(Renewaldate) from limitaccount " _
                   & " where " & GetIsNullForSQL() & "(status,0)<>9 and acno=a.acno) end,  " _
                   & "first=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(1)) _
                   & " and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))<>0" _
                   & "  then ((recprinciple + " _
                   & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end " _
                   & "else  " & GetIsNullForSQL() & "((select (sum(clearbalance)) " _
                   & " from accountmaster where acno=a.acno " _
                   & " and acno in (select acno from limitaccount where acno =a.acno  and datediff( " _
                   & " yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(1)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end, " _
                   & " NoOfAcfirst=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(1)) _
                   & "   then (select count(*) from LoanDetails where acno=c.acno)  else  0 end else (select count(*) from accounts where acno=a.acno " _
                   & " and acno in (select acno from limitaccount where  acno=a.acno " _
                   & " and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(1)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')) " _
                   & " end, " _
                   & " second=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(2)) _
                   & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(1)) _
                   & "  then ((recprinciple+  reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end else  " & GetIsNullForSQL() & "((select (sum(clearbalance)) " _
                   & " from accountmaster where acno=a.acno and " & GetIsNullForSQL() _
                   & "(status,0)<>9 " _
                   & " and acno in (select acno from limitaccount where acno =a.acno and  " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(1)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(2)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end, " _
                   & "  NoOfAcsecond=Case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',  dateadd(yy,( C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(2)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate))) > " & CStr(mSlab(1)) & "  then (select count(*) from LoanDetails where acno=c.acno) else " _
                   & "  0 end else (select count(*) from accounts where acno=a.acno and " & GetIsNullForSQL() _
                   & "(status,0)<>9 " _
                   & " and acno in (select acno from limitaccount  where acno =a.acno and " & GetIsNullForSQL() _
                   & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(1)) & "  and datediff  (yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(2)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')) " _
                   & " end," _
                   & " Third=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,(  C.Paidinstalment),c.firstinstdate)))  <=" & CStr(mSlab(3)) _
                   & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,(  C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(2)) _
                   & "  then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest )) else  0 " _
                   & "end else " & GetIsNullForSQL() & "((select (sum(clearbalance)) from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select" _
                   & "  distinct acno from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(2)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(3)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end,  NoOfAcThird=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  <= " & CStr(mSlab(3)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(2)) _
                   & "  then (select count(*) from LoanDetails where acno=c.acno) else " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 " _
                   & " and acno in (select distinct acno from  limitaccount where acno =a.acno and " & GetIsNullForSQL() _
                   & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')  >" & CStr(mSlab(2)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(3)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) _
                   & "')) end, " _
                   & " Fourth=case when b.basetype=5 then  " _
                   & "case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "', dateadd (yy,( C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(4)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,  ( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(3)) _
                   & "  then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  else 0 end else  " & GetIsNullForSQL() & "((select (sum(clearbalance)) " _
                   & "from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select  distinct acno from " _
                   & "limitaccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(3)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(4)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end, " _
                   & " NoOfAcFourth=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy, (C.Paidinstalment),c.firstinstdate))) <= " & CStr(mSlab(4)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment), c.firstinstdate)))  > " & CStr(mSlab(3)) _
                   & "  then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where " _
                   & " acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 " _
                   & " and acno in (select distinct acno from limitaccount where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(3)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(4)) & " and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) _
                   & "')) end, " _
                   & " five=case when b.basetype=5 then  " _
                   & "case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  <= " & CStr(mSlab(5)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,(  C.Paidinstalment),c.firstinstdate))) > " & CStr(mSlab(4)) _
                   & "  then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end  " _
                   & " else " & GetIsNullForSQL() & "((select (sum(clearbalance)) from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select distinct acno from " _
                   & " limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(4)) & "  and datediff (yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(5)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end, " _
                   & "  NoOfAcfive=case when b.basetype=5 then " _
                   & "case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,(C.Paidinstalment) ,c.firstinstdate))) <= " & CStr(mSlab(5)) & "  and abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(4)) & "  then (select count(*) from LoanDetails where acno=c.acno) else " _
                   & " 0 end  else (select count(*) from accounts where acno=a.acno and  " & GetIsNullForSQL() & "(status,0)<>9 " _
                   & " and acno in (select distinct acno from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(4)) & "  and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')<=" & CStr(mSlab(5)) & "  and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')) end, " _
                   & " Six=case when b.basetype=5 then  " _
                   & "case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(5)) _
                   & "  then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))" _
                   & "  else 0 end else " & GetIsNullForSQL() & "((select (sum(clearbalance)) " _
                   & "from accountmaster where acno=a.acno and " & GetIsNullForSQL() & "(status,0)<>9  and acno in (select distinct acno " _
                   & " from limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(5)) & "  and Renewaldate  <'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')),0) end, " _
                   & " NoOfAcSix=case when b.basetype=5 then " _
                   & " case when abs(datediff(yy,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(yy,( C.Paidinstalment),c.firstinstdate)))  > " & CStr(mSlab(5)) _
                   & "  then (select count(*) from LoanDetails where  acno=c.acno) else " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and " & GetIsNullForSQL() _
                   & "(status,0)<>9 " _
                   & " and acno in (select distinct acno from " _
                   & " limitaccount where acno =a.acno and " & GetIsNullForSQL() & "(status,0)<>9 and datediff(yy,Renewaldate,'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')>" & CStr(mSlab(5)) & " and Renewaldate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "')) end, " _
                   & " b.basetype into " & strTable1 _
                   & " from accounttype b,accounts a left outer join loandetails c on a.acno = c.acno " _
                   & " Where a.AcType = b.code " _
                   & " and " & GetIsNullForSQL() & "(a.status,0)<>9 and b.code in (" & mAcType & ") "
        ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
            ' Oracle form of the same select. The trailing 1 = 2 matches no row, so CREATE TABLE
            ' AS copies only the column names and types. Year age is the difference of four-digit
            ' years taken from TO_CHAR, and ADD_MONTHS by Paidinstalment*12 moves firstinstdate by
            ' whole years, matching SQL Server's year-boundary count. For other basetypes, a slab
            ' amount is the sum of clearbalance from accountmaster when a limitaccount renewal
            ' date before mForDate falls in that slab's year range. NVL turns no match into 0
            ' rather than null. The paired count is the number of accounts rows for that acno, or
            ' 0.
            strSQL = " create table " & strTable1 & " as select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname,  " _
                   & "case when b.basetype=5  " _
                   & " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end AS overdue, c.firstinstdate, " _
                   & " '" & GetDateStringForSQL(mForDate, False) & "' as WrDate,  " _
                   & " case when b.basetype=5 then (select  " _
                   & " ADD_MONTHS(firstinstdate, (Paidinstalment)) from Loandetails where acno=c.acno and Dueinstalment>Paidinstalment and  " _
                   & " firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount  " _
                   & " where  NVL (status,0)<>9 and acno=a.acno) end AS Overduedate,   " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(1)) & "  and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))<>0  then ((recprinciple +  " _
                   & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end else   NVL ((select (sum(clearbalance))  " _
                   & " from accountmaster where acno=a.acno  and acno in (select acno from limitaccount where acno =a.acno  " _
                   & " AND CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) <= " & CStr(mSlab(1)) & "  " _
                   & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS first,  case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(1)) & "    then (select count(*) from LoanDetails where acno=c.acno)  " _
                   & " else  0 end else (select count(*) from accounts where acno=a.acno  and acno in (select acno from limitaccount where  " _
                   & " acno=a.acno  and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(1)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "'))  end AS NoOfAcfirst,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(2)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(1)) & "   then ((recprinciple+  " _
                   & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end else   NVL ((select (sum(clearbalance))  " _
                   & " from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount where acno =a.acno and  " _
                   & "  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(1)) & "    " _
                   & "  and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(2)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS second,   " _
                   & " Case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(2)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) >  " & CStr(mSlab(1)) & "   then (select count(*) from LoanDetails where acno=c.acno) else   " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount  " _
                   & " where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(1)) & "   and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(2)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  " _
                   & " end AS NoOfAcsecond,  " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  <= " & CStr(mSlab(3)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(2)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest " _
                   & " )) else  0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  " _
                   & " distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(2)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(3)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')),0) end AS Third,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(3)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(2)) & "   then (select count(*) from LoanDetails where acno=c.acno) else  " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)  " _
                   & " > " & CStr(mSlab(2)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(3)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcThird,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(4)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(3)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  " _
                   & " else 0 end else   NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  " _
                   & " distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(3)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(4)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')),0) end AS Fourth,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(4)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(3)) & "   then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where  " _
                   & " acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9  " _
                   & " and  " _
                   & " (CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT))> " & CStr(mSlab(3)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=" & CStr(mSlab(4)) & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcFourth,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  <=  " & CStr(mSlab(5)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) >  " & CStr(mSlab(4)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end   " _
                   & " else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(4)) & "   and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(5)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS five,   " _
                   & " case when b.basetype=5 then case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(5)) & "   and ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  " _
                   & " >  " & CStr(mSlab(4)) & "   then (select count(*) from LoanDetails where acno=c.acno) else  0 end  else (select count(*) from accounts where acno=a.acno and  " _
                   & "  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  " _
                   & "  CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(4)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(5)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcfive,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(5)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  " _
                   & " else 0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno  " _
                   & " from limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(5)) & "   and Renewaldate  " _
                   & " <'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Six,   " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  " _
                   & "  >  " & CStr(mSlab(5)) & "   then (select count(*) from LoanDetails where  " _
                   & " acno=c.acno) else  0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(5)) & "  and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcSix,  b.basetype  " _
                   & "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno= c.acno(+)  " _
                   & " and  NVL (a.status,0)<>9  " _
                   & " and b.code in (" & mAcType & ")  " _
                   & " and 1 = 2"
            ' Creates the empty Oracle table at once, so the INSERT assigned next has a target.
            ' This call is outside the Try, so an Oracle error here reaches the caller without
            ' passing through LANVOVEXError.
            ExecuteQuery(strSQL, True, 180)
            ' strSQL is overwritten with the filling statement, which runs in the Try below. It
            ' repeats the create's select column for column, without the 1 = 2 guard. INSERT ...
            ' SELECT matches columns by position, so a column added or reordered in one statement
            ' must change identically in the other. Example with mSlab 1, 2, 3, 5, 10: a basetype
            ' 5 account whose firstinstdate year plus Paidinstalment lies four years before
            ' mForDate has age 4. It fails first through third and passes Fourth (above 3, up to
            ' 5), so Fourth holds received minus due.
            strSQL = " Insert Into " & strTable1 & " select a.acno as acno,a.name,b.code as AcCode,b.alphacode,b.accountname,  " _
                   & "case when b.basetype=5  " _
                   & " then ((dueprinciple+duecharges+dueInterest)-(recprinciple+reccharges+recInterest)) else 1 end AS overdue, c.firstinstdate, " _
                   & " '" & GetDateStringForSQL(mForDate, False) & "' as WrDate,  " _
                   & " case when b.basetype=5 then (select  " _
                   & " ADD_MONTHS(firstinstdate, (Paidinstalment)) from Loandetails where acno=c.acno and Dueinstalment>Paidinstalment and  " _
                   & " firstinstdate<'" & GetDateStringForSQL(mForDate, False) & "') else (select  Max(Renewaldate) from limitaccount  " _
                   & " where  NVL (status,0)<>9 and acno=a.acno) end AS Overduedate,   " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(1)) & "  and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))<>0  then ((recprinciple +  " _
                   & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else 0 end else   NVL ((select (sum(clearbalance))  " _
                   & " from accountmaster where acno=a.acno  and acno in (select acno from limitaccount where acno =a.acno  " _
                   & " AND CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT) <= " & CStr(mSlab(1)) & "  " _
                   & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS first,  case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(1)) & "    then (select count(*) from LoanDetails where acno=c.acno)  " _
                   & " else  0 end else (select count(*) from accounts where acno=a.acno  and acno in (select acno from limitaccount where  " _
                   & " acno=a.acno  and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(1)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "'))  end AS NoOfAcfirst,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(2)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(1)) & "   then ((recprinciple+  " _
                   & " reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end else   NVL ((select (sum(clearbalance))  " _
                   & " from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount where acno =a.acno and  " _
                   & "  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(1)) & "    " _
                   & "  and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(2)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS second,   " _
                   & " Case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(2)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) >  " & CStr(mSlab(1)) & "   then (select count(*) from LoanDetails where acno=c.acno) else   " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select acno from limitaccount  " _
                   & " where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(1)) & "   and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(2)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "'))  " _
                   & " end AS NoOfAcsecond,  " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  <= " & CStr(mSlab(3)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(2)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest " _
                   & " )) else  0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  " _
                   & " distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(2)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(3)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')),0) end AS Third,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(3)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(2)) & "   then (select count(*) from LoanDetails where acno=c.acno) else  " _
                   & " 0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)  " _
                   & " > " & CStr(mSlab(2)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(3)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcThird,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(4)) & "   and  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(3)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  " _
                   & " else 0 end else   NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select  " _
                   & " distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9 and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(3)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(4)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')),0) end AS Fourth,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(4)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(3)) & "   then (select count(*) from LoanDetails where acno=c.acno) else 0 end else (select count(*) from accounts where  " _
                   & " acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno=a.acno and  NVL (status,0)<>9  " _
                   & " and  " _
                   & " (CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT))> " & CStr(mSlab(3)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<=" & CStr(mSlab(4)) & " and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcFourth,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  <=  " & CStr(mSlab(5)) & "   and  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) >  " & CStr(mSlab(4)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest)) else  0 end   " _
                   & " else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(4)) & "   and  " _
                   & " CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(5)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS five,   " _
                   & " case when b.basetype=5 then case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT))) <=  " & CStr(mSlab(5)) & "   and ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  " _
                   & " >  " & CStr(mSlab(4)) & "   then (select count(*) from LoanDetails where acno=c.acno) else  0 end  else (select count(*) from accounts where acno=a.acno and  " _
                   & "  NVL (status,0)<>9  and acno in (select distinct acno from limitaccount where acno =a.acno and  NVL (status,0)<>9 and  " _
                   & "  CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(4)) & "   and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)<= " & CStr(mSlab(5)) & "   and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcfive,   " _
                   & "case when b.basetype=5 then  case when  " _
                   & "ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  >  " & CStr(mSlab(5)) & "   then ((recprinciple+reccharges+recInterest)-(dueprinciple+duecharges+dueInterest))  " _
                   & " else 0 end else  NVL ((select (sum(clearbalance)) from accountmaster where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno  " _
                   & " from limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(5)) & "   and Renewaldate  " _
                   & " <'" & GetDateStringForSQL(mForDate, False) & "')),0) end AS Six,   " _
                   & " case when b.basetype=5 then  case when  " _
                   & " ABS((CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(ADD_MONTHS(c.firstinstdate,C.Paidinstalment*12),'YYYY') AS INT)))  " _
                   & "  >  " & CStr(mSlab(5)) & "   then (select count(*) from LoanDetails where  " _
                   & " acno=c.acno) else  0 end else (select count(*) from accounts where acno=a.acno and  NVL (status,0)<>9  and acno in (select distinct acno from  " _
                   & " limitaccount where acno =a.acno and  NVL (status,0)<>9 and CAST(TO_CHAR (CAST('" & GetDateStringForSQL(mForDate, False) & "' AS DATE),'YYYY') AS INT) - CAST(TO_CHAR(Renewaldate,'YYYY') AS INT)> " & CStr(mSlab(5)) & "  and Renewaldate<'" & GetDateStringForSQL(mForDate, False) _
                   & "')) end AS NoOfAcSix,  b.basetype  " _
                   & "from accounts a,accounttype b,loandetails c  Where a.AcType = b.code And a.acno= c.acno(+)  " _
                   & " and  NVL (a.status,0)<>9  " _
                   & " and b.code in (" & mAcType & ")  "

        End If
        ' Everything from running the main statement to setting the report captions is wrapped, so
        ' failures go through LANVOVEXError. DeleteDummyTable, the Oracle CREATE and the mSlab
        ' indexing while strSQL was built all happen before this point and propagate unwrapped. An
        ' mSlab shorter than six elements raises IndexOutOfRangeException there.
        Try
            ' On SQL Server this single statement both creates and fills the terminal's work
            ' table. On Oracle it adds the rows to the table created by the earlier call. Either
            ' way the slab columns are fixed at this moment and are not recomputed by the
            ' read-back query.
            ExecuteQuery(strSQL, True, 180)
            ' mWithoutAccess chooses the total filter. True keeps rows with any non-zero slab
            ' total, positive ones included. False keeps only negative totals, which for basetype
            ' 5 means received fell short of due. Both keep only rows whose Overduedate is before
            ' mForDate. A basetype 5 account gets a null Overduedate, and is dropped, when
            ' Dueinstalment does not exceed Paidinstalment or the first instalment is not before
            ' mForDate. The same happens to any other account with no limitaccount row of status
            ' other than 9.
            If (mWithoutAccess) Then
                ' If any slab value is null, the sum is null and the row fails either test.
                ' Example: slab amounts 0, 0, 0, 500, 0, 0 sum to 500 and pass this <> 0 test, but
                ' would fail the < 0 test below. The date literal here uses SQLDATEFORMAT on both
                ' providers, unlike the Oracle build statements, which use GetDateStringForSQL.
                rsCr = OpenDataTable("select * from " _
                                   & strTable1 & " where (first+second+third+fourth+five+six)<>0 and " _
                                   & "Overduedate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "' order by acno ", "", True)
            Else
                ' Default path, keeping only negative totals. A row with -3000 in Fourth and zeros
                ' elsewhere sums to -3000 and is listed, while a row totalling +500 is skipped.
                ' Rows come back ordered by acno.
                rsCr = OpenDataTable("Select * from " _
                                   & strTable1 & " where (first+second+third+fourth+five+six)<0  and " _
                                   & "Overduedate<'" & mForDate.ToString(SQLDATEFORMAT(False)) & "' order by acno", "", True)
            End If
            ' An empty result ends the method without building a report. blnData keeps whatever
            ' value the caller passed in, so the caller must initialise it to False and test the
            ' return value for Nothing.
            If rsCr.Rows.Count <= 0 Then
                ' The work table stays in place on this path, as on every other. The next run for
                ' this terminal drops it before rebuilding.
                Return Nothing
            End If
            ' mSummary picks the layout by number: 11102 when False and 11122 when True. Both
            ' layouts receive the same DataTable and caption writes, so each must contain txtFirst
            ' through txtSix, txtRepTitle, txtBrName and txtUser.
            If mSummary = False Then
                ' The boolean from GetReport gates every use of m_Report below.
                blnOK = clsRpt.GetReport(11102, EnumClass.RptFileTypeEnum.CrystalReport, True)
            Else
                ' Same call with the other layout id; mSummary is tested again further down to
                ' choose the title text.
                blnOK = clsRpt.GetReport(11122, EnumClass.RptFileTypeEnum.CrystalReport, True)
            End If
            ' Only a loaded report is configured and returned. If GetReport reported failure,
            ' control leaves the Try without assigning the function name, so the result is
            ' Nothing, just as for an empty result set, and blnData is not set.
            If blnOK Then
                ' Binds the filtered DataTable to the report's first table. The layout's fields
                ' therefore have to match the work table's columns: acno, name, AcCode, alphacode,
                ' accountname, overdue, firstinstdate, WrDate, Overduedate, the six slab amounts,
                ' the six counts and basetype.
                clsRpt.m_Report.Database.Tables(0).SetDataSource(rsCr)
                ' Captions are built from the same mSlab values used in the SQL, so the headings
                ' follow the slab ranges. Each CType cast throws InvalidCastException if the named
                ' report object is not a TextObject. With mSlab(1) = 1 this caption reads "UPto
                ' 1-Year" and covers ages 0 and 1 in the count column.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtFirst"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UPto " & CStr(mSlab(1)) & "-Year"
                ' Middle captions are the lower bound, " TO", then the upper bound, with no space
                ' after TO, so slabs 1 and 2 give "1 TO2-Year". The SQL treats the lower bound as
                ' exclusive and the upper as inclusive, so age 1 lands under the first caption,
                ' not this one.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtSecond"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(mSlab(1)) & " TO" _
                    & CStr(mSlab(2)) & "-Year"
                ' With mSlab(2) = 2 and mSlab(3) = 3 this reads "2 TO3-Year" and the column holds
                ' only age 3.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtThird"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(mSlab(2)) & " TO" _
                    & CStr(mSlab(3)) & "-Year"
                ' With mSlab(3) = 3 and mSlab(4) = 5 this reads "3 TO5-Year", covering ages 4 and
                ' 5.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtfourth"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(mSlab(3)) & " TO" _
                    & CStr(mSlab(4)) & "-Year"
                ' With mSlab(4) = 5 and mSlab(5) = 10 this reads "5 TO10-Year", covering ages 6
                ' through 10.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtfive"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CStr(mSlab(4)) & " TO" _
                    & CStr(mSlab(5)) & "-Year"
                ' Only a lower bound appears here, matching the Six column's open range. With
                ' mSlab(5) = 10 it reads "Above 10-Year" and takes ages 11 and up.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtSix"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Above " & CStr(mSlab(5)) & "-Year"
                ' Both branches write the same title apart from spacing before the colon. Both
                ' format mWorkingDate as dd/MM/yyyy rather than mForDate, so the printed date can
                ' differ from the date the figures were aged against.
                If mSummary Then
                    ' Summary title. A working date on the fifth day of the third month prints as
                    ' 05/03/ followed by the four-digit year.
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement Showing the balance outstanding of overdue loans at end of the month   : - " & mWorkingDate.ToString("dd/MM/yyyy") & " MS 22"
                Else
                    ' Detail title, differing from the summary text only in spacing, so any
                    ' wording change has to be made on both lines.
                    CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement Showing the balance outstanding of overdue loans at end of the month  : - " & mWorkingDate.ToString("dd/MM/yyyy") & " MS 22"
                End If
                ' Header text comes from the shared gStrRepHeader value as it stands when this
                ' line runs.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' Identifies who produced the report. User "U1" on terminal 7 prints "U1 / 7", the
                ' same terminal number that named the work table.
                CType(clsRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & CStr(mTerminalId)
                ' Assigning to the function name sets the return value. The caller receives the
                ' clsRpt report instance itself, already bound to rsCr and captioned.
                DCBLoanYearWiseODsummary = clsRpt.m_Report
                ' Set only here, after every caption has been written, so True means a fully
                ' configured report was returned.
                blnData = True
            End If
        Catch ex As Exception
            ' Any failure in the Try body is passed through LANVOVEXError with the label
            ' "DCBLoanYearWiseODReport" and g_modName, and the result is thrown. blnData is not
            ' touched on this path. The work table may be left partly filled until the next run
            ' for the terminal drops it.
            Throw LANVOVEXError(ex, "DCBLoanYearWiseODReport", g_modName, True)
        End Try
    End Function
End Class
