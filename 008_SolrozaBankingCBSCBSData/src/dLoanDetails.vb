' Reads and updates loan records in a core-banking database. Every SQL statement is built as a
' string, and the code branches on DBType where SQL Server and Oracle syntax differ.
' CreateLoanOverdueTable copies LoanDetails rows into a scratch table, recomputes each account's
' due and recovered amounts, overdue amount and instalment counts, and returns the result. A
' correction workflow spans several methods: SaveLoanDetailsBeforeCorrection snapshots LoanDetails
' and the repayment schedule into queue tables under one batch id, and the listing and detail
' methods show pending batches. PassRejectLoanDetailsCorrection then either confirms the live data
' or restores the snapshot. Other methods sum transactions, rebuild repayment schedules, update
' balances and compute instalment amounts; most rethrow failures through LANVOVEXError with their
' own name.
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports Solroza.Banking.CBS.Enums
Imports System.Text

''' <summary>
''' The unqualified helpers used throughout (DBType, OpenDataTable, ExecuteQuery, ExecuteScalar,
''' UpdateDataTable, GetFieldNames, GetSelectQuery, GetIsNullForSQL, cnClose) come from DataCommon
''' or the imported basGen and dbHelper modules. Apart from the NotifyMsg event, the class keeps no
''' per-instance data between calls.
''' </summary>
Public Class dLoanDetails
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped exceptions name this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanDetails"
    ''' <summary>
    ''' Base table for the GetRecord, GetSelectQuery and GetFieldNames calls, and the name given to
    ''' several returned DataTables. Inside OpenDataTableNew the parameter of the same name hides
    ''' this constant.
    ''' </summary>
    Protected Const TableName As String = "LoanDetails"

    'Create Temp Table for Storing Overdue details
    Public Function CreateLoanOverdueTable(ByVal pFromAcNo As Double, _
                                            ByVal pToAcNo As Double, Optional ByVal pWorkingDate As Object = Nothing) As DataTable
        ' Declared outside the outer Try so the Finally can still reach the scratch table after a
        ' failure anywhere below. The method returns Nothing when no BaseType 5 account falls in
        ' the range. Otherwise it returns every scratch row sorted by account, with the due,
        ' recovered, overdue and instalment columns replaced by values recomputed in the loop.
        ' pWorkingDate, when supplied, only affects the early-month interest adjustment.
        Dim strLoanTempTable As String
        Try
            Dim intOneMonthBefFirstInstAmt As Decimal
            Dim i As Integer
            Dim decFirstInstAmt As Decimal
            Dim intPaidInstal As Short
            Dim mOneMonthBefDueAmount As Decimal
            Dim decDueInterest As Decimal
            Dim decDuePenal As Decimal
            Dim decDueCharges As Decimal
            Dim decLoanOverDueAmt As Decimal
            Dim decRecPrinciple As Decimal
            Dim decRecPenal As Decimal
            Dim decRecInterest As Decimal
            Dim decRecCharges As Decimal
            Dim decClearBalance As Decimal
            Dim decPendingClg As Decimal
            Dim dtNextInstDate As Object
            Dim intNoOfInst As Short
            Dim decNetPrnDue As Decimal
            Dim decNetIntDue As Decimal
            Dim decNetChgDue As Decimal
            Dim decNetPnlDue As Decimal
            Dim decrsBalance As Decimal
            Dim dtDueFrom As Object
            Dim dtDueDate As Object
            Dim decDueInstLast As Decimal
            Dim decInstalmentAmount As Decimal
            Dim intPaidInst As Short
            Dim intOverDueInst As Short
            Dim intDueInst As Short
            Dim mInstallmentType As Short
            Dim decTempDue As Decimal
            Dim decTempRec As Decimal
            Dim TnsDr As Decimal
            Dim sQuery As String
            Dim dblfromAc, dblToAc As Double
            Dim mDrawingPower, mBaseDrawingPower As Decimal
            Dim rs1 As DataTable
            Try
                ' On SQL Server the '#' prefix makes a session-local temporary table that
                ' disappears with its connection. Other databases get an ordinary table, which the
                ' Finally drops explicitly. The name's suffix is taken from the current time.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    strLoanTempTable = "#LDTMP" & Format(Now(), "DDHHMMSS")
                Else
                    strLoanTempTable = "LDTMP" & Format(Now(), "DDHHMMSS")
                End If

                'Drop Remaining Temp Table
                Call DropTableExist(strLoanTempTable, True)

                ' Both bounds go straight into an inclusive BETWEEN. A reversed pair (from greater
                ' than to) matches no rows, which leads to the Nothing result below.
                dblfromAc = pFromAcNo
                dblToAc = pToAcNo

                ' Oracle builds the scratch table with CREATE TABLE AS SELECT. The literal zero
                ' columns, TotDue through OverdueAdjestment, exist only to create output columns
                ' that the loop later fills. DueFrom takes the schedule row whose serial number is
                ' PaidInstalment + 1, using NextInstDate when InstalmentDate is null; rownum < 2
                ' keeps only one such row. Balance is ClearBalance plus PendingClg, and currency
                ' codes are compared through UPPER so that case differences still join.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sQuery = "CREATE Table " & strLoanTempTable & " AS " & _
                             "SELECT m.Acno,m.clearbalance,m.pendingclg, LD.InstalmentAmount,ld.Principle,ld.DuePrinciple,ld.DueInterest,ld.DueCharges,ld.duepenal, " & _
                             "ld.RecPrinciple,ld.RecInterest,ld.RecCharges,ld.recpenal,ld.FirstInstDate,ld.NextInstDate, " & _
                             "ld.NumberOfInst,ld.DueInstalment,ld.PaidInstalment,ld.InstFrequency,ld.InstallmentType,ld.lastdisbdate, " & _
                             "0.00 TotDue,0.00 TotRec,0.00 NetDuePrn,0.00 NetDueInt,0.00 NetDueChg,0.00 NetDuepnl,0.00 LoanOverDue,0 as OverDueInstall, " & _
                             "(SELECT nvl(InstalmentDate,NextInstDate) from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1 and rownum < 2)as DueFrom ,m.Clearbalance+m.pendingclg as Balance,A.AlphaCode,AM.CurrencyCode,0 as OverdueAdjestment " & _
                             "FROM Accounts AM,AccountMaster m,LoanDetails LD,AccountType A " & _
                             "Where M.AcNo = ld.AcNo " & _
                             "And AM.AcType = a.Code " & _
                             "And UPPER(AM.CurrencyCode)=UPPER(A.CurrencyCode) " & _
                             "And AM.AcNo = M.AcNo " & _
                             "And AM.BaseType=5 " & _
                             "And AM.Acno Between " & dblfromAc & " And " & dblToAc & " " & _
                             "Order by Acno"
                Else

                    ' SQL Server builds the same columns with SELECT ... INTO. The $0.00 literals
                    ' are money values, so those placeholder columns get a decimal type that can
                    ' hold the fractional amounts written later. TOP 1 does the job of Oracle's
                    ' rownum, and currency codes are compared exactly as stored.
                    sQuery = "SELECT m.Acno,m.clearbalance,m.pendingclg, LD.InstalmentAmount,ld.Principle,ld.DuePrinciple,ld.DueInterest,ld.DueCharges,ld.duepenal, " & _
                             " ld.RecPrinciple,ld.RecInterest,ld.RecCharges,ld.recpenal,ld.FirstInstDate,ld.NextInstDate, " & _
                             "ld.NumberOfInst,ld.DueInstalment,ld.PaidInstalment,ld.InstFrequency,ld.InstallmentType,ld.lastdisbdate, " & _
                             "$0.00 TotDue,$0.00 TotRec,$0.00 NetDuePrn,$0.00 NetDueInt,$0.00 NetDueChg,$0.00 NetDuepnl,$0.00 LoanOverDue,0 as OverDueInstall, " & _
                             "(SELECT TOP 1 ISNULL(InstalmentDate,NextInstDate) from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1)as DueFrom ,m.Clearbalance+m.pendingclg as Balance,A.AlphaCode,AM.CurrencyCode,0 as OverdueAdjestment INTO " & strLoanTempTable & " " & _
                             "FROM Accounts AM,AccountMaster m,LoanDetails LD,AccountType A " & _
                             "Where M.AcNo = ld.AcNo " & _
                             "And AM.AcType = a.Code " & _
                             "And AM.CurrencyCode=A.CurrencyCode " & _
                             "And AM.AcNo = M.AcNo " & _
                             "And AM.BaseType=5 " & _
                             "And AM.Acno Between " & dblfromAc & " And " & dblToAc & " " & _
                             "Order by M.Acno"
                End If

                ' Each branch first passes the create statement to OpenDataTable, then replaces
                ' that result by re-reading the scratch table with its explicit field list,
                ' ordered by Acno. On SQL Server this call and the later ExecuteQuery calls pass
                ' False in the flag position where the other branch passes True, and the
                ' connection is closed in the Finally. That keeps alive the session that owns the
                ' #-table between statements.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    rs1 = OpenDataTable(sQuery, strLoanTempTable, False)
                    sQuery = "SELECT " & GetFieldNames(strLoanTempTable) & " FROM " & _
                        strLoanTempTable & " " & _
                        "ORDER BY Acno"
                    rs1 = OpenDataTable(sQuery, strLoanTempTable, False)
                Else
                    rs1 = OpenDataTable(sQuery, strLoanTempTable, True)
                    sQuery = "SELECT " & GetFieldNames(strLoanTempTable) & " FROM " & strLoanTempTable & " " & _
                       "ORDER BY Acno"
                    rs1 = OpenDataTable(sQuery, strLoanTempTable, True)
                End If

                With rs1
                    ' An empty range returns Nothing rather than an empty table, so callers must
                    ' test for Nothing; the Finally still runs in that case.
                    If .Rows.Count > 0 Then
                        For Each dr As DataRow In rs1.Rows
                            decDueInstLast = 0

                            ' Every column read in this loop maps DBNull to zero, so no arithmetic
                            ' below ever sees a null. LoanOverDue, the NetDue columns and
                            ' OverDueInstall still hold their zero placeholders on this read, so
                            ' the values taken from them here are 0.
                            If dr("DuePrinciple") Is DBNull.Value Then
                                decTempDue = 0
                            Else
                                decTempDue = CDec(dr("DuePrinciple"))
                            End If
                            If dr("InstallmentType") Is DBNull.Value Then
                                mInstallmentType = 0
                            Else
                                mInstallmentType = CShort(dr("InstallmentType"))
                            End If

                            If dr("DueInterest") Is DBNull.Value Then
                                decDueInterest = 0
                            Else
                                decDueInterest = CDec(dr("DueInterest"))
                            End If

                            ' When a working date is given and falls on or before the 10th of its
                            ' month (the first day plus 9 days), the last interest amount applied
                            ' to the account is taken off DueInterest. Example: DueInterest 500
                            ' with 120 last applied gives 380. If 600 had been applied, 600 is not
                            ' less than 500 and DueInterest stays 500.
                            If Not pWorkingDate Is Nothing Then
                                dtNextInstDate = DateSerial(Year(pWorkingDate), Month(pWorkingDate), 1)
                                dtNextInstDate = DateAdd(DateInterval.Day, 9, dtNextInstDate)
                                If pWorkingDate <= dtNextInstDate Then
                                    ' GetLastAppliedIntrestAmount receives the account number, the
                                    ' working date and 0. Its result is subtracted only when it is
                                    ' strictly smaller than DueInterest, so this step never takes
                                    ' DueInterest to zero or below.
                                    intOneMonthBefFirstInstAmt = GetLastAppliedIntrestAmount(CDbl(dr("AcNo")), pWorkingDate, 0)
                                    If intOneMonthBefFirstInstAmt < decDueInterest Then
                                        decDueInterest = decDueInterest - intOneMonthBefFirstInstAmt
                                    End If
                                End If
                            End If

                            If dr("Principle") Is DBNull.Value Then
                                decFirstInstAmt = 0
                            Else
                                decFirstInstAmt = CDec(dr("Principle"))
                            End If
                            If dr("RecPrinciple") Is DBNull.Value Then
                                decRecPrinciple = 0
                            Else
                                decRecPrinciple = CDec(dr("RecPrinciple"))
                            End If
                            If dr("DuePenal") Is DBNull.Value Then
                                decDuePenal = 0
                            Else
                                decDuePenal = CDec(dr("DuePenal"))
                            End If
                            If dr("RecPenal") Is DBNull.Value Then
                                decRecPenal = 0
                            Else
                                decRecPenal = CDec(dr("RecPenal"))
                            End If
                            If dr("RecInterest") Is DBNull.Value Then
                                decRecInterest = 0
                            Else
                                decRecInterest = CDec(dr("RecInterest"))
                            End If
                            If dr("DueCharges") Is DBNull.Value Then
                                decDueCharges = 0
                            Else
                                decDueCharges = CDec(dr("DueCharges"))
                            End If
                            If dr("RecCharges") Is DBNull.Value Then
                                decRecCharges = 0
                            Else
                                decRecCharges = CDec(dr("RecCharges"))
                            End If
                            If dr("LoanOverDue") Is DBNull.Value Then
                                decLoanOverDueAmt = 0
                            Else
                                decLoanOverDueAmt = CDec(dr("LoanOverDue"))
                            End If
                            If dr("CLearBalance") Is DBNull.Value Then
                                decClearBalance = 0
                            Else
                                decClearBalance = CDec(dr("CLearBalance"))
                            End If
                            If dr("PendingClg") Is DBNull.Value Then
                                decPendingClg = 0
                            Else
                                decPendingClg = CDec(dr("PendingClg"))
                            End If
                            If dr("DueInstalment") Is DBNull.Value Then
                                intDueInst = 0
                            Else
                                intDueInst = CShort(dr("DueInstalment"))
                            End If
                            If dr("Balance") Is DBNull.Value Then
                                decrsBalance = 0
                            Else
                                decrsBalance = CDec(dr("Balance"))
                            End If

                            If dr("NumberOfInst") Is DBNull.Value Then
                                intNoOfInst = 0
                            Else
                                intNoOfInst = CShort(dr("NumberOfInst"))
                            End If
                            If dr("NetDuePrn") Is DBNull.Value Then
                                decNetPrnDue = 0
                            Else
                                decNetPrnDue = CDec(dr("NetDuePrn"))
                            End If
                            If dr("NETDUEINT") Is DBNull.Value Then
                                decNetIntDue = 0
                            Else
                                decNetIntDue = CDec(dr("NETDUEINT"))
                            End If
                            If dr("NetDueChg") Is DBNull.Value Then
                                decNetChgDue = 0
                            Else
                                decNetChgDue = CDec(dr("NetDueChg"))
                            End If
                            If dr("netduepnl") Is DBNull.Value Then
                                decNetPnlDue = 0
                            Else
                                decNetPnlDue = CDec(dr("netduepnl"))
                            End If
                            If dr("InstalmentAmount") Is DBNull.Value Then
                                decInstalmentAmount = 0
                            Else
                                decInstalmentAmount = CDec(dr("InstalmentAmount"))
                            End If
                            If dr("PaidInstalment") Is DBNull.Value Then
                                intPaidInst = 0
                            Else
                                intPaidInst = CShort(dr("PaidInstalment"))
                            End If
                            If dr("OverDueInstall") Is DBNull.Value Then
                                intOverDueInst = 0
                            Else
                                intOverDueInst = CShort(dr("OverDueInstall"))
                            End If

                            dtDueFrom = dr("DueFrom")


                            ' A negative DuePrinciple is treated as nothing due before any
                            ' comparison uses it.
                            If decTempDue < 0 Then
                                decTempDue = 0
                            End If

                            ' For InstallmentType 1, any due principal above the loan's Principle
                            ' is moved into due interest, and due principal is capped at
                            ' Principle. Example: DuePrinciple 10500 with Principle 10000 raises
                            ' DueInterest by 500 and sets DuePrinciple to 10000. The second test
                            ' is what writes the capped value back into decTempDue.
                            If mInstallmentType = 1 Then
                                decDueInstLast = decTempDue
                                If decDueInstLast > decFirstInstAmt Then
                                    decDueInterest = decDueInterest + decDueInstLast - decFirstInstAmt
                                    decDueInstLast = decFirstInstAmt
                                End If
                                If decDueInstLast < decTempDue Then
                                    decTempDue = decDueInstLast
                                End If
                            End If

                            ' When more principal has been recovered than is due, the whole
                            ' recovered principal (not only the excess) fills unpaid penal first,
                            ' then unpaid interest, then unpaid charges. Example: DuePrinciple
                            ' 1000, RecPrinciple 1500, DuePenal 100, RecPenal 40, DueInterest 300
                            ' and RecInterest 200. Penal takes 60, giving RecPenal 100 and
                            ' RecPrinciple 1440; interest then takes 100, giving RecInterest 300
                            ' and RecPrinciple 1340.
                            If Not decRecPrinciple <= decTempDue Then

                                If decDuePenal > decRecPenal And decRecPrinciple > 0 Then
                                    If decRecPenal + decRecPrinciple > decDuePenal Then
                                        decRecPrinciple = decRecPrinciple + decRecPenal - decDuePenal
                                        decRecPenal = decDuePenal
                                    Else
                                        decRecPenal = decRecPenal + decRecPrinciple
                                        decRecPrinciple = 0
                                    End If
                                End If

                                If decDueInterest > decRecInterest And decRecPrinciple > 0 Then
                                    If decRecInterest + decRecPrinciple > decDueInterest Then
                                        decRecPrinciple = decRecPrinciple + decRecInterest - decDueInterest
                                        decRecInterest = decDueInterest
                                    Else
                                        decRecInterest = decRecInterest + decRecPrinciple
                                        decRecPrinciple = 0
                                    End If
                                End If

                                If decDueCharges > decRecCharges And decRecPrinciple > 0 Then
                                    If decRecCharges + decRecPrinciple > decDueCharges Then
                                        decRecPrinciple = decRecPrinciple + decRecCharges - decDueCharges
                                        decRecCharges = decDueCharges
                                    Else
                                        decRecCharges = decRecCharges + decRecPrinciple
                                        decRecPrinciple = 0
                                    End If
                                End If
                            End If
                            ' Any head recovered beyond its due has the surplus moved into
                            ' RecPrinciple and is capped at its due. From here on, recovered
                            ' penal, interest and charges never exceed their dues. Example:
                            ' RecPenal 150 against DuePenal 100 adds 50 to RecPrinciple and sets
                            ' RecPenal to 100.
                            If Not decRecPenal <= decDuePenal Then
                                decRecPrinciple = decRecPrinciple + decRecPenal - decDuePenal
                                decRecPenal = decDuePenal
                            End If
                            If Not decRecInterest <= decDueInterest Then
                                decRecPrinciple = decRecPrinciple + decRecInterest - decDueInterest
                                decRecInterest = decDueInterest
                            End If
                            If Not decRecCharges <= decDueCharges Then
                                decRecPrinciple = decRecPrinciple + decRecCharges - decDueCharges
                                decRecCharges = decDueCharges
                            End If
                            ' intPaidInstal records whether the all-instalments-due adjustment has
                            ' already run. It is reset for each account and set before the jump
                            ' back, so the recalculate block runs at most twice per account.
                            intPaidInstal = 0
recalculate:
                            ' Totals due and recovered across the four heads; their difference is
                            ' the candidate overdue amount.
                            mOneMonthBefDueAmount = (decTempDue + decDueInterest + decDueCharges + decDuePenal)
                            decTempRec = (decRecPrinciple + decRecInterest + decRecCharges + decRecPenal)
                            decLoanOverDueAmt = mOneMonthBefDueAmount - decTempRec

                            ' Overdue is forced to zero in three cases: recoveries cover the dues,
                            ' the balance plus pending clearing is positive, or no instalment has
                            ' fallen due yet.
                            If decLoanOverDueAmt < 0 Or (decClearBalance + decPendingClg) > 0 Or intDueInst = 0 Then
                                decLoanOverDueAmt = 0
                            End If
                            If decLoanOverDueAmt > 0 And Not intDueInst = 0 Then

                                ' Overdue may not exceed the absolute balance; when it does, due
                                ' principal is rewritten so that total due equals total recovered
                                ' plus that balance. Example: due 5000, recovered 1000 and balance
                                ' -3000 give overdue 4000. That exceeds 3000, so decTempDue is
                                ' lowered until total due is 4000, and overdue becomes 3000.
                                If decLoanOverDueAmt > System.Math.Abs(decrsBalance) Then
                                    decTempDue = decTempRec - decDueInterest - decDueCharges - decDuePenal + System.Math.Abs(decrsBalance)
                                    mOneMonthBefDueAmount = (decTempDue + decDueInterest + decDueCharges + decDuePenal)
                                    decLoanOverDueAmt = System.Math.Abs(decrsBalance)
                                End If
                            End If

                            ' Once every instalment has fallen due, the whole balance counts as
                            ' overdue. Any gap between the overdue amount and the absolute balance
                            ' is added to DueCharges, and control jumps back so the totals are
                            ' recomputed with the larger charges. Example: overdue 3000 with
                            ' balance -5000 raises DueCharges by 2000; on the second pass total
                            ' due grows by 2000 and overdue becomes 5000.
                            If intDueInst >= intNoOfInst And intPaidInstal = 0 Then

                                If decLoanOverDueAmt < System.Math.Abs(decrsBalance) Then
                                    decDueCharges = decDueCharges + System.Math.Abs(decrsBalance) - decLoanOverDueAmt
                                    decLoanOverDueAmt = decLoanOverDueAmt + System.Math.Abs(decrsBalance) - decLoanOverDueAmt
                                End If

                                If decrsBalance < 0 Then
                                    decLoanOverDueAmt = decrsBalance * -1

                                Else
                                    decLoanOverDueAmt = 0
                                End If

                                intPaidInstal = 1
                                GoTo recalculate
                            End If

                            ' Net dues per head after the reallocation above. The penal, interest
                            ' and charges nets cannot be negative here. The principal net can be,
                            ' when recovered principal exceeds due principal.
                            decNetPrnDue = decTempDue - decRecPrinciple
                            decNetIntDue = decDueInterest - decRecInterest
                            decNetChgDue = decDueCharges - decRecCharges
                            decNetPnlDue = decDuePenal - decRecPenal
                            ' Recomputing from the totals means any non-zero overdue written back
                            ' equals TotDue minus TotRec. After the balance cap above, both sides
                            ' give the absolute balance.
                            If decLoanOverDueAmt <> 0 Then decLoanOverDueAmt = mOneMonthBefDueAmount - decTempRec

                            ' When an instalment amount exists, paid instalments are worked out
                            ' from the gap between due and recovered, counted in instalments.
                            ' InstallmentType 0 uses all four heads; other types use principal
                            ' only. Example: DueInstalment 10, due 12000, recovered 9000 and
                            ' instalment 1000 give 10 - 3 = 7 paid; recovering 14000 instead gives
                            ' 12. CShort rounds fractional counts to a whole number, and with no
                            ' instalment amount the stored PaidInstalment is kept.
                            If decInstalmentAmount <> 0 Then
                                If mInstallmentType = 0 Then 'flat rate
                                    mDrawingPower = decTempDue + decDueInterest + decDueCharges + decDuePenal
                                    mBaseDrawingPower = decRecPrinciple + decRecInterest + decRecCharges + decRecPenal
                                Else 'Reducing Balance
                                    mDrawingPower = decTempDue
                                    mBaseDrawingPower = decRecPrinciple
                                End If

                                If mDrawingPower >= mBaseDrawingPower Then
                                    intPaidInst = CShort(intDueInst - ((mDrawingPower - mBaseDrawingPower) / decInstalmentAmount))
                                Else
                                    intPaidInst = CShort(intDueInst + ((mBaseDrawingPower - mDrawingPower) / decInstalmentAmount))
                                End If

                            End If
                            ' Overdue instalments are due minus paid, so the value is negative
                            ' when more instalments are covered than have fallen due.
                            intOverDueInst = intDueInst - intPaidInst

                            ' The balance is written back with its sign reversed; for example,
                            ' -3000 is stored as 3000.
                            decrsBalance = decrsBalance * -1
                            If Not IsDBNull(dtDueFrom) Then
                                dtDueDate = dtDueFrom
                            End If
                            TnsDr = decrsBalance


                            ' Only a negative overdue is clamped here. Unless zeroed earlier, the
                            ' value comes from the due-minus-recovered difference just above.
                            If decLoanOverDueAmt < 0 Then
                                decLoanOverDueAmt = 0
                            End If

                            ' Writes the recomputed figures to this account's scratch row only.
                            ' Each value is concatenated into the statement as a literal, and one
                            ' UPDATE runs per account with a 180-second timeout.
                            sQuery = "UPDATE " & strLoanTempTable & " SET " & _
                                       "dueprinciple=" & decTempDue & "," & _
                                       "DueInterest=" & decDueInterest & "," & _
                                       "RecPrinciple=" & decRecPrinciple & "," & _
                                       "DuePenal=" & decDuePenal & "," & _
                                       "RecPenal=" & decRecPenal & "," & _
                                       "RecInterest=" & decRecInterest & "," & _
                                       "DueCharges=" & decDueCharges & "," & _
                                       "RecCharges=" & decRecCharges & "," & _
                                       "TotDue=" & mOneMonthBefDueAmount & "," & _
                                       "TotRec=" & decTempRec & "," & _
                                       "LoanOverDue=" & decLoanOverDueAmt & "," & _
                                       "DueInstalment=" & intDueInst & "," & _
                                       "Balance=" & decrsBalance & "," & _
                                       "NumberofInst=" & intNoOfInst & "," & _
                                       "NetDuePrn=" & decNetPrnDue & "," & _
                                       "NetDueInt=" & decNetIntDue & "," & _
                                       "NetDueChg=" & decNetChgDue & "," & _
                                       "NetDuePnl=" & decNetPnlDue & "," & _
                                       "PaidInstalment=" & intPaidInst & "," & _
                                       "OverDueInstall=" & intOverDueInst & " " & _
                                       "Where Acno=" & dr("AcNo") & ""
                            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                                i = ExecuteQuery(sQuery, False, 180)
                            Else
                                i = ExecuteQuery(sQuery, True, 180)
                            End If

                        Next
                        ' After the loop the scratch table is read again, sorted by account, so
                        ' the caller sees the written values. On databases other than SQL Server
                        ' this DataTable is already filled before the Finally drops the table.
                        sQuery = "SELECT " & GetFieldNames(strLoanTempTable) & " FROM " & strLoanTempTable & " " & _
                                 "ORDER BY ACNO"
                        Return OpenDataTable(sQuery, strLoanTempTable, True)
                    Else
                        Return Nothing
                    End If
                End With

            Catch ex As Exception
                Throw LANVOVEXError(ex, "CreateLoanOverdueTable", gModuleName, True)
            End Try

        Finally
            ' Cleanup runs on both normal and failing exits. On SQL Server, closing the connection
            ' releases the session that owns the #-table; elsewhere the ordinary table is dropped
            ' explicitly.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                cnClose()
            Else
                Call DropTableExist(strLoanTempTable, True)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Returns account, customer contact, limit, activity, industry and Rate1 details for accounts
    ''' with BaseType 4 or 5. An account appears only if it has a row in every listed table,
    ''' including an IntRateMaster row with RateType 2.
    ''' </summary>
    Public Function GetRSForDAB(ByVal StAcno As Double, ByVal EndAcno As Double) As DataTable
        Dim mSelect As String = ""
        Try
            mSelect = "    select  ind.descr IndDescr, act.descr ActDescr, ac.AcNo, ac.name, LA.Amount, LA.SanctionDate, C.ResAddress1, C.ResAddress2, C.ResAddress3, C.ResCity, " & _
                 " LA.EffectiveDate, LA.RenewalDate, C.ResPhone1, C.ResPhone2, C.CellPhone, " & _
                 " ACD.ActivityCode , ACD.Industry, i.Rate1  from accounts AC, Customer C, LimitAccount LA, " & _
                 " AccountCodes ACD, IntRateMaster I , Industry Ind, ActivityCode ACT " & _
                 " Where " & _
                 " acd.activitycode = ACT.Code and ACD.Industry= Ind.Code and " & _
                 " AC.CustomerNumber = C.Code and AC.AcNo = LA.AcNo and " & _
                 " AC.Acno = ACD.Acno And AC.Acno = i.Acno " & _
                 " and i.Ratetype = 2 and AC.BaseType in (4,5) "

            ' A bound of zero or less leaves that side of the range open. Example: StAcno 0 with
            ' EndAcno 500 returns every matching account up to 500.
            If StAcno > 0 Then mSelect = mSelect & " And AC.AcNo >= " & StAcno & " "
            If EndAcno > 0 Then mSelect = mSelect & " And AC.AcNo <= " & EndAcno & " "
            Return OpenDataTable(mSelect, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSForDAB", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Marks every due head of the loan as fully recovered and sets PaidInstalment equal to
    ''' DueInstalment, all in one statement. Failure shows up only as an exception; the returned
    ''' flag keeps its initial value.
    ''' </summary>
    Public Function UpdateLoanDetailsForAdvRecovery(ByVal LoanAcNo As Long) As Boolean
        Dim blnResult As Boolean = False
        Try
            Dim strSql As String = String.Format("UPDATE LoanDetails SET RecPrinciple=DuePrinciple,RecInterest=DueInterest,RecCharges=DueCharges,RecPenal=DuePenal,PaidInstalment=DueInstalment WHERE Acno={0}", LoanAcNo)
            ExecuteQuery(strSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanDetailsForAdvRecovery", gModuleName, True)
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Lists LoanDetails rows (alias L) that meet three conditions. The clear balance is zero or
    ''' more or the account status is 9; AMSStatus is null or 0; and AMSAllotementNo is present and
    ''' non-empty. Rows are ordered by AMSAllotementNo. GetSelectQuery supplies the select and the
    ''' first table, so the appended text must start with a comma to add further tables before the
    ''' WHERE.
    ''' </summary>
    Public Function GetListForAMSDepreciation(ByVal pWorkingdate As Date) As DataTable
        Dim strSql As String
        Try
            strSql = GetSelectQuery(TableName, "L") & _
                     ", Accounts A, AccountMaster AM WHERE L.Acno=A.AcNo and  L.Acno=AM.AcNo and (AM.Clearbalance>=0 or A.Status=9) and " & _
                     GetIsNullForSQL() & "(L.AMSStatus,0)=0 and " & _
                     GetIsNullForSQL() & "(L.AMSAllotementNo,'') <> '' Order by L.AMSAllotementNo"
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAMSDepreciation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums recoveries per account over a transaction-date range and an account range, returning
    ''' AcNo and Amount ordered by account. Reversed ranges are swapped first, so callers may pass
    ''' bounds in either order.
    ''' </summary>
    Public Function GetRecoveryAmount(ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date, ByVal pFromAcNo As Long, ByVal pToAcNo As Long) As DataTable
        Dim sSql As String
        Dim mSelect As String
        Dim tblName As String
        Dim tempDate As Date
        Dim tempNumber As Long
        Dim pWorkingDate As Date

        Try

            If pFromTrnDate > pToTrnDate Then
                tempDate = pFromTrnDate
                pFromTrnDate = pToTrnDate
                pToTrnDate = tempDate
            End If
            If pFromAcNo > pToAcNo Then
                tempNumber = pFromAcNo
                pFromAcNo = pToAcNo
                pToAcNo = tempNumber
            End If

            'Get WorkingDate
            mSelect = "SELECT WorkingDate FROM BankParameters"
            ' The working date held in BankParameters decides whether DailyTransactions is read at
            ' all: only a range that contains it touches that table.
            pWorkingDate = CDate(ExecuteScalar(mSelect, True))

            'Retrive Transactions
            mSelect = ""

            ' Keeps authorised, status-0 rows with Type below 26. Through the two CASE tests, it
            ' selects rows of any type other than 25 with CrDr below 4, plus Type 25 rows whose
            ' CrDr is 5; the SUM counts the latter as negative. Example: a row with CrDr 1 and
            ' Amount 400 plus a Type 25, CrDr 5 row of 100 net to 300.
            sSql = " (case when Type = 25 then 3 else CrDr end) < 4 " & _
                   " and (case when  Type = 25 then CrDr else 5 end) = 5 AND Authorised=1 AND Status =  0 AND Type < 26 "
            ' Equal bounds use equality instead of BETWEEN; the rows matched are the same either
            ' way.
            If pFromAcNo = pToAcNo Then
                sSql = sSql & " AND AcNo = " & pFromAcNo
            Else
                sSql = sSql & " AND AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo
            End If

            If pFromTrnDate = pToTrnDate Then
                sSql = sSql & " AND TrnDate = '" & GetDateStringForSQL(pFromTrnDate, False) & "' "
            Else
                sSql = sSql & " AND TrnDate BETWEEN '" & GetDateStringForSQL(pFromTrnDate, False) & "' AND '" & GetDateStringForSQL(pToTrnDate, False) & "' "
            End If

            ' A range that is exactly the working date reads DailyTransactions alone. Otherwise a
            ' range within one calendar month reads the table named Trn + month name + year, built
            ' with GetMonthName, and a longer range reads MonthlyTransactions. If the working date
            ' lies inside the range, DailyTransactions rows are added with UNION ALL before
            ' grouping.
            If pFromTrnDate = pWorkingDate AndAlso pToTrnDate = pWorkingDate Then
                mSelect = "SELECT AcNo,sum((case when Type = 25 and CrDr = 5 then -Amount else Amount end)) AS Amount" & _
                          " FROM DailyTransactions" & _
                          " WHERE " & sSql & _
                          " GROUP BY AcNo" & _
                          " ORDER BY AcNo"
            Else
                ' Month and year must both match, so the same month in two different years still
                ' goes to MonthlyTransactions.
                If pFromTrnDate.Month = pToTrnDate.Month AndAlso pFromTrnDate.Year = pToTrnDate.Year Then
                    tblName = "Trn" & GetMonthName(pFromTrnDate.Month, True) & pFromTrnDate.Year
                Else
                    tblName = "MonthlyTransactions"
                End If

                ' UNION ALL keeps identical rows from both sources, which a plain UNION would
                ' merge before they are summed.
                If pWorkingDate >= pFromTrnDate AndAlso pWorkingDate <= pToTrnDate Then
                    mSelect = "SELECT a.AcNo, SUM(a.Amount) AS Amount " & _
                              " FROM (" & _
                              " SELECT AcNo,(case when Type = 25 and CrDr = 5 then -Amount else Amount end) as Amount" & _
                              " FROM DailyTransactions" & _
                              " WHERE " & sSql & _
                              " UNION ALL "
                    mSelect = mSelect & _
                              " SELECT AcNo,(case when Type = 25 and CrDr = 5 then -Amount else Amount end) as Amount" & _
                              " FROM " & tblName & _
                              " WHERE " & sSql & _
                              " ) AS a GROUP BY a.AcNo ORDER BY a.AcNo"
                Else
                    mSelect = mSelect & _
                              " SELECT AcNo,sum((case when Type = 25 and CrDr = 5 then -Amount else Amount end)) AS Amount" & _
                              " FROM " & tblName & _
                              " WHERE " & sSql & _
                              " GROUP BY AcNo" & _
                              " ORDER BY AcNo"
                End If
            End If

            Return OpenDataTable(mSelect, "Transactions", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecoveryAmount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same range handling and table choice as GetRecoveryAmount, but sums payments: rows
    ''' with CrDr above 3, all counted as positive amounts.
    ''' </summary>
    Public Function GetPaymentAmount(ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date, ByVal pFromAcNo As Long, ByVal pToAcNo As Long) As DataTable
        Dim sSql As String
        Dim mSelect As String
        Dim tblName As String
        Dim tempDate As Date
        Dim tempNumber As Long
        Dim pWorkingDate As Date

        Try

            If pFromTrnDate > pToTrnDate Then
                tempDate = pFromTrnDate
                pFromTrnDate = pToTrnDate
                pToTrnDate = tempDate
            End If
            If pFromAcNo > pToAcNo Then
                tempNumber = pFromAcNo
                pFromAcNo = pToAcNo
                pToAcNo = tempNumber
            End If

            'Get WorkingDate
            mSelect = "SELECT WorkingDate FROM BankParameters"
            pWorkingDate = CDate(ExecuteScalar(mSelect, True))

            'Retrive Transactions
            mSelect = ""

            ' Authorised, status-0 rows with Type below 26 and CrDr above 3; unlike the recovery
            ' filter, Type 25 gets no special treatment here.
            sSql = " CrDr > 3 AND Authorised=1 AND Status =  0 AND  Type < 26 "
            If pFromAcNo = pToAcNo Then
                sSql = sSql & " AND AcNo = " & pFromAcNo
            Else
                sSql = sSql & " AND AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo
            End If

            If pFromTrnDate = pToTrnDate Then
                sSql = sSql & " AND TrnDate = '" & GetDateStringForSQL(pFromTrnDate, False) & "' "
            Else
                sSql = sSql & " AND TrnDate BETWEEN '" & GetDateStringForSQL(pFromTrnDate, False) & "' AND '" & GetDateStringForSQL(pToTrnDate, False) & "' "
            End If

            ' Table choice mirrors GetRecoveryAmount. A range of exactly the working date reads
            ' DailyTransactions. Otherwise the per-month or monthly table is read, with
            ' DailyTransactions added by UNION ALL when the working date falls inside the range.
            If pFromTrnDate = pWorkingDate AndAlso pToTrnDate = pWorkingDate Then
                mSelect = "SELECT AcNo,SUM(Amount) AS Amount" & _
                          " FROM DailyTransactions" & _
                          " WHERE " & sSql & _
                          " GROUP BY AcNo" & _
                          " ORDER BY AcNo"
            Else
                If pFromTrnDate.Month = pToTrnDate.Month AndAlso pFromTrnDate.Year = pToTrnDate.Year Then
                    tblName = "Trn" & GetMonthName(pFromTrnDate.Month, True) & pFromTrnDate.Year
                Else
                    tblName = "MonthlyTransactions"
                End If

                If pWorkingDate >= pFromTrnDate AndAlso pWorkingDate <= pToTrnDate Then
                    mSelect = "SELECT a.AcNo, SUM(a.Amount) AS Amount" & _
                              " FROM (" & _
                              " SELECT AcNo,Amount" & _
                              " FROM DailyTransactions" & _
                              " WHERE " & sSql & _
                              " UNION ALL "
                    mSelect = mSelect & _
                              " SELECT AcNo,Amount" & _
                              " FROM " & tblName & _
                              " WHERE " & sSql & _
                              " ) AS a GROUP BY a.AcNo ORDER BY a.AcNo"
                Else
                    mSelect = mSelect & _
                              " SELECT AcNo,SUM(Amount) AS Amount" & _
                              " FROM " & tblName & _
                              " WHERE " & sSql & _
                              " GROUP BY AcNo" & _
                              " ORDER BY AcNo"
                End If
            End If

            Return OpenDataTable(mSelect, "Transactions", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPaymentAmount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns authorised, status-0 transactions for one account from DailyTransactions and
    ''' MonthlyTransactions together, newest first by trndate then entrytime. bytCreditDebitBoth 1
    ''' keeps CrDr below 4, 2 keeps CrDr above 3, and any other value keeps both. A bytTopNoTrn
    ''' above zero limits the number of rows returned.
    ''' </summary>
    Public Function GetTrnlist(ByVal pdblcNo As Long, Optional ByVal bytCreditDebitBoth As Byte = 0, _
    Optional ByVal dtFromDate As Date = Nothing, Optional ByVal dtTODate As Date = Nothing, _
    Optional ByVal bytTopNoTrn As Byte = 0) As DataTable
        Dim strSql As String = Nothing
        Dim tmpSql As String = Nothing
        Dim tmpSql1 As String = Nothing

        Try
            tmpSql = " Authorised=1 AND " & GetIsNullForSQL() & "(Status,0)=0 "

            ' An omitted Date parameter arrives as the default midnight value, which this test
            ' treats as no bound; both date bounds are inclusive.
            If Not IsNothing(dtFromDate) AndAlso IsDate(dtFromDate) AndAlso dtFromDate <> #12:00:00 AM# Then
                tmpSql = tmpSql & " and Trndate >= '" & GetDateStringForSQL(dtFromDate, False) & "'"
            End If

            If Not IsNothing(dtTODate) AndAlso IsDate(dtTODate) AndAlso dtTODate <> #12:00:00 AM# Then
                tmpSql = tmpSql & " and Trndate <= '" & GetDateStringForSQL(dtTODate, False) & "'"
            End If

            If bytCreditDebitBoth = 1 Then
                tmpSql = tmpSql & " and crdr < 4 "
            ElseIf bytCreditDebitBoth = 2 Then
                tmpSql = tmpSql & " and crdr > 3 "
            End If


            tmpSql1 = ""
            ' Oracle limits the rows with RowNum in a WHERE placed after the derived table, while
            ' SQL Server uses TOP on the outer select.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select * from "
                If bytTopNoTrn > 0 Then
                    tmpSql1 = " Where RowNum <= " & bytTopNoTrn
                End If
            Else
                If bytTopNoTrn > 0 Then
                    strSql = "select top " & bytTopNoTrn & " * from "
                Else
                    strSql = "select * from "
                End If
            End If

            ' Both sources are read through their own GetFieldNames lists. UNION ALL needs those
            ' lists to match in column count, order and compatible types.
            strSql = strSql & " (SELECT " & GetFieldNames("DailyTransactions") & _
                         " FROM DailyTransactions WHERE acno =" & pdblcNo & " and " & _
                         tmpSql
            strSql = strSql & " union all  SELECT " & GetFieldNames("MonthlyTransactions") & _
                    " FROM  MonthlyTransactions WHERE acno =" & pdblcNo & " and " & _
                    tmpSql & " ) a  " & tmpSql1 & " order by trndate desc , entrytime desc"

            Return OpenDataTable(strSql, "Transactions", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnlist", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one account's stock transactions on limits whose status is not 9, with due dates
    ''' between pStartDt and pEndDt. A row qualifies if it was done more than one day after its due
    ''' date, or is still not done and was due more than one day before pEndDt. Example: due on day
    ''' 10 and done on day 11 gives 1 - 1 = 0 and is left out; done on day 12 is included.
    ''' </summary>
    Public Function GetRecordForStockDueForOverDue(ByVal pAcNo As Double, ByVal pStartDt As Date, ByVal pEndDt As Date) As DataTable
        Try
            Dim sSql As String
            Dim rs As DataTable
            ' Oracle subtracts dates directly and converts the end-date literal with TO_DATE. SQL
            ' Server uses DateDiff in days and formats the dates with SQLDATEFORMAT.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "select  * from stocktransaction s , limitaccount l  " & _
                                 " where s.acno = l.acno and s.limitno= l.limitnumber and l.status <> 9 " & _
                                 " and s.duedate between '" & GetDateStringForSQL(pStartDt, False) & "' and '" & GetDateStringForSQL(pEndDt, False) & "'" & _
                                 " and    trndate Is Not null And trndate > DueDate And (trndate - DueDate) - 1 > 0  and s.acno = " & pAcNo & _
                                 " union all  select  * from stocktransaction s , limitaccount l  " & _
                                 " where(s.acno = l.acno And s.limitno = l.limitnumber And l.status <> 9) " & _
                                 " and s.duedate between '" & GetDateStringForSQL(pStartDt, False) & "' and '" & GetDateStringForSQL(pEndDt, False) & "'" & _
                                 " and    trndate is  null and (TO_DATE('" & GetDateStringForSQL(pEndDt, False) & "')- duedate)-1 >0  and s.acno = " & pAcNo
            Else
                sSql = "select  * from stocktransaction s , limitaccount l  " & _
                                " where s.acno = l.acno and s.limitno= l.limitnumber and l.status <> 9 " & _
                                " and s.duedate between '" & pStartDt.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDt.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and    trndate Is Not null And trndate > DueDate And DateDiff(d, DueDate, trndate) - 1 > 0  and s.acno = " & pAcNo & _
                                " union all  select  * from stocktransaction s , limitaccount l  " & _
                                " where(s.acno = l.acno And s.limitno = l.limitnumber And l.status <> 9) " & _
                                " and s.duedate between '" & pStartDt.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDt.ToString(SQLDATEFORMAT(False)) & "'" & _
                                " and    trndate is  null and datediff(d,duedate,'" & pEndDt.ToString(SQLDATEFORMAT(False)) & "')-1 >0  and s.acno = " & pAcNo & _
                                " order by s.acno "
            End If
            rs = OpenDataTable(sSql, rs, "", True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAMSDepreciation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves all pending changes in the caller's table through UpdateDataTable with True as its
    ''' flag, and returns whatever UpdateDataTable returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When sQuery is supplied, it runs unchanged in place of the default LoanDetails select for
    ''' AcNo, so the caller's text decides the columns and filter. The returned table is still named
    ''' after TableName.
    ''' </summary>
    Public Function GetRecord(ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strsql As String
        Try
            If IsNothing(sQuery) Then
                strsql = "Select " & GetFieldNames(TableName) & " from LoanDetails where Acno = " & AcNo
            Else
                strsql = sQuery
            End If

            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the earliest instalment date that has no payment date for the account. MIN over no
    ''' rows gives null, which, like a missing result, yields the midnight default date; callers
    ''' must treat that value as none.
    ''' </summary>
    Public Function GetLoanRepayForReverseReceivableInterest(ByVal dblAcno As Double) As Date
        Try
            Dim sSql As String
            Dim objAmt As Object

            sSql = "select MIN(InstalmentDate) from LoanRepaymentsSchedule where Acno=" & dblAcno & " and PaymentDate is null"
            objAmt = ExecuteScalar(sSql, True)
            If IsNothing(objAmt) Then GetLoanRepayForReverseReceivableInterest = #12:00:00 AM# : Exit Function
            If IsDBNull(objAmt) Then GetLoanRepayForReverseReceivableInterest = #12:00:00 AM# : Exit Function
            GetLoanRepayForReverseReceivableInterest = CDate(objAmt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepayForReverseReceivableInterest", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts with BaseType 5 that are not in status 9, have ProcessOver 1, and have
    ''' IntRevers null or not 1. Accounts and LoanDetails are joined by account number, every column
    ''' of both is returned, and rows are ordered by account.
    ''' </summary>
    Public Function GetListForIntReversal() As DataTable
        Dim sSql As String
        Try

            sSql = "select *from accounts,LoanDetails " & _
                          " where BaseType=5 and Status <> 9 and ProcessOver =1 and " & GetIsNullForSQL() & "(IntRevers,0) <> 1 and accounts.Acno=LoanDetails.Acno " & _
                          " order by accounts.Acno"
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForIntReversal", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Overwrites Amount and CurrencyAmount on status-0 DailyTransactions rows with Type below 26,
    ''' CrDr 1 or 3, and transactioncode equal to iBranchCode. With blnByAcno, rows are picked by
    ''' dblAcno and TDBatchNumber equal to iBatchID; otherwise they are picked by auto equal to
    ''' iAuto, and the other selector is ignored. True is returned whenever the statement runs, even
    ''' if no row changed.
    ''' </summary>
    Public Function UpdateTransactionAmount(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iAuto As Integer, ByVal mAmount As Decimal, ByVal mCurrencyAmount As Decimal, Optional ByVal blnByAcno As Boolean = False, Optional ByVal dblAcno As Double = 0) As Boolean
        Dim ssql As String = ""
        Try
            If blnByAcno Then
                ssql = "update dailytransactions set Amount = " & CStr(mAmount) & ",CurrencyAmount = " & CStr(mCurrencyAmount) & " " & _
                              " where transactioncode = " & CStr(iBranchCode) & " and  (crdr =3 or crdr =1) " & _
                              " and status = 0 and type < 26 and acno= " & dblAcno & " and TDBatchNumber =" & CStr(iBatchID)
            Else
                ssql = "update dailytransactions set Amount = " & CStr(mAmount) & ",CurrencyAmount = " & CStr(mCurrencyAmount) & " " & _
                              " where transactioncode = " & CStr(iBranchCode) & " and  (crdr =3 or crdr =1) " & _
                              " and status = 0 and type < 26 and auto= " & CStr(iAuto)
            End If
            ExecuteQuery(ssql, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTransactionAmount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Subtracts decAmount from the account's ClearBalance, treating a null balance as 0; for
    ''' example, a null balance and 250 give -250. A negative amount therefore adds to the balance.
    ''' </summary>
    Public Function UpdateAcBalacne(ByVal dblAcno As Double, ByVal decAmount As Decimal) As Boolean
        Dim ssql As String = ""
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ssql = "update accountmaster set ClearBalance = nvl(ClearBalance,0)  - " & CStr(decAmount) & " where  acno= " & CStr(dblAcno)
            Else
                ssql = "update accountmaster set ClearBalance = isnull(ClearBalance,0)  - " & CStr(decAmount) & " where  acno= " & CStr(dblAcno)
            End If
            ExecuteQuery(ssql, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcBalacne", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Snapshots the loan's current LoanDetails row and repayment schedule into
    ''' LoanDetailsAuthQueue and LoanRepaySchAuthQueue under a new CorrBatchId.
    ''' PassRejectLoanDetailsCorrection can later restore these snapshots, using the same account
    ''' and batch id.
    ''' </summary>
    Public Function SaveLoanDetailsBeforeCorrection(ByVal pLoanAcNo As Long, ByVal pCorrOpr As Integer, _
                                              ByVal pCorrNode As Integer, ByVal pWorkingDate As Date) As Boolean
        Dim mBatchId As Integer
        Dim rs, rsQueue As DataTable
        Dim rsRow, rsQueueRow As DataRow
        Dim clmn As DataColumn
        Try
            ' The batch id comes from GetNextAutoNo over LoanDetailsAuthQueue.CorrBatchId. The
            ' same id is stamped into both queue tables, which ties the two snapshots together.
            mBatchId = GetNextAutoNo("LoanDetailsAuthQueue", "CorrBatchId")

            ' Pending snapshots of the account (CorrAuthorised null or 0) are deleted first, so a
            ' new snapshot replaces any pending one; authorised batches are kept.
            ExecuteQuery("Delete From LoanDetailsAuthQueue Where AcNo=" & pLoanAcNo & _
                                                    " and " & GetIsNullForSQL() & "(CorrAuthorised,0)=0", True, 180)

            rs = OpenDataTable(GetSelectQuery(TableName) & _
                                                " Where AcNo=" & pLoanAcNo, "", True)
            ' The condition 1=2 returns no rows but yields an empty table with the queue's
            ' columns, ready to receive new rows.
            rsQueue = OpenDataTable(GetSelectQuery("LoanDetailsAuthQueue") & _
                                                   " where 1=2", "LoanDetailsAuthQueue", True)

            ' Columns are copied by name, and only where the queue has a column of that name. The
            ' correction stamp fields are set inside the column loop, so they are rewritten once
            ' per column with the same values.
            For Each rsRow In rs.Rows
                rsQueueRow = rsQueue.NewRow
                rsQueue.Rows.Add(rsQueueRow)
                For Each clmn In rs.Columns
                    If rsQueue.Columns.Contains(clmn.ColumnName) Then
                        rsQueueRow(clmn.ColumnName) = rsRow(clmn.ColumnName)
                    End If
                    rsQueueRow("CorrBatchId") = mBatchId
                    rsQueueRow("CorrOpr") = pCorrOpr
                    rsQueueRow("CorrNode") = pCorrNode
                    rsQueueRow("CorrDate") = pWorkingDate
                    rsQueueRow("CorrTime") = Now
                Next
            Next
            UpdateDataTable(rsQueue)

            ' The schedule snapshot follows the same pattern, but each copied row is stamped with
            ' CorrBatchId only.
            ExecuteQuery("Delete From LoanRepaySchAuthQueue Where AcNo=" & pLoanAcNo & _
                       " and " & GetIsNullForSQL() & "(CorrAuthorised,0)=0", True, 180)

            rs = OpenDataTable(GetSelectQuery("LoanRepaymentsSchedule") & _
                               " Where AcNo=" & pLoanAcNo, "", True)
            rsQueue = OpenDataTable(GetSelectQuery("LoanRepaySchAuthQueue") & _
                                   " where 1=2", "LoanRepaySchAuthQueue", True)

            For Each rsRow In rs.Rows
                rsQueueRow = rsQueue.NewRow
                rsQueue.Rows.Add(rsQueueRow)
                For Each clmn In rs.Columns
                    If rsQueue.Columns.Contains(clmn.ColumnName) Then
                        rsQueueRow(clmn.ColumnName) = rsRow(clmn.ColumnName)
                    End If
                    rsQueueRow("CorrBatchId") = mBatchId
                Next
            Next
            UpdateDataTable(rsQueue)


            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveLoanDetailsBeforeCorrection", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Completes a correction batch for one account. On Reject, the live LoanDetails row is
    ''' overwritten with the snapshot values and the live schedule is replaced by the snapshot
    ''' schedule. On Pass, the live data stays as it is. In both cases the batch's queue rows are
    ''' marked authorised.
    ''' </summary>
    Public Function PassRejectLoanDetailsCorrection(ByVal pLoanAcNo As Long, _
                                     ByVal pBatchId As Integer, ByVal pCorrSpr As Integer, _
                                     ByVal pCorrAuthNode As Integer, ByVal pWorkingDate As Date, _
                                     ByVal pAuthoId As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim rs, rsQueue As DataTable
        Dim rsRow, rsQueueRow As DataRow
        Dim clmn As DataColumn

        Try
            rs = OpenDataTable(GetSelectQuery(TableName) & _
                               " Where AcNo=" & pLoanAcNo, TableName, True)
            rsQueue = OpenDataTable(GetSelectQuery("LoanDetailsAuthQueue") & _
                                                   " Where AcNo=" & pLoanAcNo & _
                                                   " and CorrBatchId=" & pBatchId, "LoanDetailsAuthQueue", True)
            ' The account must have a LoanDetails row: Rows(0) throws on an empty result, and that
            ' error is rethrown through LANVOVEXError.
            rsRow = rs.Rows(0)
            For Each rsQueueRow In rsQueue.Rows
                ' On Reject, every snapshot column that also exists in LoanDetails is copied back
                ' to the live row. If a batch held several rows, the last one wins.
                If pAuthoId = EnumClass.TransactionPassRejectEnum.Reject Then
                    For Each clmn In rsQueue.Columns
                        If rs.Columns.Contains(clmn.ColumnName) Then
                            rsRow(clmn.ColumnName) = rsQueueRow(clmn.ColumnName)
                        End If
                    Next
                End If

                ' Each queue row records the decision: CorrStatus 0 for Pass or 9 for Reject,
                ' along with the approving operator, node, working date and current time.
                rsQueueRow("CorrAuthorised") = 1
                If pAuthoId = EnumClass.TransactionPassRejectEnum.Pass Then
                    rsQueueRow("CorrStatus") = 0
                Else
                    rsQueueRow("CorrStatus") = 9
                End If
                rsQueueRow("CorrAuthOpr") = pCorrSpr
                rsQueueRow("CorrAuthNode") = pCorrAuthNode
                rsQueueRow("CorrAuthDate") = pWorkingDate
                rsQueueRow("CorrAuthTime") = Now
            Next
            ' The live row is saved before the queue rows; on Pass it is saved unchanged.
            UpdateDataTable(rs, True)
            UpdateDataTable(rsQueue, True)

            ' Reject deletes the account's whole live schedule before the snapshot rows are
            ' inserted; Pass leaves the live schedule untouched.
            If pAuthoId = EnumClass.TransactionPassRejectEnum.Reject Then
                ExecuteQuery("Delete From LoanRepaymentsSchedule Where AcNo=" & pLoanAcNo, True, 180)
            End If

            ' An empty LoanRepaymentsSchedule table (1=2) is opened only to receive the restored
            ' rows.
            rs = OpenDataTable(GetSelectQuery("LoanRepaymentsSchedule") & _
                                               " Where 1=2", "LoanRepaymentsSchedule", True)
            rsQueue = OpenDataTable(GetSelectQuery("LoanRepaySchAuthQueue") & _
                                                   " Where AcNo=" & pLoanAcNo & _
                                                   " and CorrBatchId=" & pBatchId, "LoanRepaySchAuthQueue", True)
            For Each rsQueueRow In rsQueue.Rows
                If pAuthoId = EnumClass.TransactionPassRejectEnum.Reject Then
                    rsRow = rs.NewRow
                    rs.Rows.Add(rsRow)
                    For Each clmn In rsQueue.Columns
                        If rs.Columns.Contains(clmn.ColumnName) Then
                            rsRow(clmn.ColumnName) = rsQueueRow(clmn.ColumnName)
                        End If
                    Next
                End If

                ' Schedule queue rows get only CorrAuthorised, not the status and approver stamps
                ' that the LoanDetails queue rows receive.
                rsQueueRow("CorrAuthorised") = 1
            Next
            UpdateDataTable(rs, True)
            UpdateDataTable(rsQueue, True)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectLoanDetailsCorrection", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending correction batches for one branch, with the account name and the AlphaCode of
    ''' the operator who entered them. The left join keeps batches whose operator has no Users row.
    ''' The pending and branch tests sit in the ON clause of an inner join, where they filter the
    ''' same way a WHERE would.
    ''' </summary>
    Public Function GetListForLoanDetailsAuthorisation(ByVal pBranchId As Integer) As DataTable
        Dim strSql As String
        Try
            strSql = "Select Q.CorrBatchId, Q.Acno, A.Name, U.AlphaCode, " & _
                           "Q.CorrDate, Q.CorrNode, Q.CorrOpr " & _
                           "From LoanDetailsAuthQueue Q Left Outer Join " & _
                           "Users U on Q.CorrOpr=U.Code Inner Join " & _
                           "Accounts A on Q.AcNo=A.AcNo  and " & _
                           GetIsNullForSQL() & "(Q.CorrAuthorised,0)=0 and " & _
                           "Q.BranchCode=" & pBranchId & " " & _
                           " Order by Q.AcNo"
            Return OpenDataTable(strSql, "LoanDetailsAuthQueue", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForLoanDetailsAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills the four ByRef tables for a before-and-after view of one batch. The old pair comes
    ''' from the queue snapshot for pBatchId; the new pair comes from the live LoanDetails row and
    ''' schedule.
    ''' </summary>
    Public Sub GetDetailsForAuthorisation(ByVal pLoanAcNo As Long, ByVal pBatchId As Integer, _
                                          ByRef dtOldLoanDet As DataTable, ByRef dtOldRepay As DataTable, _
                                          ByRef dtNewLoanDet As DataTable, ByRef dtNewRepay As DataTable)
        Try
            dtOldLoanDet = OpenDataTable(GetSelectQuery("LoanDetailsAuthQueue") & _
                                    " Where AcNo=" & pLoanAcNo & _
                                    " and CorrBatchId=" & pBatchId, "", True)
            dtNewLoanDet = OpenDataTable(GetSelectQuery(TableName) & _
                                        " Where AcNo=" & pLoanAcNo, "", True)
            dtOldRepay = GetRepayDetailsForAuthorisation(True, pLoanAcNo, pBatchId)
            dtNewRepay = GetRepayDetailsForAuthorisation(False, pLoanAcNo, pBatchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDetailsForAuthorisation", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' True returns the snapshot schedule for the batch and False returns the live schedule; both
    ''' are ordered by SerialNo. This method has no handler of its own, so errors reach the caller
    ''' unwrapped.
    ''' </summary>
    Public Function GetRepayDetailsForAuthorisation(ByVal blnOldRepay As Boolean, _
                                 ByVal pLoanAcNo As Long, ByVal pBatchId As Integer) As DataTable
        If blnOldRepay Then
            Return OpenDataTable(GetSelectQuery("LoanRepaySchAuthQueue") & _
                " Where AcNo=" & pLoanAcNo & _
                " and CorrBatchId=" & pBatchId & _
                " Order By SerialNo", "", True)
        Else
            Return OpenDataTable(GetSelectQuery("LoanRepaymentsSchedule") & _
                               " Where AcNo=" & pLoanAcNo & _
                               " Order By SerialNo", "", True)
        End If

    End Function


    ''' <summary>
    ''' Counts pending snapshot rows for the account. A null or missing count is treated as 0, and
    ''' any positive count returns True.
    ''' </summary>
    Public Function IsLoanDetailsUnAuthorised(ByVal pAcNo As Long) As Boolean
        Dim strSql As String
        Dim iCount As Object
        Try
            strSql = "Select Count(*) From LoanDetailsAuthQueue Where AcNo=" & pAcNo & _
                    " and " & GetIsNullForSQL() & "(CorrAuthorised,0)=0 "

            iCount = ExecuteScalar(strSql, True)
            If IsNothing(iCount) OrElse IsDBNull(iCount) Then iCount = 0

            If iCount > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoanDetailsUnAuthorised", gModuleName, True)
        Finally
            iCount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends two kinds of rows to LoanClosingTrn for mTrndate, both with Status 1. Type 1 rows
    ''' cover BaseType 5 accounts not in status 9 whose ClearBalance is 0 and differs from
    ''' OpeningBalance. Type 2 adds one row per status-0, Type 26 daily transaction on such accounts
    ''' whose silentinterest is null or 0. Nothing is deleted first, so a second run for the same
    ''' date adds the rows again.
    ''' </summary>
    Public Function TrnForStaffLoanClosing(ByVal mTrndate As Date) As Boolean
        Dim strInsert As String
        Try

            strInsert = "insert into LoanClosingTrn (Acno,BranchCode,trndate,Type,Status) select a.Acno,a.branchCode,'" & mTrndate.ToString(SQLDATEFORMAT(False)) & "',1,1 from accounts a,accountmaster b where a.acno =b.acno and a.status <> 9 and a.openingbalance <> b.clearbalance and b.clearbalance = 0 and a.basetype = 5"
            ExecuteQuery(strInsert, True, 180)

            strInsert = "insert into LoanClosingTrn (Acno,BranchCode,trndate,Type,Status) select Acno,branchCode,'" & mTrndate.ToString(SQLDATEFORMAT(False)) & "',2,1  from dailytransactions where type = 26 and status = 0 and acno in(select acno from accountmaster where isnull(silentinterest,0) = 0 and acno in(select acno from accounts where status <> 9 and basetype = 5))"
            ExecuteQuery(strInsert, True, 180)


            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TrnForStaffLoanClosing", gModuleName, True)

        Finally
            strInsert = ""

        End Try
    End Function


    ''' <summary>
    ''' Returns a one-row table whose principlebreakup is the sum over schedule rows dated on or
    ''' before pStartDate; with no such rows the sum is null.
    ''' </summary>
    Public Function GetDuePrincipleFromSch(ByVal PAcno As Double, ByVal pStartDate As Date) As DataTable
        Dim strDSql As String
        Dim rstempDue As DataTable
        Try
            strDSql = "select sum(principlebreakup) as principlebreakup from loanrepaymentsschedule where instalmentdate <= '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' and acno = " & PAcno
            rstempDue = OpenDataTable(strDSql, rstempDue, "", True)
            Return rstempDue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDuePrincipleFromSch", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' On Oracle, the query sums over future schedule rows (after mTrnDate) the part of
    ''' CreditAmount beyond PrincipleBreakUp, where that part is positive; nvl makes an empty set
    ''' give 0. On SQL Server, the query instead gives, for each future row with a credit, the
    ''' smaller of CreditAmount and Interest. Example: credit 800 with interest 300 gives 300, and
    ''' credit 200 with interest 300 gives 200.
    ''' </summary>
    Public Function GetAdvanceInstRecAmtFromSchForEMI(ByVal pAcno As Double, ByVal mTrnDate As Date) As Decimal
        Dim mSql As String
        Dim objAdvAmt As Object
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mSql = "select nvl(sum(nvl(creditamount,0) - nvl(principlebreakup,0)),0) as AdvIntAmt" & _
                   " from loanrepaymentsschedule where acno =" & pAcno & _
                   "  and instalmentdate >'" & mTrnDate.ToString(SQLDATEFORMAT(False)) & "' and (nvl(creditamount,0) - nvl(principlebreakup,0) )> 0"
            Else
                mSql = "select case when isnull(creditamount,0) <= isnull(interest,0)  then isnull(creditamount,0)" & _
                        " when isnull(creditamount,0)>=isnull(interest,0) then isnull(interest,0)" & _
                        " else  0 end as AdvIntAmt" & _
                       " from loanrepaymentsschedule " & _
                       " where acno =" & pAcno & _
                       "  and instalmentdate >'" & mTrnDate.ToString(SQLDATEFORMAT(False)) & "' and (isnull(creditamount,0))> 0 "
            End If


            objAdvAmt = ExecuteScalar(mSql, True)
            ' A missing scalar result returns 0.
            If IsNothing(objAdvAmt) Then GetAdvanceInstRecAmtFromSchForEMI = 0 : Exit Function
            GetAdvanceInstRecAmtFromSchForEMI = CDec(objAdvAmt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdvanceInstRecAmtFromSchForEMI", gModuleName, True)
        Finally
            mSql = ""

        End Try
    End Function

    ''' <summary>
    ''' Checks two conditions: the account's type has BaseType 5 and intonemibasis 1, and the
    ''' account has more than six schedule rows with serial number above 0, dated after mTrnDate,
    ''' that already carry a payment date. If both hold, the account's type-99 remark is replaced
    ''' with an alert remark. With six or fewer such rows, or no row at all, nothing is changed, so
    ''' an existing type-99 remark stays.
    ''' </summary>
    Public Function SetRemarksForAlertofEMIAdvanceInst(ByVal pAcno As Double, ByVal mTrnDate As Date, ByVal mBranchCode As Integer, ByVal pActype As Integer, ByVal pCurrCode As String) As Boolean
        Dim mSql As String
        Dim objAccount As Object
        Try

            mSql = "select " & GetIsNullForSQL() & "(acno,0) as Acno from loanrepaymentsschedule" & _
                   " where acno in(select acno from accounts a,accounttype t" & _
                   " where a.actype =t.code and a.currencycode = t.currencycode" & _
                   " and t.basetype = 5" & _
                   " and t.intonemibasis = 1)" & _
                   " and serialno > 0 and instalmentdate >'" & mTrnDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                   " and paymentdate is not null  and acno = " & pAcno & _
                   " group by acno" & _
                   " having count(*) > 6 "


            objAccount = ExecuteScalar(mSql, True)
            If CDbl(objAccount) > 0 Then
                ' Delete-then-insert leaves at most one type-99 remark per account from this
                ' method. The Oracle insert draws auto from SEQ_Remarks, while the SQL Server
                ' insert leaves that column out.
                mSql = "Delete from remarks " & _
                       " where acno = " & pAcno & " and type = 99"
                ExecuteQuery(mSql, True, 180)
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    mSql = "insert into remarks (branchcode,acno,Remarks,type)" & _
                          " values(" & mBranchCode & "," & pAcno & ",'More than 6 Advance Instalment Paid ',99) "
                Else
                    mSql = "insert into remarks (auto,branchcode,acno,Remarks,type)" & _
                          " values(SEQ_Remarks.NextVal," & mBranchCode & "," & pAcno & ",'More than 6 Advance Instalment Paid ',99) "
                End If
                ExecuteQuery(mSql, True, 180)
            End If


            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRemarksForAlertofEMIAdvanceInst", gModuleName, True)
        Finally
            mSql = ""
            objAccount = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Raised by GenerateNewRepSchd_Utility once for each account it processes, carrying a progress
    ''' message.
    ''' </summary>
    Public Event NotifyMsg As NotifyMsgEventHandler
    Public Delegate Sub NotifyMsgEventHandler(ByVal pMsg As String)
    ''' <summary>
    ''' Thin pass-throughs to the inherited helpers, defaulting the connection flag to True and the
    ''' timeout to 180.
    ''' </summary>
    Public Function executeQueryNew(ByVal strSql As String, Optional ByVal CloseTheConnection As Boolean = True, Optional ByVal pQryTimeOut As Short = 180) As Integer
        Return ExecuteQuery(strSql, CloseTheConnection, pQryTimeOut)
    End Function
    Public Function executeSclarNew(ByVal strSql As String, Optional ByVal CloseTheConnection As Boolean = True, Optional ByVal pQryTimeOut As Short = 180) As Object
        Return ExecuteScalar(strSql, CloseTheConnection)
    End Function
    Public Function OpenDataTableNew(ByVal strSql As String, Optional ByVal TableName As String = "") As DataTable
        Return OpenDataTable(strSql, TableName, True)
    End Function
    ''' <summary>
    ''' Wraps failures using the literal text dLoanDetails as the module name instead of
    ''' gModuleName.
    ''' </summary>
    Public Function UpdateDataTableNew(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDataTable", "dLoanDetails", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the loan's InstallmentType, or 0 when no LoanDetails row exists for the account.
    ''' </summary>
    Public Function GetLoanInstallmentType(ByVal pAcno As Double) As Short
        Dim objInstType As Object
        Dim strsql As String
        Try
            strsql = "select installmenttype from loandetails where acno =" & pAcno
            objInstType = ExecuteScalar(strsql, True)
            If IsNothing(objInstType) Then GetLoanInstallmentType = 0 : Exit Function
            GetLoanInstallmentType = CShort(objInstType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInstallmentType", gModuleName, True)
        Finally
            strsql = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns details for one customer's accounts that are not in status 9 and have LoanDetails.
    ''' Each row holds the name, guarantor name, sanction date, principal, RateType 2 rate,
    ''' instalment count, latest payment date, clear balance and overdue5. The query uses SQL Server
    ''' syntax (TOP, isnull). The surety and limit joins can produce one row per surety or limit,
    ''' ordered by account.
    ''' </summary>
    Public Function GetCustomerLoanDetails(ByVal custNo As Long) As DataTable
        Try
            Dim sSql As String
            Dim rs As DataTable
            sSql = "select A.Name,cs.name loanguarantor,A.Acno,la.sanctiondate,l.principle, " & _
                       "(select top 1 rate1 from intratemaster where  acno = l.acno and ratetype=2 ) roi, " & _
                       "l.numberofinst,la.sanctiondate ApprovedOn, " & _
                       "(select top 1 paymentdate from loanrepaymentsschedule where  acno = l.acno order by paymentdate desc) lastInstPaidDate, " & _
                       "am.clearbalance, l.overdue5 " & _
                       "from accounts a inner join loandetails l on a.acno = l.acno and " & _
                       "a.customernumber = " & custNo & " and isnull(a.status,0) <> 9 " & _
                       "inner join accountmaster am on a.acno = am.acno " & _
                       "left outer join SuretyAccount sa on l.acno = sa.acno and isnull(sa.status,0) <> 9 " & _
                       "inner join SuretyMaster sm on sa.suretycode = sm.auto " & _
                       "left outer join customer cs on sm.custno = cs.code " & _
                       "left outer join limitaccount la on l.acno = la.acno  and isnull(sa.status,0) <> 9 " & _
                       "order by acno"
            rs = OpenDataTable(sSql, rs, "", True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerLoanDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the schedule entries dated strictly after pStartDate and returns, through the ByRef
    ''' arguments, the earliest date, the latest date and their count. The aggregate always yields
    ''' one row, so mNoOfInst is always set (0 when no entries remain). When there are no entries,
    ''' both dates keep their incoming values.
    ''' </summary>
    Public Sub GetLoanDetailsFromRepaySch(ByVal pAcNo As Long, ByVal pStartDate As Date, _
                                          ByRef mNoOfInst As Short, _
                                          ByRef mFirstInstDate As Date, _
                                          ByRef mLoanMaturityDate As Date)
        Try
            Dim rsTemp As DataTable
            Dim mqry As String
            mqry = "select Min(instalmentdate) as NextInstDate, Max(instalmentdate) as LoanMaturityDate,Count(*) NoOfInst " & _
                   "from loanrepaymentsschedule " & _
                   "where instalmentdate > '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' and acno = " & pAcNo
            rsTemp = OpenDataTable(mqry, "", True)

            If rsTemp.Rows.Count > 0 Then
                If Not IsDBNull(rsTemp.Rows(0).Item("NextInstDate")) Then
                    mFirstInstDate = rsTemp.Rows(0).Item("NextInstDate")
                End If
                If Not IsDBNull(rsTemp.Rows(0).Item("LoanMaturityDate")) Then
                    mLoanMaturityDate = rsTemp.Rows(0).Item("LoanMaturityDate")
                End If
                If Not IsDBNull(rsTemp.Rows(0).Item("NoOfInst")) Then
                    mNoOfInst = rsTemp.Rows(0).Item("NoOfInst")
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanDetailsFromRepaySch", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Always rewrites InstalmentAmount, NumberOfInst, PaidInstalment, DueInstalment and
    ''' NextInstDate, and clears overdue2. Principle, DuePrinciple, RecPrinciple and
    ''' LoanMaturityDate change only when a value is supplied, so this method cannot write zero to
    ''' them.
    ''' </summary>
    Public Function UpdateLoanInfo(ByVal pAcno As Double, ByVal pNewInstAmt As Decimal, _
                                   ByVal pNumberofInst As Long, ByVal pPaidInst As Long, _
                                   ByVal pDueInst As Long, ByVal pNextInstDate As Object, _
                                   Optional ByVal pPrinciple As Decimal = 0, _
                                   Optional ByVal pRecPrinciple As Decimal = 0, _
                                   Optional ByVal pDuePrinciple As Decimal = 0, _
                                   Optional ByVal pLoanMaturityDate As Date = #12:00:00 AM#) As Boolean
        Try
            Dim strSql As String
            strSql = "update loandetails set instalmentamount=" & pNewInstAmt & _
                      ",numberofinst=" & pNumberofInst & ",paidinstalment=" & _
                      pPaidInst & ",dueinstalment=" & pDueInst & _
                      ",nextinstdate='" & GetDateStringForSQL(pNextInstDate, False) & "' "
            If pPrinciple > 0 Then
                strSql = strSql & ",Principle=" & pPrinciple
            End If
            ' DuePrinciple takes pDuePrinciple when that is positive. Otherwise, when all due
            ' instalments are paid and pRecPrinciple is positive, DuePrinciple is set equal to the
            ' recovered principal. Example: DueInst 5, PaidInst 5, pRecPrinciple 40000 and
            ' pDuePrinciple 0 write 40000 to both DuePrinciple and RecPrinciple.
            If pDuePrinciple > 0 Then
                strSql = strSql & ",DuePrinciple=" & pDuePrinciple
            ElseIf pDueInst = pPaidInst And pRecPrinciple > 0 Then
                strSql = strSql & ",DuePrinciple=" & pRecPrinciple
            End If

            If pRecPrinciple > 0 Then
                strSql = strSql & ",RecPrinciple=" & pRecPrinciple
            End If

            strSql = strSql & ",overdue2= 0 "

            ' The midnight default date marks the optional maturity date as not supplied.
            If Not IsDateNull(pLoanMaturityDate) AndAlso pLoanMaturityDate <> #12:00:00 AM# Then
                strSql = strSql & ",LoanMaturityDate='" & GetDateStringForSQL(pLoanMaturityDate, False) & "' "
            End If

            strSql = strSql & " where acno=" & pAcno
            ExecuteQuery(strSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanInfo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns two totals through the ByRef arguments. poutDrInt sums MonthlyTransactions Type 21
    ''' amounts with CrDr 4 to 6, dated from the account's opening date through pWorkingDate.
    ''' poutEMIInt sums Interest over the account's whole repayment schedule. Both start at 0 and
    ''' stay 0 when their sum is null.
    ''' </summary>
    Public Function GetEMIIntAndDrIntForAcClosing(ByVal pAcno As Double, ByVal pWorkingDate As Object, ByRef poutEMIInt As Decimal, ByRef poutDrInt As Decimal) As Boolean
        Dim strSQL As String
        Dim rs1 As New DataTable
        Dim myAc As New dAccounts
        Dim rs2 As New DataTable
        Dim mAccountOpDate As Object
        Try
            GetEMIIntAndDrIntForAcClosing = True
            poutEMIInt = 0
            poutDrInt = 0
            rs2 = myAc.GetRecord(pAcno, "")
            If rs2.Rows.Count > 0 Then
                mAccountOpDate = rs2.Rows(0).Item("OpeningDate")
            End If

            strSQL = "select sum(amount) from MonthlyTransactions" & _
                     " where acno=" & pAcno & _
                     " and type=21 and crdr between 4 and 6" & _
                     "and TrnDate  between '" & GetDateStringForSQL(mAccountOpDate, False) & "'" & _
                     " and '" & GetDateStringForSQL(pWorkingDate, False) & "' "
            rs1 = OpenDataTable(strSQL, TableName, True)
            If rs1.Rows.Count > 0 Then If Not IsDBNull(rs1.Rows(0).Item(0)) Then poutDrInt = CDec(rs1.Rows(0).Item(0))

            strSQL = "select sum(interest) from loanrepaymentsschedule where acno=" & pAcno
            rs1 = OpenDataTable(strSQL, TableName, True)
            If rs1.Rows.Count > 0 Then If Not IsDBNull(rs1.Rows(0).Item(0)) Then poutEMIInt = CDec(rs1.Rows(0).Item(0))
            rs1 = Nothing

        Catch ex As Exception
            GetEMIIntAndDrIntForAcClosing = False
            Throw LANVOVEXError(ex, "GetEMIIntAndDrIntForAcClosing", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the OverDueHistory snapshot for pTrnDate. Rows for that date are deleted first, so
    ''' a rerun replaces them rather than adding duplicates. One row is then inserted per
    ''' LoanDetails account, joined to its Accounts and AccountMaster rows.
    ''' </summary>
    Public Function TransferToLoanOverDueHistory(ByVal pTrnDate As Date, ByRef pErrMsg As String) As Boolean
        Dim i As Integer
        Dim strSql As String
        Dim sSql As New System.Text.StringBuilder

        Try
            'Remove Old Data
            strSql = "delete from OverDueHistory where trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            i = ExecuteQuery(strSql, True, 300)

            ' The insert column list and the select list are matched by position, so both must
            ' keep the same order; ld.Overdue5 feeds the Overdue column.
            sSql.Append("Insert Into OverDueHistory(")
            sSql.Append("TrnDate,Acno,DrawingPower,LimitAmount,LimitRenDate,DocRenDate,StockRenDate,")
            sSql.Append("InstalmentAmount,Principle,DuePrinciple,DueInterest,DueCharges,RecPrinciple,")
            sSql.Append("RecInterest,RecCharges,FirstInstDate,NextInstDate,LastDisbDate,NumberOfInst,")
            sSql.Append("DueInstalment,PaidInstalment,InstFrequency,InstallmentType,DueSilentInterest,")
            sSql.Append("RecSilentInterest,DueSilentPenal,DueSilentCharges,DuePenal,RecPenal,LoanMaturityDate,")
            sSql.Append("LoanRepPattern,ShadowPrinciple,ShadowInterest,ShadowPenal,ShadowCharges,CustomerNumber,")
            sSql.Append("AcStatus,OpeningDate,ClosingDate,OpeningBalance,ClearBalance,PendingClg,")
            sSql.Append("NPA,NPACode,NPAInterest,Overdue)")
            sSql.Append("Select '" & GetDateStringForSQL(pTrnDate, False) & "',a.Acno," & _
                        GetIsNullForSQL() & "(b.dp,0) as DrawingPower,")
            sSql.Append(GetIsNullForSQL() & "(b.lmt,0) as LimitAmount,")

            sSql.Append("b.lmrendate as LimitRenDate,b.docrendate as DocRenDate,b.stockrendate as StockRenDate,")
            sSql.Append("ld.InstalmentAmount,ld.Principle,ld.DuePrinciple,ld.DueInterest,")
            sSql.Append("ld.DueCharges,ld.RecPrinciple,ld.RecInterest,ld.RecCharges,")
            sSql.Append("ld.FirstInstDate,ld.NextInstDate,ld.LastDisbDate,ld.NumberOfInst,")
            sSql.Append("ld.DueInstalment,ld.PaidInstalment,ld.InstFrequency,ld.InstallmentType,")
            sSql.Append("ld.DueSilentInterest,ld.RecSilentInterest,ld.DueSilentPenal,ld.DueSilentCharges,")
            sSql.Append("ld.DuePenal,ld.RecPenal,ld.LoanMaturityDate,ld.LoanRepPattern,ld.ShadowPrinciple,")
            sSql.Append("ld.ShadowInterest,ld.ShadowPenal,ld.ShadowCharges,")
            sSql.Append("A.CustomerNumber,A.Status as AcStatus,A.OpeningDate,")
            sSql.Append("A.ClosingDate,A.OpeningBalance,AM.ClearBalance,AM.PendingClg,")
            sSql.Append("AM.NPA, AM.NPACode, AM.NPAInterest,ld.Overdue5 ")
            ' The derived table b totals drawing power and limit amount for each BaseType 5
            ' account, over its limits not in status 9. It also takes the earliest renewal,
            ' document-renewal and stock-renewal dates. The left join keeps loans with no such
            ' limits; for those, drawing power and limit become 0 and the dates are null.
            sSql.Append(" from loandetails ld,accountmaster am,accounts a LEFT OUTER JOIN ")
            sSql.Append("( ")
            sSql.Append(" select l.acno,sum(l.drawingpower) as dp,sum(l.amount) as lmt, ")
            sSql.Append(" min(renewaldate) as lmrendate, ")
            sSql.Append(" min(docrenewaldate) as docrendate,min(stockrenewaldate) as stockrendate ")
            sSql.Append(" from limitaccount l,accounts a ")
            sSql.Append(" where l.acno = a.acno And a.basetype = 5 And " & GetIsNullForSQL() & "(l.status,0) <> 9 ")
            sSql.Append(" group by l.acno ")
            sSql.Append(")b on a.acno=b.acno ")
            sSql.Append(" where ld.acno = a.acno And am.acno = a.acno")
            ' Accounts in status 9 are included only when their closing date equals pTrnDate.
            sSql.Append(" and (a.status <> 9 or a.closingdate ='" & GetDateStringForSQL(pTrnDate, False) & "')")

            i = ExecuteQuery(sSql.ToString, True, 300)

            Return True
        Catch ex As Exception
            ' pErrMsg is set before the exception is rethrown, so a caller that catches the
            ' exception can still read the message.
            pErrMsg = "Some Error Occured While Transferring To Loan Over Due" & ex.Message
            TransferToLoanOverDueHistory = False
            Throw LANVOVEXError(ex, "TransferToLoanOverDueHistory", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Regenerates repayment schedules for a range of accounts. An account qualifies if it was
    ''' opened on or before pTillAcOpenDate, is not in status 9, has a positive instalment amount
    ''' and Principle, and has a positive drawing-power total over limits not in status 9. Each
    ''' selected schedule is deleted and rebuilt from the first instalment date, with rows up to
    ''' PaidInstalment marked paid; poutMsg reports the outcome.
    ''' </summary>
    Public Function GenerateNewRepSchd_Utility(ByVal pWorkingDate As Date, ByVal pOpr As Integer, _
                    ByVal pNodeID As Integer, ByVal pTillAcOpenDate As Date, _
                    ByRef poutMsg As String, Optional ByVal pFromAcNo As Double = 0, _
                    Optional ByVal pToAcNo As Double = 0, Optional ByVal pCalcOnPrinciple As Boolean = False) As Boolean
        Dim rs As DataTable
        Dim rowRs As DataRow
        Dim rsRow As DataRow
        Dim rsRepSch As DataTable
        Dim strsql As String
        Dim bytInstalmentType As Byte
        Dim myIntRateMaster As New dIntRateMaster
        Dim mGetIntRateMaster As DataTable
        Dim intNoOfInst As Integer
        Dim intDueInst As Integer
        Dim intPaidInst As Integer
        Dim intInstFreq As Integer
        Dim intRate As Single
        Dim intAccNoInst As Integer
        Dim dblPrin As Double
        Dim dblInst As Double
        Dim dblCreditAmt As Decimal
        Dim dblPrinBreakup As Decimal
        Dim dblIntBreakup As Decimal
        Dim dblCurrPrinBal As Decimal
        Dim dblPrincipalBreakupTotal As Decimal
        Dim dtFirstInstDate As Date
        Dim dtPayDate As Date
        Dim dtNewdate As Date
        Dim p As Integer
        Dim myAcTypeBR As dAccountTypeBR

        Dim myLoanRepaySch As dLoanRepaymentsSchedule


        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strsql = "select a.acno,a.name,a.currencycode,d.branchcode,d.instalmentamount,d.principle," & _
                    " d.dueprinciple,d.duecharges,d.duepenal,d.dueinterest,d.recprinciple,d.reccharges," & _
                    " d.recpenal,d.recinterest,d.firstinstdate,d.nextinstdate,d.lastdisbdate,d.numberofinst," & _
                    " d.dueinstalment,d.paidinstalment,d.instFrequency,d.installmenttype,c1.dpwr,a.actype " & _
                    " from accounts a,loandetails d, " & _
                    " (select b1.acno,nvl(sum(l.drawingpower),0) as dpwr from limitaccount l,accounts b1,loandetails ld " & _
                    " where l.acno = b1.acno And b1.acno = ld.acno And nvl(ld.principle, 0) > 0 And nvl(ld.instalmentamount, 0) > 0 " & _
                    " and nvl(b1.status,0)<>9 and nvl(l.status,0)<>9 " & _
                    " and b1.basetype=5 and b1.openingdate<='" & GetDateStringForSQL(pTillAcOpenDate, False) & "' group by b1.acno)c1 " & _
                    " where a.acno=d.acno and a.acno=c1.acno and nvl(a.status,0)<>9 and a.openingdate<='" & GetDateStringForSQL(pTillAcOpenDate, False) & "' and nvl(c1.dpwr,0)>0 and nvl(d.instalmentamount,0)>0 "
            Else
                strsql = "select a.acno,a.name,a.currencycode,d.branchcode,d.instalmentamount,d.principle," & _
                    " d.dueprinciple,d.duecharges,d.duepenal,d.dueinterest,d.recprinciple,d.reccharges," & _
                    " d.recpenal,d.recinterest,d.firstinstdate,d.nextinstdate,d.lastdisbdate,d.numberofinst," & _
                    " d.dueinstalment,d.paidinstalment,d.instFrequency,d.installmenttype,c1.dpwr,a.actype " & _
                    " from accounts a,loandetails d, " & _
                    " (select b1.acno,isnull(sum(l.drawingpower),0) as dpwr from limitaccount l,accounts b1,loandetails ld " & _
                    " where l.acno = b1.acno And b1.acno = ld.acno And isnull(ld.principle, 0) > 0 And isnull(ld.instalmentamount, 0) > 0 " & _
                    " and isnull(b1.status,0)<>9 and isnull(l.status,0)<>9 " & _
                    " and b1.basetype=5 and b1.openingdate<='" & pTillAcOpenDate.ToString(SQLDATEFORMAT(False)) & "' group by b1.acno)c1 " & _
                    " where a.acno=d.acno and a.acno=c1.acno and isNull(a.status,0)<>9 and a.openingdate<='" & pTillAcOpenDate.ToString(SQLDATEFORMAT(False)) & "' and isnull(c1.dpwr,0)>0 and isnull(d.instalmentamount,0)>0 "
            End If


            ' The range applies only when pFromAcNo is non-zero, and both bounds are inclusive.
            If pFromAcNo <> 0 Then
                strsql = strsql & " and a.acno between " & pFromAcNo & " and " & pToAcNo
            End If
            strsql = strsql & " order by a.acno"
            rs = OpenDataTable(strsql, "LoanInfo", True)
            ' Finding nothing to generate is not an error: the method returns True with a message.
            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                poutMsg = "No Record(s) found for generation"
                GenerateNewRepSchd_Utility = True
                Exit Function
            End If
            For Each rowRs In rs.Rows
                myAcTypeBR = New dAccountTypeBR
                myLoanRepaySch = New dLoanRepaymentsSchedule

                ' Accounts for which both dAccountTypeBR.isAccounttypeLive and
                ' dLoanRepaymentsSchedule.IsLoanRepaymentScheduleGen return True are skipped, and
                ' they do not advance the progress count.
                If myAcTypeBR.isAccounttypeLive(CInt(rowRs("actype")), CInt(rowRs("branchcode"))) AndAlso _
                    myLoanRepaySch.IsLoanRepaymentScheduleGen(CDbl(rowRs("Acno"))) Then
                    GoTo L1
                End If


                ' The DebitInterestRate record read for pWorkingDate supplies the rate used to
                ' split each instalment into principal and interest.
                mGetIntRateMaster = myIntRateMaster.GetRecord(CDbl(rowRs("Acno")), EnumClass.InterestRateTypeEnum.DebitInterestRate, pWorkingDate, Nothing)

                intNoOfInst = CInt(IIf(IsDBNull(rowRs("NumberofInst")), 0, rowRs("NumberOfInst")))
                bytInstalmentType = CByte(IIf(IsDBNull(rowRs("Installmenttype")), 0, rowRs("InstallmentType")))

                intDueInst = CInt(IIf(IsDBNull(rowRs("dueinstalment")), 0, rowRs("dueinstalment")))
                intPaidInst = CInt(IIf(IsDBNull(rowRs("paidinstalment")), 0, rowRs("paidinstalment")))
                intInstFreq = CInt(IIf(IsDBNull(rowRs("instFrequency")), 0, rowRs("instFrequency")))
                dtFirstInstDate = CDate(IIf(IsDBNull(rowRs("FirstInstDate")), #12:00:00 AM#, rowRs("FirstInstDate")))
                dblInst = CDbl(IIf(IsDBNull(rowRs("InstalmentAmount")), 0, rowRs("InstalmentAmount")))
                ' The principal defaults to the drawing-power total. With pCalcOnPrinciple set and
                ' a positive Principle column, Principle is used instead.
                dblPrin = CDbl(IIf(IsDBNull(rowRs("dpwr")), 0, rowRs("dpwr")))

                If pCalcOnPrinciple = True And Val(rowRs("Principle").ToString) > 0 Then
                    dblPrin = rowRs("Principle")
                End If
                intRate = 0

                ' Counts processed accounts for the NotifyMsg text, which shows this count over
                ' the total number selected, skipped accounts included.
                intAccNoInst = intAccNoInst + 1

                ' The rate is Rate1 when that is positive; otherwise it is the first of Rate2 to
                ' Rate5 that is non-null and non-zero. With no rate record the rate stays 0.
                If Not mGetIntRateMaster Is Nothing AndAlso mGetIntRateMaster.Rows.Count <> 0 Then
                    If Not IsDBNull(mGetIntRateMaster.Rows(0).Item("Rate1")) AndAlso mGetIntRateMaster.Rows(0).Item("Rate1") > 0 Then intRate = mGetIntRateMaster.Rows(0).Item("Rate1")
                    If intRate = 0 And Not IsDBNull(mGetIntRateMaster.Rows(0).Item("Rate2")) Then intRate = mGetIntRateMaster.Rows(0).Item("Rate2")
                    If intRate = 0 And Not IsDBNull(mGetIntRateMaster.Rows(0).Item("Rate3")) Then intRate = mGetIntRateMaster.Rows(0).Item("Rate3")
                    If intRate = 0 And Not IsDBNull(mGetIntRateMaster.Rows(0).Item("Rate4")) Then intRate = mGetIntRateMaster.Rows(0).Item("Rate4")
                    If intRate = 0 And Not IsDBNull(mGetIntRateMaster.Rows(0).Item("Rate5")) Then intRate = mGetIntRateMaster.Rows(0).Item("Rate5")
                End If

                ' Per-account accumulators are reset here. For InstallmentType 1 the running
                ' balance starts at the principal and falls by each instalment; for type 0 it
                ' starts at 0 and rises by each instalment.
                dblCurrPrinBal = 0
                dblPrinBreakup = 0
                dblIntBreakup = 0
                dblPrincipalBreakupTotal = 0
                If bytInstalmentType = 1 Then
                    dblCurrPrinBal = CDec(dblPrin)
                End If

                dtNewdate = dtFirstInstDate

                ' The old schedule is deleted before any new rows exist, and the new rows are
                ' saved in one UpdateDataTable call after the loop. An account with NumberofInst 0
                ' therefore ends up with no schedule.
                strsql = "delete from loanrepaymentsschedule where acno=" & rowRs("Acno")
                ExecuteQuery(strsql, True, 180)

                strsql = "select " & GetFieldNames("loanrepaymentsschedule") & " from loanrepaymentsschedule where 1=2"
                rsRepSch = OpenDataTable(strsql, "loanrepaymentsschedule", True)
                RaiseEvent NotifyMsg("Processing A/c#" & rowRs("Acno") & " - " & intAccNoInst & "/" & rs.Rows.Count)

                For p = 1 To intNoOfInst

                    If bytInstalmentType = 0 Then
                        dblCurrPrinBal = dblCurrPrinBal + dblInst
                        ' Type 0 splits each instalment with PPmt at a monthly rate of
                        ' intRate/1200, truncating the principal part to a whole unit; the rest of
                        ' the stored instalment counts as interest. Example: at 12 percent,
                        ' principal 10000 over 12 instalments gives a first-period principal of
                        ' about 788.49, kept as 788. With a stored instalment of 889, the interest
                        ' part is 101.
                        dblPrinBreakup = CDec(Int(Financial.PPmt((intRate / 1200), p, intNoOfInst, -1 * dblPrin, 0, DueDate.EndOfPeriod)))
                        dblPrincipalBreakupTotal = dblPrincipalBreakupTotal + dblPrinBreakup
                        dblIntBreakup = CDec(dblInst - dblPrinBreakup)

                        ' On the last instalment, the shortfall left by truncation is added back,
                        ' so the principal parts then sum exactly to the principal.
                        If p = intNoOfInst Then
                            If dblPrincipalBreakupTotal < dblPrin Then
                                dblPrinBreakup = dblPrinBreakup + (dblPrin - dblPrincipalBreakupTotal)
                            End If
                        End If
                    Else
                        ' Other types pay a fixed instalment off the balance, and the last
                        ' instalment becomes whatever balance remains. Example: principal 10000,
                        ' instalment 3000 and 4 instalments leave balances of 7000, 4000 and 1000,
                        ' so the fourth instalment is 1000 and the balance ends at 0.
                        If p = intNoOfInst Then
                            dblInst = dblCurrPrinBal
                            dblCurrPrinBal = 0
                        Else
                            dblCurrPrinBal = dblCurrPrinBal - dblInst
                        End If
                        dblPrinBreakup = CDec(dblInst)
                    End If

                    ' Rows with a serial number up to PaidInstalment get the instalment date as
                    ' payment date and the instalment as credit. Later rows get a null payment
                    ' date and a credit of 0.
                    dtPayDate = #12:00:00 AM#

                    If p <= intPaidInst Then
                        dtPayDate = dtNewdate
                        dblCreditAmt = CDec(dblInst)
                    End If

                    rsRow = rsRepSch.NewRow
                    rsRow("branchcode") = rowRs("BranchCode")
                    rsRow("acno") = rowRs("Acno")
                    rsRow("serialno") = p
                    rsRow("instalmentdate") = dtNewdate
                    rsRow("amount") = dblInst
                    rsRow("balanceprincipal") = dblCurrPrinBal
                    rsRow("paymentdate") = IIf(dtPayDate = #12:00:00 AM#, DBNull.Value, dtPayDate)
                    If dtPayDate <> #12:00:00 AM# Then rsRow("CreditAmount") = dblCreditAmt Else rsRow("CreditAmount") = 0
                    rsRow("InstalmentType") = bytInstalmentType
                    rsRow("Operator") = pOpr
                    rsRow("Status") = 0
                    rsRow("Interest") = dblIntBreakup
                    rsRow("PrincipleBreakUp") = dblPrinBreakup
                    rsRow("RepaySchdNo") = 1
                    rsRow("ActiveIndicator") = 0
                    rsRepSch.Rows.Add(rsRow)

                    ' Frequencies that are a multiple of 30 advance by whole months, and others
                    ' advance by days. Each date is computed from the first instalment date rather
                    ' than the previous one. Example: frequency 90 puts instalment p+1 3p months
                    ' after the first, and frequency 15 puts it 15p days after. Counting from the
                    ' first date keeps a day-31 start on day 31 in every month that has one.
                    If intInstFreq Mod 30 = 0 Then
                        dtNewdate = DateAdd("m", (intInstFreq * p) \ 30, dtFirstInstDate)
                    Else
                        dtNewdate = DateAdd("d", intInstFreq * p, dtFirstInstDate)
                    End If

                Next p
                If Not rsRepSch Is Nothing AndAlso rsRepSch.Rows.Count > 0 Then UpdateDataTable(rsRepSch, True)
L1:
            Next


            poutMsg = "Task Completed Successfully"
            GenerateNewRepSchd_Utility = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateNewRepSchd_Utility", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Stores the interest figures on the account. When the absolute credit total exceeds the
    ''' absolute debit total, vnNetInt goes to CrInterest and the debit and penal fields are zeroed.
    ''' Otherwise, ties included, vnNetInt goes to DrInterest with the penal figures, and CrInterest
    ''' is zeroed. Example: credit 500 with debit 200 takes the credit branch. Clearing interest,
    ''' FLDSIQ, tax, the overdrawn flag and the date range are written in both branches.
    ''' </summary>
    Public Function UpdateacmasterWhileIntCalc(ByVal pAcno As Double, ByVal vnNetInt As Decimal, ByVal vnNetCrTotals As Decimal, ByVal vnNetDrTotals As Decimal, _
                                               ByVal vnNetPenalTotals As Decimal, ByVal vnNetPenalIntTotals As Decimal, ByVal vnNetPenalPrnTotals As Decimal, ByVal vnNetAgClTotals As Decimal, _
                                               ByVal vnNetFLDSIQTotals As Decimal, ByVal vnNetCrTaxTotals As Decimal, ByVal vnNetDrTaxTotals As Decimal, ByVal mIsOverDrawnAfterIntAppl As Short, _
                                               pStDt As Date, pEndDt As Date) As Boolean
        Dim mSql As String
        Try
            If Math.Abs(vnNetCrTotals) - Math.Abs(vnNetDrTotals) > 0 Then 'if Credit Interest
                mSql = "update accountmaster set CrInterest = " & CStr(vnNetInt) & _
                                                ",DrInterest=0" & ",PenalInterest=0" & _
                                                ",PenalOnInt=0" & ",PenalOnPrn = 0" & _
                                                ",AgClgInterest=" & CStr(vnNetAgClTotals) & _
                                                ",  FLDSIQInterest = " & CStr(vnNetFLDSIQTotals) & _
                                                ",TaxOnCrInt = " & CStr(vnNetCrTaxTotals) & _
                                                ",TaxOnDrInt = " & CStr(vnNetDrTaxTotals) & _
                                                ",IsOverDrawnAfterIntAppl=" & CInt(mIsOverDrawnAfterIntAppl) & _
                                                ",IntFromDate='" & GetDateStringForSQL(pStDt, False) & "'" & _
                                                ",IntToDate='" & GetDateStringForSQL(pEndDt, False) & "'" & _
                                                " where acno = " & CStr(pAcno)
            Else ' debit Interest
                mSql = "update accountmaster set CrInterest = 0" & _
                                                ",DrInterest=" & CStr(vnNetInt) & _
                                                ",PenalInterest=" & CStr(vnNetPenalTotals) & _
                                                ",PenalOnInt=" & CStr(vnNetPenalIntTotals) & _
                                                ",PenalOnPrn = " & CStr(vnNetPenalPrnTotals) & _
                                                ",AgClgInterest=" & CStr(vnNetAgClTotals) & _
                                                ",  FLDSIQInterest = " & CStr(vnNetFLDSIQTotals) & _
                                                ",TaxOnCrInt = " & CStr(vnNetCrTaxTotals) & _
                                                ",TaxOnDrInt = " & CStr(vnNetDrTaxTotals) & _
                                                ",IsOverDrawnAfterIntAppl=" & CInt(mIsOverDrawnAfterIntAppl) & _
                                                ",IntFromDate='" & GetDateStringForSQL(pStDt, False) & "'" & _
                                                ",IntToDate='" & GetDateStringForSQL(pEndDt, False) & "'" & _
                                                " where acno = " & CStr(pAcno)
            End If
            ExecuteQuery(mSql, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateacmasterWhileIntCalc", gModuleName, True)
        Finally
            mSql = ""
        End Try
    End Function

    ''' <summary>
    ''' Sums schedule rows dated after pStartDate up to and including pEndDate: Amount when
    ''' pInstType is 1, PrincipleBreakUp otherwise. An empty window gives 0. Adding a day to
    ''' pStartDate excludes instalments that fall on the start date itself; for example, a start on
    ''' day 10 counts rows from day 11.
    ''' </summary>
    Public Function GetFutureDuePrinciple(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date, _
                                          ByVal pInstType As Short) As Decimal
        Dim decprincipleBreakUp As Object
        Dim mSql As String
        Try
            pStartDate = pStartDate.AddDays(1)
            If pInstType = 1 Then
                mSql = "select " & GetIsNullForSQL() & "(sum(Amount),0)  as principlebreakup from loanrepaymentsschedule" & _
                       " where instalmentdate between '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
                       " and acno = " & pAcno
            Else
                mSql = "select " & GetIsNullForSQL() & "(sum(principlebreakup),0)  as principlebreakup from loanrepaymentsschedule" & _
               " where instalmentdate between '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "'" & _
               " and acno = " & pAcno
            End If


            decprincipleBreakUp = ExecuteScalar(mSql, True)
            If IsNothing(decprincipleBreakUp) Then GetFutureDuePrinciple = 0 : Exit Function
            GetFutureDuePrinciple = CDec(decprincipleBreakUp)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFutureDuePrinciple", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts schedule rows with serial number above 0, dated after mTrnDate, that already have a
    ''' payment date. HAVING count(*) &gt; 1 drops a lone such row, so one paid future instalment
    ''' returns 0 while three return 3.
    ''' </summary>
    Public Function GetNoOfAdvInstForChg(ByVal pAcno As Double, ByVal mTrnDate As Date) As Integer
        Dim strsql As String
        Dim objAdvNoOfAdvInst As Object
        Try
            strsql = "select count(*) from loanrepaymentsschedule " & _
                     " where serialno > 0  and instalmentdate >'" & mTrnDate.ToString(SQLDATEFORMAT(False)) & "' and paymentdate is not null and acno = " & pAcno & _
                     "  group by acno having count(*) > 1 "
            objAdvNoOfAdvInst = ExecuteScalar(strsql, True)
            If IsNothing(objAdvNoOfAdvInst) Then GetNoOfAdvInstForChg = 0 : Exit Function
            GetNoOfAdvInstForChg = CInt(objAdvNoOfAdvInst)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfAdvInstForChg", gModuleName, True)
        Finally
            strsql = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns an instalment amount truncated to whole units, choosing the formula by
    ''' bytInstallmentType and mIslamicSubType. mInitialPayment is reset to 0 on entry, so the
    ''' caller's value does not change the result. An mNoOfInst of 0 returns 0.
    ''' </summary>
    Public Function CalculateInstAmt(ByVal mNoOfInst As Integer, ByVal mIslamicSubType As Short, ByVal mPrinciple As Decimal, _
                                     ByVal mInsurance As Decimal, ByVal mBalloonValue As Decimal, ByVal mIspercentage As Boolean, _
                                     ByVal mProfitAmount As Decimal, ByVal mInitialPayment As Decimal, _
                                     Optional ByVal bytInstallmentType As Integer = 0, Optional ByVal bytInstFreq As Integer = 0, _
                                     Optional ByVal decIntRate As Decimal = 0.0) As Decimal
        Dim mInstallment As Decimal = 0
        Dim pInsurance As Decimal
        Dim intInstFreq As Integer
        Try
            mInitialPayment = 0
            If mNoOfInst = 0 Then
                CalculateInstAmt = 0
                Exit Function
            End If
            ' Type 3 uses an annuity payment at a period rate of decIntRate / (1200 / (bytInstFreq
            ' / 30)). The amount financed is principal plus insurance plus profit, less the
            ' balloon. The result's sign is dropped and the amount truncated. Example: rate 12,
            ' frequency 30 and 10000 over 12 periods give about 888.49, returned as 888.
            If bytInstallmentType = 3 Then
                intInstFreq = bytInstFreq
                If bytInstFreq = 290 Or bytInstFreq = 300 Or bytInstFreq = 301 Or bytInstFreq = 902 Then intInstFreq = 30
                If bytInstFreq = 901 Then intInstFreq = 90
                mInstallment = CDec(Math.Abs(Fix(Val(Financial.Pmt(decIntRate / (1200.0 / (bytInstFreq / 30.0)), _
                                                                             mNoOfInst, (mPrinciple + mInsurance - mInitialPayment - mBalloonValue + mProfitAmount), CDec(0), DueDate.EndOfPeriod)))))
            ElseIf mIslamicSubType > 0 Then
                pInsurance = mPrinciple + mInsurance
                If mIspercentage = True Then mBalloonValue = Fix((mBalloonValue * mPrinciple) / 100)

                If mNoOfInst = 1 Then
                    mInstallment = (pInsurance + mProfitAmount) - mInitialPayment

                Else
                    If mInitialPayment > 0 Then
                        mInstallment = (Fix((pInsurance - mInitialPayment - mBalloonValue) / (mNoOfInst - 1))) + Fix(mProfitAmount / (mNoOfInst - 1))
                    Else
                        mInstallment = (Fix((pInsurance - mBalloonValue) / mNoOfInst)) + Fix(mProfitAmount / mNoOfInst)
                    End If
                End If
                If mInstallment < 0 Then mInstallment = 0
            Else
                ' Otherwise, principal, insurance and profit are divided evenly and truncated; for
                ' example, 10000 + 0 + 1200 over 12 gives 933.
                mInstallment = Fix((mPrinciple + mInsurance + mProfitAmount) / mNoOfInst)
            End If

            Return mInstallment
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateInstAmt", gModuleName, True)
        End Try
    End Function

End Class
