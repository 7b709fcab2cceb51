' Builds deposit and loan figures for reports by summing per-account transaction movements and
' general-ledger closing balances, and returns Crystal Reports documents filled with the results.
' PrepareDataForBackDateBalBook works on a caller-supplied table in place: it adds the movements
' between a back date and the working date to each row, then loads GL balances. The two public
' report functions each run their own queries, fill a DataTable, bind it to a numbered report
' layout and set the title, branch and user text objects. DepositSum and AccountTypeList are
' shared helpers for null-safe column sums and for rebuilding a comma-separated account-type list
' before it goes into SQL.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions
Imports CbsFunctions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions

Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Adjusts each row of dtmain in place, keyed by depositnumber and acno, so the caller sees the
    ''' new NetBalance, NetInterest, Odue, Odueint and Master* values. Movements run from mTrnDate
    ''' up to the day before mworkingdate.
    ''' </summary>
    Private Sub PrepareDataForBackDateBalBook(ByVal dtmain As DataTable, _
            ByVal mTrnDate As Date, ByVal mactype As String, ByVal mworkingdate As Date, _
            ByVal branchid As Integer)

        Dim rwNpa As DataRow, rwDetDema As DataRow, dtMasterNpa As DataTable, _
            dtDetDema As DataTable, dtglNo As DataTable, dtTemp As DataTable
        Dim dblInterestPartwithdrawal As Double, dblCurrentIntPaid As Double, dblCurrInterest As Double
        Dim PartWithdrwal As Double, mGlaccNumber As Long, dblOtherAmount As Double
        Dim mStr As String
        ' Supplies GetClosingBalForTheGivenDate, which fills the GL-based columns once per row in
        ' the loop below.
        Dim objclsCBSData As New dBalances
        dtMasterNpa = New DataTable : dtTemp = New DataTable
        dtDetDema = New DataTable : dtglNo = New DataTable
        PartWithdrwal = 0 : dblInterestPartwithdrawal = 0
        dblCurrentIntPaid = 0 : dblCurrInterest = 0 : dblOtherAmount = 0
        Try
            ' The list is rebuilt from parsed numbers before it goes into the IN clauses below. A
            ' malformed list throws ArgumentException, which the Catch wraps through LANVOVEXError.
            mactype = AccountTypeList(mactype)
            ' Each of the five columns is a correlated subquery on the same acno and
            ' depositnumber. They split rows by crdr (above 3 or below 4) and by whether type is
            ' 21 or 26. The window runs from mTrnDate to the day before the working date.
            mStr = "select acno,depositnumber," & _
                " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr>3 and type not in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber  and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & DateAdd(DateInterval.Day, -1, mworkingdate).ToString(SQLDATEFORMAT(False)) & _
                "' group by  acno,depositnumber) AS partwithdrawal,"
            ' InterestPaid is the crdr above 3 side of types 21 and 26, and the loop adds it back
            ' to both NetBalance and NetInterest.
            mStr = mStr & " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr>3 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27  and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & DateAdd(DateInterval.Day, -1, mworkingdate).ToString(SQLDATEFORMAT(False)) & _
                "' group by  acno,depositnumber) AS InterestPaid, "
            ' InterestAmount is the crdr below 4 side of types 21 and 26, and the loop subtracts
            ' it from NetBalance and NetInterest.
            mStr = mStr & " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr<4 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & DateAdd(DateInterval.Day, -1, mworkingdate).ToString(SQLDATEFORMAT(False)) & _
                "' group by  acno,depositnumber) AS InterestAmount,"
            mStr = mStr & " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr<4 and type not in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & DateAdd(DateInterval.Day, -1, mworkingdate).ToString(SQLDATEFORMAT(False)) & _
                "' group by  acno,depositnumber) AS OtherAmount,"
            ' InterestLess matches only the two named reversal particulars. Its sum is read into
            ' dblCurrInterest.
            mStr = mStr & " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr>3 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27  and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & DateAdd(DateInterval.Day, -1, mworkingdate).ToString(SQLDATEFORMAT(False)) & _
                "' and (particulars ='Int Rev to PL' or particulars ='Excess Int Provi Reverse')" & _
                " group by  acno,depositnumber) AS InterestLess"
            ' Grouping by acno and depositnumber gives one row per pair, which the composite
            ' primary key set below requires.
            mStr = mStr & " from monthlytransactions  a"
            mStr = mStr & " where actype in (" & mactype & ") "
            mStr = mStr & " and a.status=0 and a.type<27"
            mStr = mStr & " and trndate between '" & _
                GetDateStringForSQL(mTrnDate, False) & "' and '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' "
            mStr = mStr & " group by acno,depositnumber"
            mStr = mStr & " order by acno,depositnumber"
            dtMasterNpa = OpenDataTable(mStr, "", True)

            ' Same column layout, taken from dailytransactions for a single day. For example, a
            ' working date of the 10th gives a window of the 9th to the 9th.
            mStr = "select acno,depositnumber,"
            mStr = mStr & " (select sum(Amount) from dailytransactions where actype in(" & mactype & ") and crdr>3 and type not in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber  and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & _
                "' group by  acno,depositnumber) as partwithdrawal,"
            mStr = mStr & " (select sum(Amount) from dailytransactions where actype in(" & mactype & ") and crdr>3 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27  and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & _
                "' and particulars <> 'Int Rev to PL' group by  acno,depositnumber) as InterestPaid,"
            mStr = mStr & " (select sum(Amount) from dailytransactions where actype in(" & mactype & ") and crdr<4 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & _
                "' group by  acno,depositnumber) as InterestAmount,"
            mStr = mStr & " (select sum(Amount) from dailytransactions where actype in(" & mactype & ") and crdr<4 and type not in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27 and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & _
                "' group by  acno,depositnumber) as OtherAmount,"
            mStr = mStr & " (select sum(Amount) from monthlytransactions where actype in(" & mactype & ") and crdr>3 and type in(21,26)" & _
                " and acno=a.acno and depositnumber=a.depositnumber and status=0 and type<27  and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & _
                "' and (particulars ='Int Rev to PL' or particulars ='Excess Int Provi Reverse')" & _
                " group by  acno,depositnumber) as InterestLess"
            mStr = mStr & " from dailytransactions  a"
            mStr = mStr & " where actype in(" & mactype & ")"
            mStr = mStr & " and a.status=0 and a.type<27"
            mStr = mStr & " and trndate between '" & _
                GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "' and '" & GetDateStringForSQL(mworkingdate.AddDays(-1), False) & "'"
            mStr = mStr & " group by acno,depositnumber"
            mStr = mStr & " order by acno,depositnumber"
            dtDetDema = OpenDataTable(mStr, "", True)

            ' The key order here is depositnumber then acno, and the object arrays passed to
            ' Rows.Find must follow the same order.
            Dim Pkey(1) As DataColumn
            Pkey(0) = dtMasterNpa.Columns("depositnumber")
            Pkey(1) = dtMasterNpa.Columns("acno")
            dtMasterNpa.PrimaryKey = Pkey

            Dim Pkey1(1) As DataColumn
            Pkey1(0) = dtDetDema.Columns("depositnumber")
            Pkey1(1) = dtDetDema.Columns("acno")
            dtDetDema.PrimaryKey = Pkey1

            If dtmain.Rows.Count > 0 Then
                For j As Integer = 0 To dtmain.Rows.Count - 1
                    ' Find returns Nothing when the pair had no movement in that table. DepositSum
                    ' then yields 0, so accounts without transactions keep their incoming figures.
                    rwNpa = dtMasterNpa.Rows.Find(New Object() {dtmain.Rows(j)("depositnumber"), dtmain.Rows(j)("acno")})
                    rwDetDema = dtDetDema.Rows.Find(New Object() {dtmain.Rows(j)("depositnumber"), dtmain.Rows(j)("acno")})
                    PartWithdrwal = DepositSum(rwNpa, "Partwithdrawal") + DepositSum(rwDetDema, "Partwithdrawal")
                    dblCurrentIntPaid = DepositSum(rwNpa, "InterestPaid") + DepositSum(rwDetDema, "InterestPaid")
                    dblInterestPartwithdrawal = DepositSum(rwNpa, "InterestAmount") + DepositSum(rwDetDema, "InterestAmount")
                    dblOtherAmount = DepositSum(rwNpa, "OtherAmount") + DepositSum(rwDetDema, "OtherAmount")
                    dblCurrInterest = DepositSum(rwNpa, "InterestLess") + DepositSum(rwDetDema, "InterestLess")
                    ' A DBNull NetBalance is treated as 0. For example, NetBalance 1000,
                    ' Partwithdrawal 200, InterestAmount 50, InterestPaid 30 and OtherAmount 100
                    ' give 1000 + 200 - 50 + 30 - 100 = 1080.
                    dtmain.Rows(j)("NetBalance") = IIf(IsDBNull(dtmain.Rows(j)("NetBalance")), 0, dtmain.Rows(j)("NetBalance")) + PartWithdrwal - dblInterestPartwithdrawal + dblCurrentIntPaid - dblOtherAmount
                    ' Same DBNull handling. For example, NetInterest 40 with InterestAmount 50 and
                    ' InterestPaid 30 becomes 40 - 50 + 30 = 20.
                    dtmain.Rows(j)("NetInterest") = IIf(IsDBNull(dtmain.Rows(j)("NetInterest")), 0, dtmain.Rows(j)("NetInterest")) - dblInterestPartwithdrawal + dblCurrentIntPaid
                    ' When the block runs, the overdue principal is taken out of NetBalance and
                    ' moved into Netdeposit together with the overdue interest. Both overdue
                    ' columns are then zeroed so they are not counted again.
                    If dtmain.Rows(j)("NetInterest") <> 0 And dtMasterNpa.Rows(j)("OverDueDate") >= mTrnDate Then
                        dtmain.Rows(j)("NetBalance") = dtmain.Rows(j)("NetBalance") - dtmain.Rows(j)("Odue")
                        dtmain.Rows(j)("Netdeposit") = dtmain.Rows(j)("Netdeposit") - dtmain.Rows(j)("Odue") + dtmain.Rows(j)("Odueint")
                        dtmain.Rows(j)("Odue") = 0
                        dtmain.Rows(j)("NetInterest") = dtmain.Rows(j)("NetInterest") - dtmain.Rows(j)("Odueint")
                        dtmain.Rows(j)("Odueint") = 0
                    End If
                    ' Only a non-zero overdue interest is reduced by this row's InterestAmount and
                    ' OtherAmount.
                    If dtmain.Rows(j)("Odueint") <> 0 Then
                        dtmain.Rows(j)("Odueint") = dtmain.Rows(j)("Odueint") - dblInterestPartwithdrawal - dblOtherAmount
                    End If
                    ' Runs one accounttype query per row, using the row's code column, to find the
                    ' GL accounts for that account type.
                    mStr = "select * from accounttype where code=" & dtmain.Rows(j)("code")
                    dtglNo = OpenDataTable(mStr, "", True)
                    If dtglNo.Rows.Count > 0 Then
                        mGlaccNumber = dtglNo.Rows(0)("GLaccountnumber")
                        ' When the account type is found, Odueint is replaced by the GL closing
                        ' balance as of mTrnDate, overwriting the adjustments made just above.
                        dtmain.Rows(j)("Odueint") = objclsCBSData.GetClosingBalForTheGivenDate(mGlaccNumber, mTrnDate, branchid)
                    End If
                    ' Masterint is read only when the interest-paid account differs from the main
                    ' GL account. If they are the same, Masterint keeps its incoming value.
                    If dtglNo.Rows(0)("GLaccountnumber") <> dtglNo.Rows(0)("InterestPaidAccount") Then
                        mGlaccNumber = dtglNo.Rows(0)("InterestPaidAccount")
                        dtmain.Rows(j)("Masterint") = objclsCBSData.GetClosingBalForTheGivenDate(mGlaccNumber, mTrnDate, branchid)
                    End If
                    ' MasterTax and MasterDue are set for every row from the TDS payable and
                    ' overdue GL accounts.
                    mGlaccNumber = dtglNo.Rows(0)("TDSPayableGLAccount")
                    dtmain.Rows(j)("MasterTax") = objclsCBSData.GetClosingBalForTheGivenDate(mGlaccNumber, mTrnDate, branchid)
                    mGlaccNumber = dtglNo.Rows(0)("OverdueGLAccount")
                    dtmain.Rows(j)("MasterDue") = objclsCBSData.GetClosingBalForTheGivenDate(mGlaccNumber, mTrnDate, branchid)
                    ' MasterOdInt is read only when the overdue-interest GL account differs from
                    ' the overdue GL account.
                    If dtglNo.Rows(0)("OverdueGLAccount") <> dtglNo.Rows(0)("overdueintglaccount") Then
                        mGlaccNumber = dtglNo.Rows(0)("overdueintglaccount")
                        dtmain.Rows(j)("MasterOdInt") = objclsCBSData.GetClosingBalForTheGivenDate(mGlaccNumber, mTrnDate, branchid)
                    End If
                Next
            End If

            PartWithdrwal = 0 : dblCurrentIntPaid = 0
            dblInterestPartwithdrawal = 0 : dblOtherAmount = 0


        Catch ex As Exception
            ' Any failure, including an ArgumentException from AccountTypeList, is wrapped with
            ' the method name and rethrown.
            Throw LANVOVEXError(ex, "PrepareDataForBackDateBalBook", g_modName, True)
        Finally
            ' Only the local reference is cleared. The caller's DataTable object keeps all the
            ' edits made above.
            dtmain = Nothing
            dtDetDema = Nothing
            dtMasterNpa = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing with blnData unchanged when no rows match, or when the report cannot be
    ''' loaded or filled. Errors inside the report setup blocks are caught there and do not reach
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetDCBGoldLoanReport(ByRef blnData As Boolean, ByVal mFromDate As Date, _
        ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, ByVal mSummary As Boolean, _
        ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
        ByVal mWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRepData As New clsCallReport
        Dim mStr As String, dtMain As New DataTable
        Dim dtTemp As New DataTable
        Dim objclsCBSData As New dBalances
        Dim mModule As String
        ' Only a range that both starts and ends on the working date reads dailytransactions. For
        ' example, a range from the 1st to the working date reads monthlytransactions.
        If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
            mModule = "Dailytransactions"
        Else
            mModule = "Monthlytransactions"
        End If
        Try
            ' Gold weights, value and limit amount are per-account subquery sums, and the ISNULL
            ' wrapper turns a missing sum into 0. Accounts with status 9 are excluded, only
            ' authorised status-0 transactions count, and both the date and account-number ranges
            ' are inclusive.
            mStr = "select distinct a.acno , d.code,d.accountName,d.alphacode, Am.clearbalance, " & GetIsNullForSQL() & "((select sum(GrossWeight) from goldsecurity " & _
                     " where acno=a.acno),0) as Weight, " & GetIsNullForSQL() & "((select sum(Netweight) from goldsecurity where acno=a.acno),0) as NetWeight, " & GetIsNullForSQL() & _
                     "((select sum(TotalValue) from goldsecurity where acno=a.acno),0) as TotalValue,  " & GetIsNullForSQL() & "((select sum(amount)" & _
                     " from LimitAccount where acno=c.acno and status<>9),0) as Amount,  c.Name , d.alphacode, d.code " & _
                     " from " & mModule & " a,accounts c,AccountMaster AM,accounttype d  where  a.acno=c.acno and c.actype=d.code" & _
                     " and c.status<>9 and a.status=0 and a.authorised=1  and a.Acno=am.Acno  and a.trndate between'" & GetDateStringForSQL(mFromDate, False) & "'" & _
                     " and '" & GetDateStringForSQL(mToDate, False) & "'  and a.acno between  " & mFromAcno & " and " & mToAcNo & "   order by d.code,a.acno"
            dtMain = OpenDataTable(mStr, "", True)
            ' With no rows, the function returns its default value of Nothing and blnData is left
            ' untouched.
            If dtMain.Rows.Count > 0 Then
                ' A detailed report (mSummary False) uses layout 11101, and a summary uses layout
                ' 11013. Both bind dtMain the same way.
                If mSummary = False Then
                    Try
                        If objRepData.GetReport(11101, EnumClass.RptFileTypeEnum.XLS, True) = True Then
                            objRepData.m_Report.Database.Tables(0).SetDataSource(dtMain)
                            ' The title shows only mFromDate, in dd/MM/yyyy, even when the range
                            ' spans several days.
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Gold Loan Report As On Date  : " & mFromDate.ToString("dd/MM/yyyy") & " "
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                            ' Only the detailed layout has its selection text blanked.
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " "
                            ' Assigning to the function name sets the return value, and blnData
                            ' becomes True only after the report is fully set up.
                            GetDCBGoldLoanReport = objRepData.m_Report
                            blnData = True
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        If objRepData.GetReport(11013, EnumClass.RptFileTypeEnum.XLS, True) = True Then
                            objRepData.m_Report.Database.Tables(0).SetDataSource(dtMain)
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Gold Loan Report As On Date  : " & mFromDate.ToString("dd/MM/yyyy") & " "
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & "/" & mTerminalId
                            GetDCBGoldLoanReport = objRepData.m_Report
                            blnData = True
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
            ' Only errors outside the inner report blocks reach this handler, for example a
            ' failure in the query.
            Throw LANVOVEXError(ex, "GetDCBGoldLoanReport", g_modName, True)
        Finally
            dtTemp = Nothing
            dtMain = Nothing
            objRepData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists loan accounts of the given account types with their balance and overdue amount, plus
    ''' Advance and Recover totals for the date range. The result is bound to report layout 11107.
    ''' Returns Nothing with blnData False when there are no accounts or the report cannot be
    ''' loaded.
    ''' </summary>
    Public Function GetDCBStatementofAdvRecoveries(ByRef blnData As Boolean, _
    ByVal mFromDate As Date, ByVal mToDate As Date, ByVal selectiontype As Integer, _
    ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
    ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mOptionWise As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objRepData As New clsCallReport
        Dim dtmain As New DataTable, dtadv As New DataTable, dtRecovery As New DataTable
        Dim mStr As String
        Dim rwReco As DataRow
        Dim rwAdv As DataRow
        Dim i As Integer, j As Integer
        Dim mStr1 As String, mStr2 As String


        Try

            ' Advance and Recover start as 0 placeholders that the loops below fill. Overdue is
            ' recovered minus due. For example, recoveries of 500 + 50 + 0 against dues of 800 +
            ' 80 + 0 give -330.
            mStr = "select a.Acno,d.name,a.clearbalance as Balance,c.code,c.alphacode,c.accountName, " & _
             "0 Advance, 0 Recover,   " & _
                 "(b.Recprinciple + b.RecInterest + b.RecCharges) - (b.dueprinciple + b.DueInterest + b.dueCharges) as Overdue " & _
                 " from accountmaster a,loandetails b,accounts d,accounttype c" & _
                 " Where d.actype=c.code and  a.acno = b.acno And d.Status <> 9 " & _
                 "  And  A.Acno =d.Acno " & _
             "  and c.code in (" & AccountTypeList(mAcType) & ")"
            dtmain = OpenDataTable(mStr, "", True)

            ' Advance sums authorised, status-0, type below 26 amounts with crdr above 3 in the
            ' range, one row per acno. It has no account-type filter; the lookup by the main
            ' table's Acno limits which rows are used.
            mStr1 = " select " & GetIsNullForSQL() & "(sum(amount),0) as Advance, Acno from monthlytransactions" & _
                " where  Authorised = 1 And status = 0 And Type < 26 And crdr > 3" & _
                "  and trndate between '" & GetDateStringForSQL(mFromDate, False) & "'and '" & GetDateStringForSQL(mToDate, False) & "' group by acno"

            dtadv = OpenDataTable(mStr1, "", True)

            ' Same filter with crdr below 4. The column is also aliased Advance, and that is the
            ' name read into Recover at the later lookup.
            mStr2 = "select " & GetIsNullForSQL() & "(sum(amount),0) as Advance,acno from monthlytransactions" & _
                " where  Authorised = 1 And status = 0 And Type < 26 And crdr < 4" & _
                "  and trndate between '" & GetDateStringForSQL(mFromDate, False) & "'and '" & GetDateStringForSQL(mToDate, False) & "' group by acno"

            dtRecovery = OpenDataTable(mStr2, "", True)

            If dtmain.Rows.Count > 0 Then
                ' GROUP BY acno makes Acno unique, so it can serve as the primary key for
                ' Rows.Find.
                Dim Pkey(0) As DataColumn
                Pkey(0) = dtadv.Columns("Acno")
                dtadv.PrimaryKey = Pkey

                For j = 0 To dtmain.Rows.Count - 1
                    rwAdv = dtadv.Rows.Find(dtmain.Rows(j)("Acno"))
                    ' An account with no matching transactions in the range gets 0 rather than
                    ' DBNull.
                    If rwAdv Is Nothing Then
                        dtmain.Rows(j)("Advance") = 0
                    Else
                        dtmain.Rows(j)("Advance") = rwAdv("advance")
                    End If
                Next
            End If

            If dtmain.Rows.Count > 0 Then
                Dim Pkey1(0) As DataColumn
                Pkey1(0) = dtRecovery.Columns("Acno")
                dtRecovery.PrimaryKey = Pkey1

                For i = 0 To dtmain.Rows.Count - 1
                    rwReco = dtRecovery.Rows.Find(dtmain.Rows(i)("Acno"))
                    If rwReco Is Nothing Then
                        dtmain.Rows(i)("Recover") = 0
                    Else
                        dtmain.Rows(i)("Recover") = rwReco("advance")
                    End If
                Next
            End If

            ' This check comes after the fill loops, which simply do not run when the main table
            ' is empty.
            If dtmain.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' Layout 11107 is bound to the filled table. The title uses mWorkingDate rather than
            ' the requested date range.
            If objRepData.GetReport(11107, EnumClass.RptFileTypeEnum.XLS, True) = True Then
                objRepData.m_Report.Database.Tables(0).SetDataSource(dtmain)
                CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Statement in respect of Advances & Recoveries As On : " & mWorkingDate
                ' Trim converts the integer terminal id to text for the user line.
                CType(objRepData.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)
                blnData = True
                Return objRepData.m_Report
            Else
                ' Falling out of the function here returns Nothing.
                blnData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBStatInRespectofAdvRecoveries", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the row was not found or the column is DBNull, so callers can add results
    ''' from two tables without null checks.
    ''' </summary>
    Private Shared Function DepositSum(ByVal rw As DataRow, ByVal col As String) As Double
        If rw Is Nothing OrElse IsDBNull(rw(col)) Then Return 0
        Return CDbl(rw(col))
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list of integer codes, keeping single quotes only on items that
    ''' had them. For example, " '5' , 12,-3" becomes "'5',12,-3", and "+7" becomes "7". An empty
    ''' string, an empty item or any non-integer item throws ArgumentException.
    ''' </summary>
    Private Shared Function AccountTypeList(ByVal codes As String) As String
        Dim values As New System.Collections.Generic.List(Of String)
        For Each part As String In codes.Split(","c)
            Dim token As String = part.Trim()
            Dim quoted As Boolean = token.Length >= 2 AndAlso token.StartsWith("'") AndAlso token.EndsWith("'")
            ' Spaces inside the quotes are trimmed as well, so "' 5 '" becomes "'5'".
            If quoted Then token = token.Substring(1, token.Length - 2).Trim()
            Dim code As Long
            If Not Long.TryParse(token, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid account type list.", "codes")
            End If
            ' Writing the parsed number back with the invariant culture means only digits and an
            ' optional minus sign reach the SQL text.
            Dim text As String = code.ToString(Globalization.CultureInfo.InvariantCulture)
            values.Add(If(quoted, "'" & text & "'", text))
        Next
        Return String.Join(",", values.ToArray())
    End Function


End Class
