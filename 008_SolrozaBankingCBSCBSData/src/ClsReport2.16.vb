' Builds a Crystal "fall back" report over a range of account numbers in one of three layouts
' chosen by mBDW: 1 and 3 sum balances and interest per account next to the GL balance, and 2
' lists each account's details with its limit totals. GetFallBack first builds SQL text from the
' filters. It then loads the report template through clsCallReport, or uses the passed mReport
' when pIsDirectReport is set. It fills a DataTable through OpenDataTable, binds it to the
' report's first table and writes the heading text objects. When Trndate differs from the working
' date, the main query is first written into a temp table. A second query then takes that day's
' ClosingBalance from the balances table in place of the live balance.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Report"

    ''' <summary>
    ''' Returns the filled ReportDocument, or Nothing when the range is reversed, the template is
    ''' not retrieved or no rows match. blnData is set False only on the no-rows path and True on
    ''' success. The other early exits leave blnData as the caller passed it, so callers should
    ''' check the return value as well.
    ''' </summary>
    Public Function GetFallBack(ByRef blnData As Boolean, ByVal showzero As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal mStatus As Short, ByVal mBDW As Short, ByVal mBalance As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal isSummary As Boolean = False, Optional ByVal pRemoveAccum As Boolean = False, Optional ByVal Trndate As Date = Nothing, Optional ByVal WithClose As Long = 1, Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As ReportDocument = Nothing, Optional ByVal mByteReportType As Byte = 0) As ReportDocument

        Dim mSql As String = ""
        Dim blnReterival As Boolean
        Dim oReport As ReportDocument
        Dim CallReport As New clsCallReport
        Dim strHaving As String = ""
        Dim dt As New DataTable
        Dim sstatus As String = ""
        Dim srecabsttype As String
        Dim strBalance As String
        Dim strshowzero As String
        ' Set when a historic Trndate is requested; it switches every layout to the
        ' temp-table-then-balances path.
        Dim bIsFiltered As Boolean = False
        Dim mFilterstr As String = ""
        ' Name of the intermediate table used by the SELECT INTO and by the later join with
        ' balances.
        Dim TRNDATESTR As String

        Try

            ' The "#" prefix makes SQL Server create a session-local temporary table. Other
            ' databases get an ordinary table named Temp1, which is why the non-SQL-Server paths
            ' drop it explicitly.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                TRNDATESTR = "#Temp1"
            Else
                TRNDATESTR = "Temp1"
            End If

            ' Trndate defaults to Nothing, so historic mode starts only when a date is passed and
            ' GetDateForDB renders it differently from mWorkingDate. For example, working date
            ' 31/03 with Trndate 15/03 on SQL Server sets mFilterstr to " Into #Temp1", turning
            ' the main query into SELECT ... INTO #Temp1 FROM ....
            If Trndate <> Nothing Then
                If GetDateForDB(mWorkingDate) <> GetDateForDB(Trndate) Then
                    bIsFiltered = True
                    mFilterstr = " Into " & TRNDATESTR
                End If
            End If

            ' Clears any table left from an earlier run, so the SELECT INTO below can create it
            ' again.
            DropTableExist(TRNDATESTR, True)

            oReport = Nothing
            ' A reversed range returns Nothing without touching blnData; the Finally block still
            ' runs.
            If mStartAcNo > mEndAcNo Then Exit Function

            ' Hides accounts whose summed clear balance and pending clearing are both zero. For
            ' example, balance 0 with pending clearing 500 is kept, while 0 and 0 is dropped. The
            ' HAVING clause is used only by layouts 1 and 3.
            If showzero = False Then
                strHaving = " having (sum(a.clearbalance) <>0  or sum(a.pendingclg) <> 0)"
            End If

            ' Heading text only; a status code not listed here leaves sstatus empty.
            If mStatus = 1 Then
                sstatus = "For Operative"
            ElseIf mStatus = 2 Then
                sstatus = "For In-Operative"
            ElseIf mStatus = 3 Then
                sstatus = "For Dormant"
            ElseIf mStatus = 7 Then
                sstatus = "For WithdrawalStopped"
            ElseIf mStatus = 8 Then
                sstatus = "For OperationsStopped"
            ElseIf mStatus = 9 Then
                sstatus = "For Closed"
            ElseIf mStatus = 4 Then
                sstatus = "For SuitFile"
            ElseIf mStatus = 5 Then
                sstatus = "For Decree"
            ElseIf mStatus = 10 Then
                sstatus = "For Frozen"
            ElseIf mStatus = -1 Then
                sstatus = " For All"
            End If

            ' For an mBDW outside 1 to 3, srecabsttype stays Nothing and concatenates as empty
            ' text in the heading.
            If mBDW = 1 Then
                srecabsttype = "Balance"
            ElseIf mBDW = 2 Then
                srecabsttype = "Details"
            ElseIf mBDW = 3 Then
                srecabsttype = "Interest"
            End If

            If mBalance = 1 Then
                strBalance = "With Clearing"
            ElseIf mBDW = 2 Then
                strBalance = "without Clearing"
            End If

            If showzero = True Then
                strshowzero = "With Zero Balance"
            ElseIf mBDW = 2 Then
                strshowzero = "without Zero Balance"
            End If

            ' Heading for layouts 1 and 3. For example, currency INR, mBDW 1 and range 1001 to
            ' 1050 gives "Fall back Report For Currencycode INR with Balance ... Account From A/c
            ' No:1001 To 1050 ...". The working date is appended when the heading is written into
            ' the report.
            Dim strCurrcode As String = "Fall back Report For Currencycode " & mCurrencyCode & " with " & srecabsttype & " " & strBalance & " " & sstatus & " Account From A/c No:" & mStartAcNo & " To " & mEndAcNo & " " & strshowzero & ""

            'Select the products
            If mBDW = 1 Or mBDW = 3 Then
                'Select the products
                mSql = "select A.Acno, GLPL.CLEARBALANCE GLBAL, sum(a.clearbalance) " & IIf(pRemoveAccum, "+ sum(a.accumulatedint)", "") & " as rbal, c.ledger, b.code, b.alphacode ACCOUNTNAME, " _
                       & " sum(a.pendingclg) as pclg, sum(a.freezingamount) as freezamt, sum(a.crinterest) as intcr, " _
                       & " sum(a.drinterest) as intdr, sum(a.penalinterest) as intpnl, sum(a.agclginterest) as intag, " _
                       & " sum(a.accumulatedint) as intaccum, sum(a.interestind7) as intind7 " & mFilterstr _
                       & " from accountmaster a, accounttype b, accounts c, GLPL  " _
                       & " where a.acno between " & mStartAcNo & " and " & mEndAcNo _
                       & " and a.acno = c.acno and c.actype = b.code " _
                       & " and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) " _
                       & " AND B.GLACCOUNTNUMBER = GLPL.ACNO "

                ' The query above sums per account. GLBAL is the GL account's CLEARBALANCE,
                ' reached through the account type's GLACCOUNTNUMBER. With pRemoveAccum, rbal also
                ' adds accumulated interest: clear balance 1000 plus accumulated 25 gives 1025.
                ' The currency code is uppercased and its single quotes are doubled, so "inr"
                ' matches as 'INR'.
                If mCurrencyCode <> "" Then
                    mSql = mSql & " and UPPER(b.currencycode) in ('" & mCurrencyCode.ToUpper().Replace("'", "''") & "') "
                End If

                ' mStatus -1, or any code not listed, adds no status condition, so every status is
                ' included.
                Select Case mStatus
                    Case 1
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.Regular
                    Case 2
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.InOperativeAccount
                    Case 3
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.dormantAccounts
                    Case 7
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.WithdrawalStopped
                    Case 8
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.OperationsStopped
                    Case 9
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.AccountClosed
                    Case 4
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.SuitFile
                    Case 5
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.Decree
                    Case 10
                        mSql = mSql & " and c.status = " & EnumClass.AccountStatusEnum.Frozen
                End Select

                ' WithClose 0 excludes status 9 rows on top of any status filter chosen above.
                If WithClose = 0 Then
                    mSql &= " and c.status <> 9"
                End If

                ' Outside the head-office branch, the report is limited to the caller's branch;
                ' the head office sees every branch.
                If mBranchCode <> HOBRANCHCODE Then
                    mSql = mSql & " and a.branchcode = " & mBranchCode
                End If

                ' GLPL.CLEARBALANCE must be grouped because it is selected without an aggregate.
                mSql = mSql & " group by a.acno, c.ledger, b.code, b.alphacode,GLPL.CLEARBALANCE "


                ' HAVING and ORDER BY are appended only when zero rows are hidden; with showzero
                ' True, no ORDER BY is added.
                If showzero = False Then
                    mSql = mSql & strHaving & " order by a.acno,c.ledger,b.code, b.alphacode"
                End If

            End If

            ' sstatus is reassigned here after the layout 1 and 3 heading was already built, so
            ' only the detail heading rebuilt below reads this value.
            Select Case mStatus
                Case mStatus = EnumClass.AccountStatusEnum.Regular
                    sstatus = " For Operative "
                Case mStatus = EnumClass.AccountStatusEnum.InOperativeAccount
                    sstatus = " For In-Operative "
                Case mStatus = EnumClass.AccountStatusEnum.dormantAccounts
                    sstatus = " For Dormant "
                Case mStatus = EnumClass.AccountStatusEnum.WithdrawalStopped
                    sstatus = " For WithdrawalStopped "
                Case mStatus = EnumClass.AccountStatusEnum.OperationsStopped
                    sstatus = " For OperationsStopped "
                Case mStatus = EnumClass.AccountStatusEnum.AccountClosed
                    sstatus = " For Closed "
                Case mStatus = EnumClass.AccountStatusEnum.SuitFile
                    sstatus = " For SuitFile "
                Case mStatus = EnumClass.AccountStatusEnum.Decree
                    sstatus = " For Decree "
                Case mStatus = EnumClass.AccountStatusEnum.Frozen
                    sstatus = " For Frozen "
                Case mStatus = -1
                    sstatus = " For All "
            End Select

            ' With pIsDirectReport, the caller's mReport is used as already loaded. Otherwise the
            ' template for mBDW 1, 2 or 3 (ids 64, 65, 66) is loaded through clsCallReport, and
            ' its m_Report replaces mReport.
            If pIsDirectReport Then
                blnReterival = True
            Else
                Select Case mBDW
                    Case 1
                        blnReterival = CallReport.GetReport(64, 1, True)
                    Case 2
                        CallReport.GetReport(65, 1, True)
                    Case 3
                        CallReport.GetReport(66, 1, True)
                End Select

                mReport = CallReport.m_Report
            End If

            'Retrieve the recordset based on the selected Product
            If mBDW = 1 Then
                ' Without a retrieved template, the function exits and returns Nothing.
                If (blnReterival = True) Then
                    ' ExecuteQuery runs the SELECT INTO to store the summed rows. The replacement
                    ' query reads them back and takes both GLBAL and rbal from the balances row
                    ' for Trndate, with pending clearing forced to 0. An account with no balances
                    ' row on that date gets a null balance in this layout.
                    If bIsFiltered = True Then
                        If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                            ExecuteQuery(mSql, False, 180)
                        Else
                            ExecuteQuery(mSql, True, 180)
                        End If

                        mSql = " SElect a.Acno,b.ClosingBalance as GLBAL,b.ClosingBalance as rbal,a.ledger,a.code,a.ACCOUNTNAME, 0 as pclg,a.freezamt ,a.intcr,a.intdr,a.intpnl,a.intag,a.intaccum,a.intind7 " _
                                       & "from " & TRNDATESTR & " a Left Outer Join balances b on (a.acno = b.acno and b.TrnDate = '" & GetDateStringForSQL(Trndate, False) & "') "
                    End If
                    ' Logs the SQL actually executed, tagged with the layout number.
                    AddToLog("GetFallBack-" & mBDW, mSql)
                    ' The temp table is dropped straight after reading because the data now lives
                    ' in dt. The boolean passed differs by database in the same way as for
                    ' ExecuteQuery.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        dt = OpenDataTable(mSql, "", False)
                        If bIsFiltered = True Then
                            DropTableExist(TRNDATESTR, False)
                        End If
                    Else
                        dt = OpenDataTable(mSql, "", True)
                        If bIsFiltered = True Then
                            DropTableExist(TRNDATESTR, True)
                        End If
                    End If
                    ' An empty result is reported through blnData False and a Nothing return
                    ' instead of an empty report.
                    If dt.Rows.Count <= 0 Then
                        blnData = False
                        oReport = Nothing
                        Exit Function
                    End If
                    ' The template's first table must have columns matching the aliases selected
                    ' above (Acno, GLBAL, rbal, ledger and so on).
                    mReport.Database.Tables(0).SetDataSource(dt)
                    ' Layout settings address formula index 5 and text objects by name. The first
                    ' missing object throws, and the empty Catch skips the remaining settings
                    ' instead of failing the report.
                    Try
                        ' The Short mBalance is converted to formula text, so 1 becomes "1".
                        mReport.DataDefinition.FormulaFields(5).Text = mBalance
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The footer combines the working date with the machine's current clock
                        ' time.
                        CType(mReport.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strCurrcode & mWorkingDate.ToString("dd/MM/yyyy")

                        ' Only this layout sets @blnSectionSupp, and only when a summary is
                        ' requested.
                        If isSummary = True Then
                            mReport.DataDefinition.FormulaFields("@blnSectionSupp").Text = 1
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    Exit Function
                End If
            ElseIf mBDW = 3 Then
                If (blnReterival = True) Then
                    If bIsFiltered = True Then
                        If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                            ExecuteQuery(mSql, False, 180)
                        Else
                            ExecuteQuery(mSql, True, 180)
                        End If

                        ' Unlike layout 1, missing balances rows are turned into 0 through the
                        ' database's null function. For example, an account absent from balances
                        ' for 15/03 shows a balance of 0.
                        mSql = " SElect a.Acno," & GetIsNullForSQL() & "(b.ClosingBalance,0) as GLBAL," & GetIsNullForSQL() & "(b.ClosingBalance,0) as rbal,a.ledger,a.code,a.ACCOUNTNAME, 0 as pclg,a.freezamt ,a.intcr,a.intdr,a.intpnl,a.intag,a.intaccum,a.intind7 " _
                                       & "from " & TRNDATESTR & " a Left Outer Join balances b on (a.acno = b.acno and b.TrnDate = '" & GetDateStringForSQL(Trndate, False) & "') "
                    End If
                    AddToLog("GetFallBack-" & mBDW, mSql)
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        dt = OpenDataTable(mSql, "", False)
                        If bIsFiltered = True Then
                            DropTableExist(TRNDATESTR, False)
                        End If
                    Else
                        dt = OpenDataTable(mSql, "", True)
                        If bIsFiltered = True Then
                            DropTableExist(TRNDATESTR, True)
                        End If
                    End If
                    If dt.Rows.Count <= 0 Then
                        blnData = False
                        oReport = Nothing
                        Exit Function
                    End If
                    mReport.Database.Tables(0).SetDataSource(dt)

                    ' This formula assignment sits outside the inner Try. A template without
                    ' formula index 3 therefore throws to the outer Catch and fails the whole
                    ' call.
                    mReport.DataDefinition.FormulaFields(3).Text = mBalance

                    Try
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(mReport.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strCurrcode & mWorkingDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try
                Else
                    Exit Function
                End If

            ElseIf mBDW = 2 Then
                ' Condition applied to the limitaccount subqueries to decide which limit rows are
                ' counted.
                Dim strstatuscond As String
                ' The detail heading is rebuilt without the clearing text and reads sstatus as
                ' left by the second Select Case.
                strCurrcode = ("Fall back Report For Currencycode " & mCurrencyCode & " with " & srecabsttype & " " & sstatus & " Account From A/c No:" & mStartAcNo & " To " & mEndAcNo & " " & strshowzero & "")
                If (blnReterival = True) Then
                    ' With WithClose 0, only limit rows whose status is not 9 are counted; a null
                    ' status is treated as 0.
                    If WithClose = 0 Then
                        strstatuscond = " and " & GetIsNullForSQL() & "(b.Status,0) <> 9 "
                    Else

                        ' For an account whose own status is 9, the CASE yields -1, so all its
                        ' limit rows count. For other accounts, limit rows with status 9 are
                        ' skipped. Example: a status 9 account with a status 9 limit gives -1 <>
                        ' 9, so it is counted.
                        strstatuscond = " and (Case " & GetIsNullForSQL() & "(d.status,0) when 9 then   -1  else " & GetIsNullForSQL() & "(b.Status,0) end) <> 9 "
                    End If
                    ' One row per account with no grouping. limit and drpower are sums over
                    ' qualifying limitaccount rows, and lrdate is the earliest renewal date.
                    ' Limits of 50000 and 20000 give limit 70000; with no qualifying rows, all
                    ' three are null.
                    mSql = "select c.alphacode, a.acno, d.name, a.penalinterest, a.interestind7, d.status, " _
                              & " a.clearbalance as rbal, a.pendingclg as pclg, a.draftclg as dclg, " & GetIsNullForSQL() & "(a.accumulatedint,0) as accumulatedint , " _
                              & "  a.crinterest as intcr, a.drinterest as intdr, a.penalinterest as intpnl, a.agclginterest as intag, " _
                              & " e.freezingind, a.freezingamount, f.descr as RecStatus, " _
                              & " (select sum(b.amount)from limitaccount b where a.acno=b.acno " & strstatuscond & " ) as limit, " _
                              & " (select sum(b.drawingpower) from limitaccount b where a.acno=b.acno " & strstatuscond & ")as drpower, " _
                              & " (select min(b.renewaldate) from limitaccount b where a.acno=b.acno " & strstatuscond & " )as lrdate " & mFilterstr _
                              & "  from accountmaster a, accounttype c, accounts d, accountcodes e, accountstatus f " _
                              & " where a.acno = d.acno and a.acno = e.acno and d.actype = c.code and UPPER(d.CurrencyCode) = UPPER(c.CurrencyCode) " _
                              & " and d.status = f.code and a.acno between " & mStartAcNo & " and " & mEndAcNo
                    ' Same uppercase and quote-doubling rule as the summary query.
                    If mCurrencyCode <> "" Then
                        mSql = mSql & " and UPPER(d.currencycode) in ('" & mCurrencyCode.ToUpper().Replace("'", "''") & "') "
                    End If
                    If WithClose = 0 Then
                        mSql &= " and d.status <> 9"
                    End If
                    ' Each listed status appends its filter plus an ORDER BY on ledger and account
                    ' number. For -1 or an unlisted code, rows are neither filtered by status nor
                    ' ordered.
                    Select Case mStatus
                        Case 1
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.Regular & " order by d.ledger,a.acno"
                        Case 2
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.InOperativeAccount & " order by d.ledger,a.acno"
                        Case 3
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.dormantAccounts & " order by d.ledger,a.acno"
                        Case 7
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.WithdrawalStopped & " order by d.ledger,a.acno"
                        Case 8
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.OperationsStopped & " order by d.ledger,a.acno"
                        Case 9
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.AccountClosed & " order by d.ledger,a.acno"
                        Case 4
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.SuitFile & " order by d.ledger,a.acno"
                        Case 5
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.Decree & " order by d.ledger,a.acno"
                        Case 10
                            mSql = mSql & " and d.status = " & EnumClass.AccountStatusEnum.Frozen & " order by d.ledger,a.acno"
                    End Select

                    ' Historic detail path: rows go into the temp table first. The replacement
                    ' query then takes rbal from that day's ClosingBalance (0 when absent) and
                    ' sets pending and draft clearing to 0.
                    If bIsFiltered = True Then
                        If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                            ExecuteQuery(mSql, False, 180)
                        Else
                            ExecuteQuery(mSql, True, 180)
                        End If
                        mSql = "SElect a.alphacode,a.acno,a.name,a.penalinterest,a.interestind7,a.status, " & GetIsNullForSQL() & "(b.ClosingBalance,0) as rbal , 0 as pclg , 0 as dclg ,a.intcr,a.intdr,a.intpnl,a.intag,a.limit,a.drpower,a.lrdate " _
                                   & " from " & TRNDATESTR & " a Left outer join  balances b on (a.acno = b.acno and b.Trndate = '" & GetDateStringForSQL(Trndate, False) & "') "
                    End If
                    AddToLog("GetFallBack-" & mBDW, mSql)
                    ' Here the temp table is not dropped after reading; that is left to the
                    ' Finally block.
                    dt = OpenDataTable(mSql, "", True)
                    If dt.Rows.Count <= 0 Then
                        blnData = False
                        oReport = Nothing
                        Exit Function
                    End If
                    mReport.Database.Tables(0).SetDataSource(dt)
                    Try
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' This footer shows the machine's date, while the heading below uses
                        ' mWorkingDate.
                        CType(mReport.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                        CType(mReport.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strCurrcode & mWorkingDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try
                Else
                    Exit Function
                End If
            End If


            ' Reached after any layout that bound data, or when mBDW matched no layout.
            blnData = True
            ' The returned report is mReport, either the caller's or the one loaded through
            ' clsCallReport.
            GetFallBack = mReport
            dt = Nothing
            CallReport = Nothing

        Catch ex As Exception
            ' Any failure, SQL errors included, is rethrown through LANVOVEXError, so callers
            ' receive an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GetTDFallBack", g_modName, True)
        Finally
            ' Runs on every exit, including the early Exit Function paths. On SQL Server it only
            ' calls cnClose; on other databases it drops Temp1 again so the ordinary table does
            ' not outlive the call.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Call cnClose()
            Else
                DropTableExist(TRNDATESTR, True)
            End If
        End Try

    End Function

#End Region

End Class
