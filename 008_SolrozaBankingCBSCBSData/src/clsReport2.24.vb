' Builds the account list for a grid by staging two result sets in temporary tables and returning
' their union. The first set holds non-GL accounts with a status of 9 whose balance comes from
' AccountMaster. The second holds GL accounts whose balance comes from BranchGLPL. Each row gets a
' count of qualifying DailyTransactions rows for the account, and the final query uses that count
' to filter and label rows. Oracle and SQL Server each get their own SQL syntax, and both staging
' tables are dropped in Finally whether or not the queries succeed.
Imports System
Imports System.DateTime
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon


    ''' <summary>
    ''' Branch bounds are always applied. Account-type bounds apply only when both are above zero. A
    ''' currency of "ALL" or an empty string applies no currency filter.
    ''' </summary>
    Public Function GetDtForAcGrid(ByVal pFromAcType As Short, ByVal pToAcType As Short, ByVal pFromBrCode As Integer, ByVal pToBrCode As Integer, ByVal pOrderSel As Short, ByVal pCurrencyCode As String, ByVal pTrnDate As Date) As System.Data.DataTable
        Dim dtResult As DataTable
        Dim strSQL As String
        Dim AE As String, BR As String, DT As String
        Dim NetBal As String, NetBal1 As String, DepTbl As String, CurCode As String
        Dim CurdayTdview As String, CurdayGLview As String
        CurdayTdview = ""
        CurdayGLview = ""
        AE = ""
        CurCode = ""
        Try
            DepTbl = "DailyTransactions"
            DT = ""
            ' Null parts count as 0, so ClearBalance 1000 with PendingClg 250 gives netbal 1250,
            ' and a null ClearBalance with PendingClg 250 gives 250.
            NetBal = " " & GetIsNullForSQL() & "(ab.CLearBalance, 0) + " & GetIsNullForSQL() & "(ab.PendingClg, 0) netbal"
            NetBal1 = " " & GetIsNullForSQL() & "(ab.closingbalance,0) netbal"

            ' BETWEEN is inclusive, so bounds 1 and 5 select branch codes 1 through 5.
            BR = " and b.code between " & pFromBrCode & " and " & pToBrCode
            If pFromAcType > 0 And pToAcType > 0 Then AE = " and at.code between " & pFromAcType & " and " & pToAcType
            ' Both sides are uppercased, and single quotes in the code are doubled so they stay
            ' inside the SQL literal.
            If UCase(pCurrencyCode) <> "ALL" And UCase(pCurrencyCode) <> "" Then CurCode = " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle gets a real table named from the first 20 hex digits of a new GUID, so
                ' the name stays within 30 characters. Dropping first clears a leftover table of
                ' the same name.
                CurdayTdview = "tmpAcView" & Guid.NewGuid().ToString("N").Substring(0, 20)
                CurdayGLview = "tmpGLView" & Guid.NewGuid().ToString("N").Substring(0, 20)
                ' A leftover table with the same name would make the Create Table below fail, so
                ' it is dropped first.
                DropTableExist(CurdayTdview, True)
                DropTableExist(CurdayGLview, True)
            Else
                ' The # prefix makes these SQL Server temporary tables. The name joins the 12-hour
                ' time with a random number from 0 to 999, so 14:05:09 with 37 gives
                ' "#tmpAcView02050937".
                CurdayTdview = "#tmpAcView" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                CurdayGLview = "#tmpGLView" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Selects non-GL accounts with a status of 9 whose opening date is on or before
                ' pTrnDate and whose closing date is on or after it. TodayInd counts authorised,
                ' status-0 transactions below type 27 or with no type, at pFromBrCode only.
                strSQL = "Create Table " & CurdayTdview & " AS select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,"
                strSQL = strSQL & "" & NetBal & ",a.currencycode, " & _
                  "nvl((select count(*) from " & DepTbl & " d where d.acno=a.acno " & DT & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 " & _
                  "and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & _
                  " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and " & _
                  " at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & BR & AE & _
                  " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                  " and UPPER(at.currencycode)=UPPER(a.currencycode)" & _
                  " and (a.authorised=0 or a.authorised is null)" & _
                  " and (nvl(a.status,0)=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "') " & CurCode
                ' Accounts listed in accountstmtview are excluded. Rows are ordered by branch,
                ' then by the first six characters of the account number.
                strSQL = strSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,substr(cast(ab.acno as varchar2(13)),0,6)"
            Else
                strSQL = "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,"
                strSQL = strSQL & "" & NetBal & ",a.currencycode, " & _
                  "TodayInd = isnull((select count(*) from " & DepTbl & " d where d.acno=a.acno " & DT & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 " & _
                  "and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)),0) " & _
                  "into " & CurdayTdview & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.CurrencyCode = a.CurrencyCode and " & _
                  " at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & BR & AE & _
                  " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                  " and at.currencycode=a.currencycode" & _
                  " and (a.authorised=0 or a.authorised is null)" & _
                  " and (IsNull(a.status,0)=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "') " & CurCode
                ' Here the order within a branch uses the last six characters of the account
                ' number.
                strSQL = strSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)"
            End If
            ' The statement is logged before it runs, so the exact SQL is on record even if
            ' execution fails.
            Call AddToLog("GetDtForAcGrid", strSQL)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(strSQL, True, 180)
            Else
                ExecuteQuery(strSQL, False, 180)
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' GL rows use closingbalance from BranchGLPL and take their branch from BranchGLPL
                ' rather than from the account. They need a status other than 9 and have no
                ' opening-date condition.
                strSQL = "Create Table " & CurdayGLview & " AS select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,"
                strSQL = strSQL & "" & NetBal1 & ",a.currencycode, " & _
                  "nvl((select count(*) from " & DepTbl & " d where d.acno=a.acno " & DT & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 " & _
                  "and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & _
                  " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and " & _
                  " at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & BR & AE & _
                  " and UPPER(at.currencycode)=UPPER(a.currencycode)" & _
                  " and (a.authorised=0 or a.authorised is null)" & _
                  " and nvl(a.status,0)<>9 " & CurCode
                ' Both staging tables select the same columns in the same order, which the UNION
                ' ALL below depends on.
                strSQL = strSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno"
            Else
                strSQL = "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,"
                strSQL = strSQL & "" & NetBal1 & ",a.currencycode, " & _
                 "TodayInd = isnull((select count(*) from " & DepTbl & " d where d.acno=a.acno " & DT & " and d.branchcode=" & pFromBrCode & " and d.authorised=1 " & _
                 "and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)),0) " & _
                 "into " & CurdayGLview & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.CurrencyCode = a.CurrencyCode and " & _
                 " at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & BR & AE & _
                 " and at.currencycode=a.currencycode" & _
                 " and (a.authorised=0 or a.authorised is null)" & _
                 " and IsNull(a.status,0)<>9" & CurCode
                strSQL = strSQL & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno"
            End If
            Call AddToLog("GetDtForAcGrid", strSQL)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(strSQL, True, 180)
            Else
                ExecuteQuery(strSQL, False, 180)
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle needs .* qualified by the table name when other columns follow it. GL
                ' rows are kept only if the balance is nonzero or they have at least one counted
                ' transaction. Every non-GL row is kept. Rows with a zero count get 'Today' in
                ' todayind1, and all others get an empty string.
                strSQL = "select " & CurdayGLview & ".* , case when todayind=0 then 'Today' else '' end as todayind1 from " & CurdayGLview & " where netbal<>0 or (netbal=0 and todayind>0) UNION ALL select " & CurdayTdview & ".* , case when todayind=0 then 'Today' else '' end as todayind1 from " & CurdayTdview
            Else
                ' SQL Server accepts a bare * here, so the statement is otherwise the same as the
                ' Oracle one.
                strSQL = "select * , case when todayind=0 then 'Today' else '' end as todayind1 from " & CurdayGLview & " where netbal<>0 or (netbal=0 and todayind>0) UNION ALL select * , case when todayind=0 then 'Today' else '' end as todayind1 from " & CurdayTdview
            End If

            Call AddToLog("GetDtForAcGrid", strSQL)
            dtResult = OpenDataTable(strSQL, "", True)

            Return dtResult
        Catch ex As Exception
            ' All failures are rethrown through the shared error wrapper, tagged with this
            ' method's name.
            Throw LANVOVEXError(ex, "GetDtForAcGrid", g_modName, True)
        Finally
            ' The names start empty, so if a failure happens before they are assigned, no drop is
            ' attempted. Once assigned, both tables are dropped after the result has been read or
            ' the error raised.
            If CurdayTdview.Trim() <> "" Then
                DropTableExist(CurdayTdview, True)
            End If
            If CurdayGLview.Trim() <> "" Then
                DropTableExist(CurdayGLview, True)
            End If
        End Try
    End Function

End Class
