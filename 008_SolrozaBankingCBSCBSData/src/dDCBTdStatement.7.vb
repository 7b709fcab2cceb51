' Produces a two-sided account statement report and keeps the deposit-mapping tables used by
' deposit reports. GetStatementBothSide copies authorised transactions for a list of accounts and
' a date range into a work table. It splits that table into a deposit table and a withdrawal
' table, then pairs the two side by side in a "Statement" table keyed by a running Auto number,
' and binds the result to a Crystal report. These work tables are shared database tables with
' fixed names, so they are dropped before the run, created by CreateTable before rows are added,
' and dropped again in Finally. The remaining methods look up account base type, interest dates,
' fallback balances, and create, seed, read or replace DepositMapping rows.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSGen
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dDCBTdStatement
    Inherits clsCommon

#Region " Member Variables "
#End Region

#Region " Module Variables "
#End Region

#Region " Public Properties "
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns a date object, or DBNull.Value when no row exists, so callers must test for DBNull
    ''' before converting. The source table depends on whether GetBaseType reports a loan account.
    ''' </summary>
    Private Function GetIntRecDate(ByVal mAcno As Long)
        Dim rs As DataTable = New DataTable
        ' GetBaseType returns DBNull.Value for an unknown account number, and this comparison then
        ' sends it down the non-loan branch.
        If GetBaseType(mAcno) = BaseTypeEnum.LoanAccounts Then    'Loan Account
            ' Loan accounts take the PaymentDate from the first row the repayment schedule returns
            ' for this account.
            rs = OpenDataTable("select top 1 PaymentDate from LoanRepaymentsSchedule where acno=" & mAcno, "", True)
            If rs.Rows.Count <> 0 Then
                GetIntRecDate = rs.Rows(0)("PaymentDate")
            Else
                GetIntRecDate = DBNull.Value
            End If
        Else
            ' Any other account takes IntApplyDate from the first interest history row returned
            ' for the account.
            rs = OpenDataTable("select IntApplyDate from interestcalcHistory where acno=" & mAcno, "", True)
            If rs.Rows.Count <> 0 Then
                GetIntRecDate = rs.Rows(0)("IntApplyDate")
            Else
                GetIntRecDate = DBNull.Value
            End If
        End If
        rs = Nothing
    End Function
    ''' <summary>
    ''' Returns the Accounts.BaseType value for the account, or DBNull.Value when no account row
    ''' matches.
    ''' </summary>
    Private Function GetBaseType(ByVal mAcno As Long)
        Dim rs As DataTable = New DataTable
        rs = OpenDataTable("Select BaseType from Accounts where Acno=" & mAcno, "", True)
        If rs.Rows.Count <> 0 Then
            GetBaseType = rs.Rows(0)("BaseType")
        Else
            GetBaseType = DBNull.Value
        End If
    End Function
    ''' <summary>
    ''' Creates the Statement work table only when SysObjects lists no user table of that name. It
    ''' returns True after creating the table and False when the table already existed, and leaves
    ''' the existing table untouched in that case. Errors are wrapped by LANVOVEXError and rethrown.
    ''' </summary>
    Private Function CreateTable() As Boolean
        Dim rs As DataTable = New DataTable
        Try
            ' XType 'U' limits the lookup to user tables, so an object of another kind named
            ' Statement does not count as present.
            Dim sSql As String = "SELECT * FROM SysObjects WHERE XType='U' AND NAME='Statement' "
            If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                rs = OpenDataTable(sSql, "", True)
            Else
                rs = OpenDataTable(sSql, rs, "Statement", False)
            End If

            ' DropTableExist runs before CREATE TABLE here, so the create does not collide with a
            ' leftover table of the same name.
            If rs.Rows.Count = 0 Then
                DropTableExist("Statement", True)
                sSql = "CREATE TABLE [dbo].[Statement] ([Auto] [smallint] null," & _
                        "[RTrnDate] [Datetime] null,[PTrnDate] [Datetime] null, " & _
                        "[RParti] [Varchar](50) null,[PParti] [Varchar](50) null, " & _
                        "[Withdraw] [money] null,[Deposit] [Money] null)"
                If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                    ExecuteQuery(sSql, True, 180)
                Else
                    ExecuteQuery(sSql, False, 180)
                End If
            Else
                ' A False result means the caller fills whatever Statement table already exists.
                CreateTable = False
                Exit Function
            End If

            CreateTable = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTable", g_modName, True)
        End Try
        Return CreateTable
    End Function
    ''' <summary>
    ''' Builds the side-by-side statement report. blnData is set to True only when a report is
    ''' returned. In every other path (empty result, report not loaded, early exit) the function
    ''' returns Nothing and leaves blnData as the caller passed it. mFromAcType and mBranchId are
    ''' accepted but not read here.
    ''' </summary>
    Public Function GetStatementBothSide(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mFromAcType As Integer, ByVal mAcnostr As String, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim i, iWCnt, iDCnt As Integer
        Dim clsReport As clsCallReport
        Dim sSql As String = "" : Dim rsR As DataRow
        Dim rownum As Integer
        Dim rsDeposit, rsAccounts, rsStatement As DataTable
        Dim rsWithdraw As DataTable
        Dim sCommonTbl As String
        Dim sCommonTbl1 As String
        Dim rsappDate As DataTable
        clsReport = New clsCallReport
        'Check Either Daily OR Monhthly Table

        rsappDate = New DataTable
        rsStatement = New DataTable
        rsDeposit = New DataTable
        rsAccounts = New DataTable
        sCommonTbl = "Stat"
        Try
            ' Only a range that is exactly the working date on both ends reads Dailytransactions.
            ' Any other range, including a single earlier day, reads Monthlytransactions.
            If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
                sCommonTbl1 = "Dailytransactions"
            Else
                sCommonTbl1 = "Monthlytransactions"
            End If
            ' On SQL Server the work table becomes the session temporary table "#Stat". On other
            ' database types it stays the ordinary table "Stat".
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sCommonTbl = "#" & sCommonTbl
            End If

            ' Clears leftovers from earlier runs, because each later SELECT ... INTO fails if its
            ' target table already exists.
            DropTableExist("Stat", True)
            DropTableExist("Statement", True)
            DropTableExist("statDepo", True)
            DropTableExist("statWith", True)
            ' When DropTableExist reports True for the work table name, the method returns Nothing
            ' before any query runs.
            If (DropTableExist(sCommonTbl, True)) Then Exit Function

            ' crdr values below 4 fill Withdrawal and values above 3 fill Deposit, so each row has
            ' exactly one non-zero amount. Rows must be authorised, have status 0 and type below
            ' 26, and join to TrnRemitDetails on both Auto and Acno. Instruments listed in ibit
            ' with status 2 for the same account and ind other than 9 are left out. The account
            ' list is rebuilt by BuildAcnoList, so a malformed list throws before any query runs.
            sSql = "select D.acno,D.particulars,D.trnDate,D.crdr, " & _
                    " Withdrawal=case when D.crdr<4 then D.Amount else 0 end, " & _
                    " Deposit=case when D.crdr>3 then D.Amount else 0 end,T.instrumentnumber  into " & _
                    sCommonTbl & " from " & sCommonTbl1 & " D,TrnRemitDetails T " & _
                    " where D.Auto=T.Auto and D.Acno=T.Acno and D.authorised=1 and D.status=0 and D.type < 26 " & _
                    " and D.acno in (" & BuildAcnoList(mAcnostr) & ") " & _
                    " and D.trnDate between '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                    " and '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' and T.instrumentnumber not in (select ibitno from ibit where status = 2 and ibitcode=d.acno  and ind<>9) " & _
                    " order by d.trndate"
            If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                ExecuteQuery(sSql, True, 180)
            Else
                ExecuteQuery(sSql, False, 180)
            End If

            ' Deposits are stored negated, so a 500.00 deposit becomes -500.00 in statDepo, and
            ' the report's Deposit column shows negative amounts.
            sSql = "select acno,Trndate,Particulars,-deposit as Deposit into statDepo from " & sCommonTbl & " where Deposit>0 "
            If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                ExecuteQuery(sSql, True, 180)
            Else
                ExecuteQuery(sSql, False, 180)
            End If

            ' Withdrawals keep their sign. Rows with a zero withdrawal, which are deposit rows,
            ' are excluded.
            sSql = "select acno,Trndate,Particulars,Withdrawal into statWith from " & sCommonTbl & " where Withdrawal>0 "
            If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                ExecuteQuery(sSql, True, 180)
            Else
                ExecuteQuery(sSql, False, 180)
            End If
            ' The two counts pick which side drives the row numbering. The side with more rows, or
            ' deposits when the counts are equal, creates the rows, and the other side is written
            ' into existing rows.
            iDCnt = getRecCount("StatDepo")
            iWCnt = getRecCount("StatWith")
            rownum = 1
            ' The result is ignored. Statement was dropped above, so this normally creates a fresh
            ' empty table before it is opened for row adds.
            Call CreateTable()
            If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                rsStatement = OpenDataTable("select * from statement", "", True)
            Else
                rsStatement = OpenDataTable("select * from statement", rsStatement, "statement", False)
            End If
            ' Example: 3 deposits and 2 withdrawals. Deposits create rows Auto 1 to 3 in the R
            ' columns with the Deposit amount. The withdrawals then fill the P columns of Auto 1
            ' and 2, and row 3's P side stays null.
            If Val(iDCnt) >= Val(iWCnt) Then
                If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                    rsDeposit = OpenDataTable("select * from statDepo order by Trndate", "", True)
                Else
                    rsDeposit = OpenDataTable("select * from statDepo order by Trndate", rsDeposit, "statDepo", False)
                End If

                ' Rows are numbered from 1 in TrnDate order. The Auto values are what the later
                ' UPDATE statements match on.
                For i = 0 To rsDeposit.Rows.Count - 1
                    rsR = rsStatement.NewRow()
                    rsR("Auto") = rownum
                    ' The date is written as text in the SQL date format taken from
                    ' SQLDATEFORMAT(False), not as a Date value.
                    rsR("RTrnDate") = CDate(rsDeposit.Rows(i)("trndate")).ToString(SQLDATEFORMAT(False))
                    rsR("RParti") = rsDeposit.Rows(i)("Particulars")
                    rsR("Deposit") = rsDeposit.Rows(i)("Deposit")
                    rsStatement.Rows.Add(rsR)
                    rownum = rownum + 1
                Next
                ' Deposit rows must be saved before the withdrawal UPDATEs run, because those
                ' statements address the rows in the database by Auto.
                UpdateDataTableOpenConn(rsStatement)
                rownum = 1
                If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                    rsWithdraw = OpenDataTable("select * from statWith  order by Trndate", "", True)
                Else
                    rsWithdraw = OpenDataTable("select * from statWith  order by Trndate", rsWithdraw, "statWith", False)
                End If

                ' The i-th withdrawal by date goes to row Auto = i + 1. The rsR assignment is not
                ' used by the update, which is plain SQL.
                For i = 0 To rsWithdraw.Rows.Count - 1
                    rsR = rsStatement.Rows(i)
                    ' Single quotes in Particulars are doubled so the text stays inside the SQL
                    ' literal. Val turns the amount into a number for the statement.
                    sSql = "" & _
                        "Update statement set  pTrnDate ='" & CDate(rsWithdraw.Rows(i)("Trndate")).ToString(SQLDATEFORMAT(False)) & "'," & _
                        " pParti ='" & Replace(rsWithdraw.Rows(i)("Particulars").ToString, "'", "''") & "'," & _
                        " Withdraw =" & Val(rsWithdraw.Rows(i)("Withdrawal")) & "" & _
                        " where Auto=" & rownum
                    If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                        ExecuteQuery(sSql, True, 180)
                    Else
                        ExecuteQuery(sSql, False, 180)
                    End If
                    rownum = rownum + 1
                Next
            End If
            rownum = 1
            ' Mirror of the branch above for when withdrawals outnumber deposits. Withdrawals
            ' create rows and fill RTrnDate, RParti and Withdraw. Deposits then fill pTrnDate,
            ' pParti and Deposit. The amount columns keep their meaning, but the date and
            ' particulars sides swap.
            If Val(iDCnt) < Val(iWCnt) Then
                If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                    rsWithdraw = OpenDataTable("select * from statwith  order by Trndate", "", True)
                Else
                    rsWithdraw = OpenDataTable("select * from statwith  order by Trndate", rsWithdraw, "statwith", False)
                End If

                ' rownum was reset to 1 just before this branch, so numbering again starts at Auto
                ' 1.
                For i = 0 To rsWithdraw.Rows.Count - 1
                    rsR = rsStatement.NewRow()
                    rsR("Auto") = rownum
                    rsR("RTrnDate") = CDate(rsWithdraw.Rows(i)("trndate")).ToString(SQLDATEFORMAT(False))
                    rsR("RParti") = rsWithdraw.Rows(i)("Particulars")
                    rsR("Withdraw") = rsWithdraw.Rows(i)("Withdrawal")
                    rsStatement.Rows.Add(rsR)
                    rownum = rownum + 1
                Next
                UpdateDataTableOpenConn(rsStatement)
                rownum = 1
                If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                    rsDeposit = OpenDataTable("select * from statDepo  order by Trndate", "", True)
                Else
                    rsDeposit = OpenDataTable("select * from statDepo  order by Trndate", rsDeposit, "statDepo", False)
                End If

                ' Example: 1 deposit and 2 withdrawals. The single deposit updates Auto 1 only,
                ' and Auto 2 keeps its P side and Deposit null.
                For i = 0 To rsDeposit.Rows.Count - 1
                    rsR = rsStatement.Rows(i)
                    sSql = "" & _
                        "Update statement set  pTrnDate ='" & CDate(rsDeposit.Rows(i)("Trndate")).ToString(SQLDATEFORMAT(False)) & "'," & _
                        " pParti ='" & Replace(rsDeposit.Rows(i)("Particulars").ToString, "'", "''") & "'," & _
                        " Deposit  =" & Val(rsDeposit.Rows(i)("Deposit")) & _
                        " where Auto=" & rownum
                    If DBType = DataBaseTypeEnum.OLEDB Then 'oledb
                        ExecuteQuery(sSql, True, 180)
                    Else
                        ExecuteQuery(sSql, False, 180)
                    End If
                    rownum = rownum + 1
                Next
            End If

            ' Rows are ordered by pTrnDate and then Auto, so the report follows the order of the
            ' secondary side's dates.
            rsAccounts = OpenDataTable("select rtrndate,RParti,Deposit,pTrndate,pParti,Withdraw from statement order by ptrndate,auto", "", True)
            ' With no transactions in the range neither branch adds rows, so the function returns
            ' Nothing here and the Finally block still drops the work tables.
            If rsAccounts.Rows.Count <= 0 Then Exit Function
            ' When GetReport returns False, nothing is bound and the function returns Nothing with
            ' blnData unchanged.
            If clsReport.GetReport(11177, RptFileTypeEnum.Rpt_PDF, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(rsAccounts)
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Ms :8 Payable & Receivable Suspense As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                ' blnData and the return value are set together, only after the data source and
                ' the four text objects are filled.
                blnData = True
                GetStatementBothSide = clsReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementBothSide", g_modName, True)
        Finally
            ' Runs on success, early exit and error alike, so the named work tables do not survive
            ' the call.
            DropTableExist("Statement", True)
            DropTableExist("StatDepo", True)
            DropTableExist("StatWith", True)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a comma-separated account list using only parsed Long values. Each item has
    ''' surrounding spaces and then single quotes trimmed. For example, "'101', 102" becomes
    ''' "101,102".
    ''' </summary>
    Private Function BuildAcnoList(ByVal acnoList As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        ' An empty string, or a trailing comma, yields an empty part that fails to parse, so such
        ' lists throw rather than producing an empty IN list.
        For Each part As String In acnoList.Split(","c)
            Dim acno As Long
            ' One bad item rejects the whole list with ArgumentException, and no partial list is
            ' returned.
            If Not Long.TryParse(part.Trim().Trim("'"c), acno) Then
                Throw New ArgumentException("Invalid account number in list.", "acnoList")
            End If
            items.Add(acno.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Values are written with the invariant culture, so no locale digit grouping or symbols
        ' reach the SQL text.
        Return String.Join(",", items.ToArray())
    End Function
    ''' <summary>
    ''' Returns the row count of the named table. When the count is DBNull the function returns its
    ''' default of 0.
    ''' </summary>
    Private Function getRecCount(ByVal stateTable As String) As Integer
        Dim rstmp As DataTable = New DataTable
        rstmp = OpenDataTable("select count(*) as Rec from " & stateTable, "", True)
        ' A count query always returns one row, so Rows(0) is read without a row check.
        If Not IsDBNull(rstmp.Rows(0)("Rec")) Then getRecCount = Val(rstmp.Rows(0)("Rec"))
    End Function
    ''' <summary>
    ''' Returns a balance by trying up to four sources in turn and stopping at the first one that
    ''' yields a row. When none does, it returns 0. Srno = 1 picks the earliest matching row, and
    ''' any other value picks the latest.
    ''' </summary>
    Private Function GetClosingBal(ByVal AccountNumber As Long, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Srno As Integer) As Double
        Dim rsTrn As DataTable = New DataTable
        Dim sSql As String
        GetClosingBal = 0
        sSql = " Acno=" & AccountNumber & " AND MONTH(TrnDate) = " & Month(ToDate) & " AND year(Trndate)=" & Year(ToDate) & " AND TrnStatus=0 AND Authorised=1  ORDER BY Trndate, Desc"
        ' First attempt: a MonthlyTransactions OpeningBalance dated exactly ToDate with status 0
        ' and authorised.
        If Srno = 1 Then
            sSql = "SELECT TOP 1 OpeningBalance FROM MonthlyTransactions WHERE  Acno=" & AccountNumber & " AND TrnDate='" & ToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                        " AND Status=0 AND Authorised=1 ORDER BY TrnDate asc"
        Else
            sSql = "SELECT TOP 1 OpeningBalance FROM MonthlyTransactions WHERE  Acno=" & AccountNumber & " AND TrnDate='" & ToDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                        " AND Status=0 AND Authorised=1 ORDER BY TrnDate Desc"
        End If

        rsTrn = OpenDataTable(sSql, "", True)
        ' The value is assigned straight to a Double, so a DBNull OpeningBalance would fail the
        ' conversion rather than fall through to the next source.
        If rsTrn.Rows.Count > 0 Then
            GetClosingBal = rsTrn.Rows(0)("OpeningBalance")
            rsTrn = Nothing
            Exit Function
        Else
            ' Second attempt widens to months at or after ToDate's month in years at or after
            ' FromDate's year. With Srno = 1 the query also requires a date after ToDate and takes
            ' the earliest row. Otherwise it takes the latest row in that window.
            If Srno = 1 Then
                sSql = "SELECT TOP 1 OpeningBalance FROM MonthlyTransactions WHERE  Acno=" & AccountNumber & " AND MONTH(TrnDate) >= " & Month(ToDate) & " and trndate>'" & ToDate.ToString(SQLDATEFORMAT(False)) & "' AND Year(TrnDate) >=" & Year(FromDate) & " AND Status=0 AND Authorised=1 ORDER BY TrnDate asc"
            Else
                sSql = "SELECT TOP 1 OpeningBalance FROM MonthlyTransactions WHERE  Acno=" & AccountNumber & " AND MONTH(TrnDate) >= " & Month(ToDate) & " AND Year(TrnDate) >=" & Year(FromDate) & " AND Status=0 AND Authorised=1 ORDER BY TrnDate desc"
            End If
            rsTrn = OpenDataTable(sSql, "", True)
            If rsTrn.Rows.Count > 0 Then
                GetClosingBal = rsTrn.Rows(0)("OpeningBalance")
                rsTrn = Nothing
                Exit Function
            Else
                ' Third attempt: any authorised, status-0 DailyTransactions row for the account,
                ' with no date filter.
                sSql = "SELECT TOP 1 OpeningBalance FROM DailyTransactions WHERE  Acno=" & AccountNumber & " AND Status=0 AND Authorised=1 "
                rsTrn = OpenDataTable(sSql, "", True)
                If rsTrn.Rows.Count > 0 Then
                    GetClosingBal = rsTrn.Rows(0)("OpeningBalance")
                    rsTrn = Nothing
                    Exit Function
                Else
                    ' Last resort: the sum of RBal, PClg and IntAccum from AccountMaster, skipping
                    ' rows with status 9.
                    sSql = "SELECT RBal+PClg+IntAccum FROM AccountMaster WHERE  Acno=" & AccountNumber & " AND Status<>9 "
                    rsTrn = OpenDataTable(sSql, "", True)
                    If rsTrn.Rows.Count > 0 Then
                        GetClosingBal = rsTrn.Rows(0).Item(0)
                        rsTrn = Nothing
                        Exit Function
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' With crtbl = 1 it ensures DepositMapping exists and holds rows, and returns True. With crtbl
    ''' = 2 it creates DepositReportDetails and returns True. Any other value does nothing and
    ''' returns False.
    ''' </summary>
    Public Function NewDepCreateTable(ByVal crtbl As Integer) As Boolean
        Dim rstmptbl As DataTable = New DataTable
        Dim rsr As DataRow = Nothing, sSql As String
        ' A DepositMapping table that already contains rows is left untouched, so user mappings
        ' survive repeated calls.
        If crtbl = 1 Then
            sSql = "select * from sysobjects where name = 'DepositMapping'"
            rstmptbl = OpenDataTable(sSql, "", True)
            ' The sysobjects lookup matches by name only, without checking the object type.
            If rstmptbl.Rows.Count = 0 Then
                sSql = "CREATE TABLE DepositMapping([auto] [int], " & _
                    "[Name] [varchar] (200), [map1] [numeric] (18,0),[map2] [numeric] (18,0),[map3] [numeric] (18,0),[map4] [numeric] (18,0))"
                ExecuteQuery(sSql, True, 180)
                rstmptbl = Nothing
                sSql = "select * from DepositMapping"
                rstmptbl = OpenDataTable(sSql, "DepositMapping", True)
                Dim i As Integer
                ' Seeds nine categories with Auto 1 to 9 and all four map columns set to 0. The
                ' same seed is repeated in the branch below.
                For i = 1 To 9
                    rsr = rstmptbl.NewRow()
                    rsr("Auto") = i
                    If i = 1 Then
                        rsr("Name") = "Current Deposit"
                    ElseIf i = 2 Then
                        rsr("Name") = "Saving Deposit"
                    ElseIf i = 3 Then
                        rsr("Name") = "Fix Deposit"
                    ElseIf i = 4 Then
                        rsr("Name") = "Double Deposit"
                    ElseIf i = 5 Then
                        rsr("Name") = "Recurring Deposit"
                    ElseIf i = 6 Then
                        rsr("Name") = "Call Deposit"
                    ElseIf i = 7 Then
                        rsr("Name") = "Matured Fixed Deposit"
                    ElseIf i = 8 Then
                        rsr("Name") = "Rovollving Fund Of Socs Deposit"
                    ElseIf i = 9 Then
                        rsr("Name") = "Other Deposit"
                    End If
                    rsr("map1") = 0
                    rsr("map2") = 0
                    rsr("map3") = 0
                    rsr("map4") = 0
                    rstmptbl.Rows.Add(rsr)
                Next
                UpdateDataTable(rstmptbl)
            Else
                ' The table exists, so it is seeded only when it has no rows.
                sSql = "select * from DepositMapping"
                rstmptbl = OpenDataTable(sSql, "DepositMapping", True)
                ' An empty table gets the same nine default rows as a newly created one.
                If rstmptbl.Rows.Count = 0 Then
                    Dim i As Integer
                    For i = 1 To 9
                        rsr = rstmptbl.NewRow()
                        rsr("Auto") = i
                        If i = 1 Then
                            rsr("Name") = "Current Deposit"
                        ElseIf i = 2 Then
                            rsr("Name") = "Saving Deposit"
                        ElseIf i = 3 Then
                            rsr("Name") = "Fix Deposit"
                        ElseIf i = 4 Then
                            rsr("Name") = "Double Deposit"
                        ElseIf i = 5 Then
                            rsr("Name") = "Recurring Deposit"
                        ElseIf i = 6 Then
                            rsr("Name") = "Call Deposit"
                        ElseIf i = 7 Then
                            rsr("Name") = "Matured Fixed Deposit"
                        ElseIf i = 8 Then
                            rsr("Name") = "Rovollving Fund Of Socs Deposit"
                        ElseIf i = 9 Then
                            rsr("Name") = "Other Deposit"
                        End If
                        rsr("map1") = 0
                        rsr("map2") = 0
                        rsr("map3") = 0
                        rsr("map4") = 0
                        rstmptbl.Rows.Add(rsr)
                    Next
                    UpdateDataTable(rstmptbl)
                End If
            End If
            NewDepCreateTable = True
        ElseIf crtbl = 2 Then
            ' Four party groups (AGENST, OTHERCOOP, INSTITUTION, INDIVIDUAL) each get the same six
            ' columns: opening and closing account counts, opening balance, received, withdrawal
            ' and closing balance.
            sSql = "CREATE TABLE DepositReportDetails(" & _
                        "[GroupHead] [varchar] (200)," & _
                        "[Descr] [Varchar] (200)," & _
                        "[NoAcOpeningAGENST] [int]," & _
                        "[NoAcClosingAGENST] [int]," & _
                        "[OpBalanceAGENST] [money]," & _
                        "[ReceivedAGENST] [money]," & _
                        "[WithdrawalAGENST] [money]," & _
                        "[CLBalanceAGENST] [money]," & _
                        "[NoAcOpeningOTHERCOOP] [int]," & _
                        "[NoAcClosingOTHERCOOP] [int]," & _
                        "[OpBalanceOTHERCOOP] [money]," & _
                        "[ReceivedOTHERCOOP] [money]," & _
                        "[WithdrawalOTHERCOOP] [money]," & _
                        "[CLBalanceOTHERCOOP] [money]," & _
                        "[NoAcOpeningINSTITUTION] [int]," & _
                        "[NoAcClosingINSTITUTION] [int]," & _
                        "[OpBalanceINSTITUTION] [money]," & _
                        "[ReceivedINSTITUTION] [money]," & _
                        "[WithdrawalINSTITUTION] [money]," & _
                        "[CLBalanceINSTITUTION] [money]," & _
                        "[NoAcOpeningINDIVIDUAL] [int]," & _
                        "[NoAcClosingINDIVIDUAL] [int]," & _
                        "[OpBalanceINDIVIDUAL] [money]," & _
                        "[ReceivedINDIVIDUAL] [money]," & _
                        "[WithdrawalINDIVIDUAL] [money]," & _
                        "[CLBalanceINDIVIDUAL] [money])"
            ExecuteQuery(sSql, True, 180)
            NewDepCreateTable = True
        End If
    End Function
    ''' <summary>
    ''' Returns only auto and name, ordered by auto, without the map columns.
    ''' </summary>
    Public Function getDepositMapping() As DataTable
        Dim sSql As String
        Dim rsTmp As DataTable = New DataTable
        Try
            sSql = "select auto,name from DepositMapping order by auto"
            rsTmp = OpenDataTable(sSql, "", True)
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDepositMapping", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' code = 0 returns every mapping with its four map columns. Any other code returns all columns
    ''' of the row whose Auto equals code, which is empty when no such row exists.
    ''' </summary>
    Public Function getDepMap(Optional ByVal code As Integer = 0) As DataTable
        Dim rsTmp As DataTable = New DataTable
        Dim sSql As String
        Try
            If code = 0 Then
                sSql = "select auto,name,Map1,Map2,Map3,Map4 from DepositMapping order by auto"
            Else
                sSql = "select * from DepositMapping Where Auto =" & code & " Order by Auto"
            End If
            rsTmp = OpenDataTable(sSql, "", True)
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDepMap", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every DepositReportDetails row in no set order.
    ''' </summary>
    Public Function getDepReportDtl() As DataTable
        Dim sSql As String
        Dim rsTmp As DataTable = New DataTable
        Try
            sSql = "select * from DepositReportDetails"
            rsTmp = OpenDataTable(sSql, "", True)
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDepReportDtl", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Replaces all DepositMapping rows with the rows of mdt and returns True. An mdt with no rows
    ''' leaves the table empty.
    ''' </summary>
    Public Function UpdateNewDeposit(ByVal mdt As DataTable) As Boolean
        Dim rsUpd As DataTable = Nothing
        Dim i As Integer
        Dim sSql As String
        Try
            ' The whole table is cleared first, so mdt must carry every mapping to keep, not just
            ' the changed rows.
            sSql = "DELETE FROM DepositMapping "
            ExecuteQuery(sSql, True, 180)
            For i = 0 To mdt.Rows.Count - 1
                ' Name has its quotes doubled. Auto and the map values are concatenated as they
                ' are, so they must be numeric for the INSERT to succeed.
                sSql = "INSERT INTO DepositMapping (auto,name,Map1,Map2,Map3,Map4) " & _
                        "VALUES (" & mdt.Rows(i)("Auto") & ",'" & Replace(mdt.Rows(i)("Name").ToString, "'", "''") & "'," & mdt.Rows(i)("Map1") & "," & mdt.Rows(i)("Map2") & _
                        "," & mdt.Rows(i)("Map3") & "," & mdt.Rows(i)("Map4") & ")"
                ExecuteQuery(sSql, True, 180)
            Next
            ' Reached only after every INSERT has run. Any error is wrapped by LANVOVEXError and
            ' rethrown, and the rows deleted or inserted before it stay as they are.
            UpdateNewDeposit = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNewDeposit", g_modName, True)
        End Try
    End Function
#End Region

#Region " Public Methods "
#End Region

#Region " Constructors "
#End Region

#Region " Destructors "
#End Region
End Class
