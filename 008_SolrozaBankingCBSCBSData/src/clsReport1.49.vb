' Builds Crystal Reports documents for a core banking system and runs one batch update of
' drawing-power excess, picking Oracle or SQL Server syntax from DBType. The four report methods
' share one pattern: they run a query or stored procedure into a DataTable, load a numbered report
' through clsCallReport, bind the table as the report's first data source, then fill header text
' objects. They report through a ByRef flag whether data was found, and they return Nothing when
' no rows come back. UpdateDPExcess writes accountmaster.currentbd. GetOverdueTable reads a
' per-terminal scratch table filled by Loan_OverDue_Calculation_Table, then removes that table or
' closes the connection. Errors outside the header-filling blocks are rethrown through
' LANVOVEXError with a method tag.
Imports System.Text
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Recomputes currentbd for basetype-4 accounts in two statements: a reset to 0, then a write
    ''' of the drawing-power shortfall for overdrawn accounts that exceed their drawing power. The
    ''' reset must run first, because it is what clears accounts that were in excess on an earlier
    ''' run but no longer are. Without it they would keep their old negative figure.
    ''' </summary>
    Public Function UpdateDPExcess(ByVal mWorkingDate As Date) As Boolean
        Dim sSQL As String
        Try
            ' Oracle has no UPDATE...FROM, so the reset filters through an IN subquery, while SQL
            ' Server joins accountmaster to accounts directly.
            If DBType = 2 Then
                sSQL = " Update accountmaster set currentbd = 0" & _
                    " where acno in (Select Acno from accounts where basetype = 4) "
            Else
                sSQL = " Update accountmaster set currentbd = 0" & _
                    " from accountmaster a,accounts b" & _
                    " where a.acno = b.acno and b.basetype = 4 "
            End If
            ' Only basetype-4 rows are reset, so every other account keeps its existing currentbd.
            Call ExecuteQuery(sSQL, True, 180)

            ' DPower is the sum of StockValue when the account type's bondcode is 1, otherwise the
            ' sum of DrawingPower, less the frozen amount active on the working date. The sum
            ' covers limits not in status 9 whose RenewalDate, plus the largest limitgraceperiod
            ' of the type coded by characters 5 to 7 of the account number, falls on or after the
            ' working date. Only accounts not in status 9 with a negative ClearBalance, and where
            ' Abs(ClearBalance+PendingClg) exceeds DPower, are written, so the stored value is
            ' always negative. Example: ClearBalance -12000, PendingClg 2000, DPower 8000 gives
            ' 8000 - 10000 = -2000.
            If DBType = 2 Then
                ' The correlated subquery and the outer IN filter repeat the same derived table R.
                ' Without the IN filter, rows outside R would be set to NULL by the subquery, so
                ' any change to the DPower rule must be made in both copies. FZ joins on L.Acno,
                ' so a frozen amount lowers DPower only when a limit row matched. With no matching
                ' limit DPower is NULL, NVL turns it into 0, and the whole balance becomes the
                ' excess: a balance of -5000 writes -5000.
                sSQL = "update accountmaster AB set currentbd = ( " & _
                              "Select NVL(R.DPower,0) - (Abs(R.ClearBalance+R.PendingClg)) DPExcess " & _
                                            " From ( " & _
                                                    "Select a.Acno,case when NVL(max(at.bondcode),0) = 1 then Sum(L.stockvalue)-Max(NVL(Fz.FzLimit,0)) " & _
                                                                " else Sum(L.DrawingPower)-Max(NVL(Fz.FzLimit,0)) end as DPower ,AM.ClearBalance,AM.PendingClg " & _
                                                    " From AccountMaster AM, AccountType at,Accounts A " & _
                                                        " left outer join  LimitAccount L " & _
                                                        " on a.acno=l.acno and  NVL(L.Status,0)<>9" & _
                                                        " And (L.RenewalDate + NVL((select max(NVL(limitgraceperiod,0)) " & _
                                                                                        " from accounttype where code=substr(cast(a.acno as varchar(13)),5,3)),0) >='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                                                        " Left Outer Join (Select F.Acno,NVL(sum(F.FrozenAmount),0) As FzLimit From FrozenLimit F,Accounts A " & _
                                                        " Where(A.Acno = F.Acno) and a.Basetype = 4 And NVL(A.Status,0)<>9  " & _
                                                        " And '" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                                                            " Between F.FrozenFrom And F.FrozenUpto " & _
                                                            " And NVL(F.Status,0)<>0 Group By F.Acno ) FZ On L.Acno=Fz.Acno " & _
                                                " Where A.BaseType = 4 And A.Acno=AM.Acno And a.Actype = at.code " & _
                                                    " And NVL(A.Status,0)<>9 " & _
                                                    " And NVL(AM.ClearBalance,0)<0 " & _
                                                " Group By  at.code,at.Alphacode,at.AccountName,at.CurrencyCode,a.openingdate," & _
                                                    " a.Acno,A.Name,AM.ClearBalance,AM.PendingClg " & _
                                            " )R " & _
                                            " Where R.Acno = AB.ACno and (Abs(R.ClearBalance+R.PendingCLG))> " & _
                                                " NVL(R.DPower,0)) " & _
                                " where ab.acno in ( Select acno From (" & _
                                    " Select a.Acno, case when NVL(max(at.bondcode),0) = 1 then Sum(L.stockvalue)-Max(NVL(Fz.FzLimit,0)) " & _
                                    " else Sum(L.DrawingPower)-Max(NVL(Fz.FzLimit,0)) end as DPower,AM.ClearBalance,AM.PendingClg " & _
                                " From AccountMaster AM, AccountType at,Accounts A " & _
                                    " left outer join  LimitAccount L " & _
                                    " on a.acno=l.acno and  NVL(L.Status,0)<>9" & _
                                    " And (L.RenewalDate + NVL((select max(NVL(limitgraceperiod,0)) " & _
                                    " from accounttype where code=substr(cast(a.acno as varchar(13)),5,3)),0) >='" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                                    " Left Outer Join (Select F.Acno,NVL(sum(F.FrozenAmount),0) As FzLimit From FrozenLimit F,Accounts A " & _
                                    " Where(A.Acno = F.Acno) and a.Basetype = 4 And NVL(A.Status,0)<>9  " & _
                                    " And '" & GetDateStringForSQL(mWorkingDate, False) & "'  Between F.FrozenFrom And F.FrozenUpto " & _
                                    " And NVL(F.Status,0)<>0 Group By F.Acno ) FZ On L.Acno=Fz.Acno " & _
                                    " Where A.BaseType = 4 and  A.Acno=AM.Acno And a.Actype = at.code " & _
                                    " And NVL(A.Status,0)<>9 " & _
                                    " And NVL(AM.ClearBalance,0)<0 " & _
                                " Group By  at.code,at.Alphacode,at.AccountName,at.CurrencyCode,a.openingdate," & _
                                    " a.Acno,A.Name,AM.ClearBalance,AM.PendingClg " & _
                            " )R " & _
                        " Where (Abs(R.ClearBalance+R.PendingCLG))> " & _
                        " NVL(R.DPower,0) ) "
            Else
                ' Same rule as the Oracle statement, written as UPDATE...FROM against derived
                ' table b, with the grace period added through DATEADD. Columns such as OD,
                ' LimitAmt, StockPower and RenDate are computed in b, but only DPExcess is
                ' written.
                sSQL = " update accountmaster set currentbd = b.dpexcess" & _
                        " from accountmaster a," & _
                        " (Select OD = case" & _
                                " when R.RenDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then abs(R.ClearBalance)" & _
                                " else 0" & _
                            " end   , 1 as WithSec ,  R.Code,R.Alphacode,r.AccountName," & _
                            " R.Acno,R.Name,R.ClearBalance,R.PendingClg,isnull(R.Limit,0) as LimitAmt,  " & _
                            " isnull(R.DPower,0) as DPower,isnull(R.StockPower,0) as StockPower,  " & _
                            " (r.clearbalance+r.pendingclg) as balance,  R.FzLimit as Frozenlmt ,R.RenDate as lmtRendate, " & _
                            " DPExcess= ISNULL(R.DPower,0) - (Abs(R.ClearBalance+R.PendingClg)) , " & _
                            " 1 as DPInd,r.openingdate as TrnDate, r.currencyCode  From" & _
                            " (Select at.code,at.Alphacode, at.AccountName,   at.CurrencyCode,a.openingdate," & _
                            " a.Acno,A.Name, case when isnull(max(at.bondcode),0) = 1 then Sum(L.stockvalue)-Max(Isnull(Fz.FzLimit,0)) " & _
                            " else Sum(L.DrawingPower)-Max(Isnull(Fz.FzLimit,0))" & _
                            " end as DPower, " & _
                            " Sum(L.stockvalue)-Max(Isnull(Fz.FzLimit,0)) as StockPower,Sum(L.Amount) as Limit,   " & _
                            " Min(L.RenewalDate) as RenDate,Max(Isnull(Fz.FzLimit,0)) as FzLimit,AM.ClearBalance,AM.PendingClg   " & _
                            " From AccountMaster AM, AccountType at,Accounts A " & _
                            " left outer join  LimitAccount L  on a.acno=l.acno and  IsNull(L.Status,0)<>9  " & _
                            "  And (DATEADD(day,isnull((select max(isnull(limitgraceperiod,0)) " & _
                            " from accounttype where code=substring(cast(a.acno as varchar),5,3)),0),L.RenewalDate) >='" & GetDateStringForSQL(mWorkingDate, False) & "')" & _
                            "  Left Outer Join (Select F.Acno,Isnull(sum(F.FrozenAmount),0) As FzLimit From FrozenLimit F,Accounts A  Where(A.Acno = F.Acno) and a.Basetype = 4 " & _
                            " And IsNull(A.Status,0)<>9   And '" & GetDateStringForSQL(mWorkingDate, False) & "'  " & _
                            " Between F.FrozenFrom And F.FrozenUpto " & _
                            " And Isnull(F.Status,0)<>0 Group By F.Acno ) FZ On L.Acno=Fz.Acno" & _
                            "  Where A.BaseType = 4 And A.Acno=AM.Acno And a.Actype = at.code" & _
                            "  And IsNull(A.Status,0)<>9   And IsNull(AM.ClearBalance,0)<0 " & _
                            " Group By  at.code,at.Alphacode,at.AccountName,at.CurrencyCode,a.openingdate, " & _
                            "a.Acno,A.Name,AM.ClearBalance,AM.PendingClg" & _
                            "  )R   Where  (Abs(R.ClearBalance+R.PendingCLG))> " & _
                            " ISNULL(R.DPower,0)   ) b " & _
                            " where a.acno = b.acno " & _
                            " "
            End If
            Call ExecuteQuery(sSQL, True, 180)
            ' Returns True only on success. A failure in either statement is raised through
            ' LANVOVEXError, never returned as False.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDPExcess", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists basetype 4 or 5 accounts in the account-number range that have a DrServiceChgAcno,
    ''' showing each one's clear balance beside the name and clear balance of the referenced
    ''' account. It also shows the summed drawing power and limit amount of limits not in status 9.
    ''' The left outer joins keep an account even when the referenced account has no matching row,
    ''' leaving RefAcName and RefBal NULL.
    ''' </summary>
    Public Function GetRefAccountBalance(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As ReportDocument
        Dim clsReport As New clsCallReport
        Dim DtReport As New DataTable
        Dim sSqlReport As String
        Try
            ' A reversed range returns Nothing before any query runs, leaving blndata as the
            ' caller passed it.
            If mStartAcNo > mEndAcNo Then Return Nothing
            sSqlReport = " select " & _
                         " A.acno,A.name, am.clearbalance as rbal, b.code as accode," & _
                         " b.alphacode ,b.AccountName,am.DrServiceChgAcno,ac.Name as RefAcName,Nam.ClearBalance as RefBal, " & _
                         " (select sum(drawingpower) from limitaccount l where l.acno = A.acno and " & GetIsNullForSQL() & "(l.status,0)<>9) as drpower  " & _
                         " ,(select sum(amount) from limitaccount l where l.acno = A.acno and " & GetIsNullForSQL() & "(l.status,0)<>9) as limitamt " & _
                         " from accounts A,accounttype b,accountmaster am " & _
                         " left outer join accounts Ac on ac.Acno=am.DrServiceChgAcno " & _
                         "  left outer join accountmaster Nam on ac.Acno=Nam.Acno " & _
                         " where A.acno = am.acno And A.actype = b.code And A.CurrencyCode = b.CurrencyCode " & _
                         " and am.acno = A.acno and (" & GetIsNullForSQL() & "(A.status,0) <> 9 or A.status is null) and A.basetype in(4,5)  and  am.DrServiceChgAcno is not null " & _
                         " and A.acno between " & mStartAcNo & " and " & mEndAcNo & " "
            ' Head-office callers see every branch; any other branch code limits rows to that
            ' branch.
            If mbranchcode <> HOBRANCHCODE Then sSqlReport = sSqlReport & " and A.branchcode = " & mbranchcode

            DtReport = OpenDataTable(sSqlReport, "", True)
            ' The SQL text is logged only after the query has returned, so a query that throws is
            ' not logged here.
            Call AddToLog("getRefAccountBalance", sSqlReport)
            If DtReport.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                ' Report 10170 is loaded as the ReportFile type, unlike the CrystalReportFile type
                ' used by the other methods; if it cannot be loaded, the method reports no data.
                If clsReport.GetReport(10170, EnumClass.RptFileTypeEnum.ReportFile, True) Then
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    Try
                        With clsReport.m_Report
                            ' The header objects sit in section index 1 of the PageHeaderArea1
                            ' area. Any failure while setting them is swallowed, so a layout
                            ' missing one of them still returns the bound report.
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("UserId"), TextObject).Text = "User ID : " & userid & " / " & terminalid
                        End With
                    Catch ex As Exception
                    End Try

                    blndata = True
                Else
                    blndata = False
                    Return Nothing
                End If
            End If
            Return clsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRefAccountBalance", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Produces the term-deposit-by-cash listing from the stored procedure
    ''' LANVOVEX_REPEXCPDepositByCash, passing the same eleven inputs on either database plus the
    ''' name of the transaction table to read. Reporttype is sent to the procedure and also picks
    ''' the title.
    ''' </summary>
    Public Function GetTDByCashReport(ByRef blnRetun As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDepNo As Integer, ByVal mToDepNo As Integer, ByVal Reporttype As Int16, ByVal mWorkingDate As Date, ByVal FromDate As Date, _
                                            ByVal ToDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal mToBrCode As Integer = 0, Optional ByVal StrAcType As String = "") As ReportDocument
        Dim DtReport As New DataTable
        Dim DtTrnHistory As New DataTable
        Dim ssql As String = ""
        Dim ssql2 As String = ""
        Dim strTable As String = ""
        Dim clsReport As New clsCallReport
        Dim SqlCom As OracleCommand = Nothing
        Try
            ' The result and flag start at Nothing and False, so every early return leaves the
            ' flag False.
            GetTDByCashReport = Nothing
            blnRetun = False
            If clsReport.GetReport(10177, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then
                ' Later checks override earlier ones. A range inside one month and year that does
                ' not start on the working date reads that month's table. A range spanning months,
                ' or starting on the working date and ending later, keeps MonthlyTransactions. A
                ' single-day range on the working date reads DailyTransactions. With working date
                ' 25 March, 3 to 20 March reads March's table, while 25 to 25 March reads
                ' DailyTransactions.
                strTable = "MonthlyTransactions"
                If FromDate <> mWorkingDate And FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year Then
                    strTable = GetTrnMonthTableName(FromDate, True)
                End If
                If FromDate.Month <> ToDate.Month Then
                    strTable = "MonthlyTransactions"
                End If
                If FromDate = ToDate And FromDate = mWorkingDate Then
                    strTable = "DailyTransactions"
                End If

                If DBType = 2 Then
                    ' On Oracle, rows come back through the output ref cursor io_cv1 rather than
                    ' as a result set.
                    SqlCom = New OracleCommand
                    SqlCom.Parameters.Add("BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCom.Parameters.Add("FromDate", OracleType.DateTime).Value = FromDate
                    SqlCom.Parameters.Add("ToDate", OracleType.DateTime).Value = ToDate
                    SqlCom.Parameters.Add("ToBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCom.Parameters.Add("WorkingDate", OracleType.DateTime).Value = mWorkingDate
                    SqlCom.Parameters.Add("ReportType", OracleType.Number).Value = Reporttype
                    SqlCom.Parameters.Add("FromDepNo", OracleType.Number).Value = mFromDepNo
                    SqlCom.Parameters.Add("ToDepNo", OracleType.Number).Value = mToDepNo
                    SqlCom.Parameters.Add("FromAcNo", OracleType.Number).Value = mFromAcno
                    SqlCom.Parameters.Add("ToAcNo", OracleType.Number).Value = mToAcno
                    SqlCom.Parameters.Add("TableName", OracleType.VarChar).Value = strTable
                    SqlCom.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    DtReport = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDepositByCash", SqlCom, 0)
                Else
                    ' Twelve slots, 0 to 11: the eleven inputs in the same order as the Oracle
                    ' branch, plus a return-value slot. Deposit and account numbers are typed
                    ' Double here but Number on Oracle.
                    Dim DBCom(11) As SqlParameter
                    DBCom(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    DBCom(1) = GetDBParameterWithoutCMD("@FromDate", System.Data.DbType.DateTime, FromDate, ParameterDirection.Input)
                    DBCom(2) = GetDBParameterWithoutCMD("@ToDate", System.Data.DbType.DateTime, ToDate, ParameterDirection.Input)
                    DBCom(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    DBCom(4) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input)
                    DBCom(5) = GetDBParameterWithoutCMD("@ReportType", System.Data.DbType.Int16, Reporttype, ParameterDirection.Input)
                    DBCom(6) = GetDBParameterWithoutCMD("@FromDepNo", System.Data.DbType.Double, mFromDepNo, ParameterDirection.Input)
                    DBCom(7) = GetDBParameterWithoutCMD("@ToDepNo", System.Data.DbType.Double, mToDepNo, ParameterDirection.Input)
                    DBCom(8) = GetDBParameterWithoutCMD("@FromAcNo", System.Data.DbType.Double, mFromAcno, ParameterDirection.Input)
                    DBCom(9) = GetDBParameterWithoutCMD("@ToAcNo", System.Data.DbType.Double, mToAcno, ParameterDirection.Input)
                    DBCom(10) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, strTable, ParameterDirection.Input)
                    DBCom(11) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    DtReport = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositByCash", DBCom, False, 0, True)
                    DBCom = Nothing
                End If
                ' No rows returns Nothing, with blnRetun still False.
                If DtReport.Rows.Count <= 0 Then
                    Return Nothing
                Else
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    Try
                        With clsReport.m_Report
                            ' Only report types 1, 9 and 3 set a title; any other value keeps the
                            ' layout's own title text. Only FromDate appears in the title, not
                            ' ToDate.
                            Select Case Reporttype
                                Case 1
                                    CType(.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = "Term Deposit Opened By Cash" & " from the date : " & CDate(FromDate).ToString("dd/MM/yyyy")
                                Case 9
                                    CType(.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = "Term Deposit Closed By Cash" & " from the date : " & CDate(FromDate).ToString("dd/MM/yyyy")
                                Case 3
                                    CType(.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = "Term Deposit Renewed By Cash" & " from the date : " & CDate(FromDate).ToString("dd/MM/yyyy")
                            End Select
                            CType(.ReportDefinition.Sections(1).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                            ' The system date and time come from the machine clock, not from
                            ' mWorkingDate.
                            CType(.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), TextObject).Text = "System Dt: " & Today.ToString("dd/MM/yyyy") & " Time: " & TimeOfDay.ToString("HH:mm")
                            CType(.ReportDefinition.Sections(1).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                        End With
                    Catch ex As Exception

                    End Try
                    blnRetun = True
                End If
            End If
            ' Also reached when report 10177 failed to load, in which case blnRetun stays False.
            GetTDByCashReport = clsReport.m_Report
            DtReport = Nothing
            DtTrnHistory = Nothing
            clsReport = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTdExceptionalReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists fixed deposits placed between FromDate and ToDate together with their agent. Deposits
    ''' are inner-joined to BrokerMaster by agent code, so a deposit whose agent has no BrokerMaster
    ''' row is left out. A deposit counts if it is not in status 9, or if it is closed with a
    ''' closing date after its deposit date, which drops deposits closed on the day they were made.
    ''' </summary>
    Public Function GetFDAgentWiseReport(ByRef blnRetun As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDepNo As Integer, ByVal mToDepNo As Integer, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim DtReport As New DataTable
        Dim ssql As String
        Dim clsReport As New clsCallReport
        Dim strBuilder As New System.Text.StringBuilder
        Try
            blnRetun = False
            If clsReport.GetReport(13576, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then


                ' The account type must match both the deposit's scheme and the account's Actype,
                ' and currency codes are compared case-insensitively through Upper.
                strBuilder.Append(" select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, " & _
                                     " c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount, " & _
                                     " a.maturitydate,a.receiptnumber,a.depositnumber, " & _
                                     " c.openingdate,a.depositdate,c.ledger,b.code,b.CurrencyCode,a.agent,ag.Descr as AgentName " & _
                                     " from depositmaster a, BrokerMaster ag, accounttype b, accounts c " & _
                                     " Where a.agent=ag.code and b.code=c.Actype " & _
                                     " and  Upper(b.currencycode) =  Upper(c.currencycode) and a.acno = c.acno And a.scheme = b.Code " & _
                                     " and (" & GetIsNullForSQL() & "(a.status,0)<>9 or (a.status=9 and a.closingdate>a.depositdate))" & _
                                     " and a.depositdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' ")

                ' ssql holds the report title here, not SQL; it is extended with the account range
                ' when one is given.
                ssql = "Fix Deposit Agent wise from the date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
                If mBranchCode <> HOBRANCHCODE Then strBuilder.Append(" and a.branchcode = " & mBranchCode)

                ' The filter applies when either bound is positive, and both bounds are used as
                ' given: 100 and 200 adds "between 100 and 200". Zero on both skips the filter.
                If mFromAcno > 0 Or mToAcno > 0 Then
                    strBuilder.Append(" and a.acno between " & mFromAcno & " and " & mToAcno)
                    ssql = ssql & ", A/c No Between " & mFromAcno & " To " & mToAcno
                End If
                ' Deposit No------------------
                If mFromDepNo > 0 Or mToDepNo > 0 Then
                    ' The deposit-number filter follows the same rule but is not added to the
                    ' title.
                    strBuilder.Append(" and a.depositnumber between " & mFromDepNo & " and " & mToDepNo)
                End If
                ' Rows are sorted by deposit date, then account, then deposit number, which sets
                ' the order the report prints them in.
                strBuilder.Append(" order by a.depositdate,a.acno,a.depositnumber ")

                DtReport = OpenDataTable(strBuilder.ToString, "", True)
                If DtReport.Rows.Count <= 0 Then Return Nothing

                clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                Try
                    With clsReport.m_Report
                        ' to display the details on heading
                        CType(.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = ssql
                        ' These objects are looked up across the whole report definition rather
                        ' than in one section, and any failure to set them is swallowed.
                        CType(.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Dt: " & Today.ToString("dd/MM/yyyy") & " Time: " & TimeOfDay.ToString("HH:mm")
                        CType(.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User Id : " & UserId & "/" & TerminalId
                    End With
                Catch ex As Exception

                End Try
                blnRetun = True
            End If
            ' Also returned when report 13576 failed to load, with blnRetun still False.
            Return clsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDAgentWiseReport", g_modName, True)
        End Try
    End Function

#Region "UnAuthorised Transaction Listing"

    ''' <summary>
    ''' Lists every row of authotrnlist with no user, terminal or branch filter, ordered by account
    ''' and then record number. The inner join to transactiontype drops rows whose type code has no
    ''' match. mUserId and mTerminalId are used only in the header.
    ''' </summary>
    Public Function GetUnAuthorisedTrnList(ByRef blnData As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer) As ReportDocument
        Dim DtReport As DataTable = Nothing
        Dim sSqlReport As String = ""
        Dim clsReport As New clsCallReport
        Try
            sSqlReport = "select A.AcNo,A.name,A.recno,A.amount,A.crdr,A.type,A.chequenumber,A.particulars,A.opr, " & _
            "A.entrytime,A.entrynode,A.vouchertakenfrom,A.depositnumber,A.currencycode,A.currencyamount, " & _
            "A.currencyrate,T.Name from authotrnlist A ,transactiontype T where t.Code = A.Type order by A.AcNo,recno"
            DtReport = OpenDataTable(sSqlReport, "authotrnlist", True)

            If Not IsNothing(DtReport) AndAlso DtReport.Rows.Count > 0 Then
                ' blnData becomes True whenever rows exist, even if GetReport fails. These text
                ' objects are set outside any inner catch, so a missing one is raised through
                ' LANVOVEXError.
                If clsReport.GetReport(10173, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "UnAuthorised Transaction List"
                End If
                blnData = True
                Return clsReport.m_Report
            Else
                blnData = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedTrnList", g_modName, True)
        Finally
            DtReport = Nothing
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Get Table which has Loan account with their Over Due values
    ''' </summary>
    Public Function GetOverdueTable(ByVal mWorkingDate As Date, ByVal TerminalId As Integer, ByVal pStartAcno As Double, ByRef outLoanOverDue As Decimal, ByRef outLimitOverDue As Decimal) As DataTable
        ' Names the scratch table that is read back. The TerminalId suffix keeps terminals apart:
        ' terminal 7 gives #LoanOverDue7 on SQL Server and LoanOverDue7 otherwise. The # prefix
        ' makes it a SQL Server local temporary table, which only the session that created it can
        ' see.
        Dim Tablename As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Tablename = "#LoanOverDue" & TerminalId
            Else
                Tablename = "LoanOverDue" & TerminalId
            End If

            ' Start and end account are both pStartAcno, so the calculation covers that one
            ' account. outLoanOverDue and outLimitOverDue are passed straight through ByRef, so
            ' whatever that call sets reaches this method's caller.
            Call Loan_OverDue_Calculation_Table(pStartAcno, pStartAcno, outLoanOverDue, outLimitOverDue, 0, 0, 0, 0, 0, 0, 0, 0, 0, Nothing, 0, "", mWorkingDate, TerminalId, True, 0)

            ' The table is read before cleanup. On SQL Server the read must share the session that
            ' created the # table, which is why the connection is closed only in Finally.
            Return Me.OpenDataTable("select * from " & Tablename, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOverdueTable", g_modName, True)
        Finally
            ' Cleanup runs on success and on error. Other databases drop the per-terminal table so
            ' it does not remain, while on SQL Server closing the connection ends the session that
            ' owns the # table.
            If DBType <> EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Call DropTableExist(Tablename, True)
            Else
                cnClose()
            End If
        End Try
    End Function
End Class
