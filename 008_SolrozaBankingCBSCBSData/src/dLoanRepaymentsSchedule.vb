' Reads and writes loan repayment schedule rows in LoanRepaymentsSchedule. SQL text is built for
' each database type: Oracle uses nvl and rownum, the others use isnull and Top. The text runs
' through the OpenDataTable, ExecuteQuery, ExecuteScalar and UpdateDataTable helpers. After a
' part-payment, GenerateNewSchd rebuilds the remaining instalments in memory from the loan's
' balance, instalment type and frequency, and UpdateNewSchd writes that table back, splitting each
' instalment into principal and interest and blanking stored rows past the new end. Payment
' posting goes through UpdateLoanSchdDetails, which uses GetIntAndPrincipleRec to apply a credit
' first to unpaid interest and then to principal. The CFA methods pair a schedule insert or delete
' with the opposite change to BalanceInstAmt in cfatransactions in one batch, and most methods
' rethrow failures wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dLoanRepaymentsSchedule
    Inherits DataCommon

    ''' <summary>
    ''' Passed to each LANVOVEXError call in this class, so wrapped errors carry this class name
    ''' together with the method name.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanRepaymentsSchedule"
    ''' <summary>
    ''' Used both to ask dbHelper for the column list and as the table name given to OpenDataTable;
    ''' GetList and GetNextRepaySchdNo pass an empty name instead.
    ''' </summary>
    Protected Const TableName As String = "LoanRepaymentsSchedule"

    ''' <summary>
    ''' Returns one instalment or a whole account schedule, or runs the caller's own query when
    ''' sQuery is given. AcNo and InstalmentNo are ByRef but are only read here.
    ''' </summary>
    Public Function GetRecord(ByRef AcNo As Double, ByRef InstalmentNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim mQuery As String
        Try
            ' A supplied sQuery replaces the built query entirely, so AcNo and InstalmentNo are
            ' then ignored; GetIntAndPrincipleRec relies on this to choose its own columns and
            ' null handling.
            If IsNothing(sQuery) = True Then
                ' InstalmentNo 0 means the whole account. For example, AcNo 1001 with InstalmentNo
                ' 0 returns every row of 1001 in date order, while InstalmentNo 5 returns only
                ' SerialNo 5.
                If InstalmentNo <> 0 Then
                    mQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRepaymentsSchedule" _
                                                        & " where Acno = " & AcNo & " and SerialNo = " & InstalmentNo
                Else
                    mQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRepaymentsSchedule" _
                                                        & " where Acno = " & AcNo & " order by instalmentdate "
                End If
            Else
                mQuery = sQuery
            End If
            GetRecord = OpenDataTable(mQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Numbers the newly added rows and then saves the whole table through UpdateDataTable.
    ''' Modified and deleted rows are passed on with their existing SerialNo.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim rw As DataRow
        ' Lives only for this call and is keyed by account number, so two rows added for the same
        ' account in one save get consecutive numbers instead of both reading the same stored
        ' maximum.
        Dim mNextSerial As New System.Collections.Generic.Dictionary(Of Double, Integer)
        Try
            For Each rw In rs.Rows
                If rw.RowState = DataRowState.Added Then
                    ' Only Added rows are numbered, the first of an account from its stored maximum
                    ' plus one and the next ones counting up. Existing rows keep their serial.
                    rw("SerialNo") = NextNumberInSave(mNextSerial, CDbl(rw("AcNo")), Function() GetNextSerialNo(rw("AcNo")))
                End If
            Next
            ' Serial numbers must be in the rows before this save, because new rows are written
            ' with whatever SerialNo they hold at this point.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's schedule in serial order with the matching regiondate column placed
    ''' first.
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double) As DataTable
        Dim mQuery As String
        Try
            ' The left outer join keeps every instalment even when regiondatemst has no row for
            ' its date; regiondate is then null for that row.
            mQuery = "Select r.regiondate," & dbHelper.GetFieldNames(TableName) & " From LoanRepaymentsSchedule l left outer join regiondatemst r on l.instalmentdate = r.englishdate Where AcNo=" & AcNo _
                        & " Order By SerialNo"
            GetList = OpenDataTable(mQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives the next SerialNo for an account as its stored maximum plus one. For example, rows 1
    ''' to 12 give 13.
    ''' </summary>
    Private Function GetNextSerialNo(ByVal dblAcNo As Double) As Integer
        Dim mQuery As String
        Dim rsTemp As DataTable
        Try
            mQuery = "select max(serialno)+ 1 as NewValue from LoanRepaymentsSchedule where acno=" & dblAcNo

            rsTemp = OpenDataTable(mQuery, TableName, True)
            If rsTemp.Rows.Count > 0 Then
                ' max() over an account with no rows yields null, which maps to 1, so the first
                ' row of a new account is numbered 1.
                GetNextSerialNo = IIf((IsDBNull(rsTemp.Rows(0)(0)) = True), 1, rsTemp.Rows(0)(0))
            Else
                rsTemp = Nothing
            End If
            ' When the query returns no row at all, nothing is assigned and the Integer function
            ' returns 0.
            GoTo ExpErr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNo", gModuleName, True)
        End Try
ExpErr:
    End Function

    ''' <summary>
    ''' Returns the account's schedule lines that still owe money, oldest serial first, with their
    ''' credit and amount columns for applying a received amount.
    ''' </summary>
    Public Function GetListToMarkPaidDateByTrn(ByVal pAcno As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal) As DataTable
        Dim mQuery As String
        Try
            'To retrieve the oldest installment irrespective of the Due Date.
            If DBType = DataBaseTypeEnum.Oracle Then
                mQuery = "select * from (Select  A.SerialNo,A.InstalmentDate,A.PaymentDate From LoanRepaymentsSchedule A" & _
                       " Where A.Acno=" & pAcno & " And A.PaymentDate Is Null" & _
                       " And A.ActiveIndicator<>9 And  nvl(A.Status,0)<>9 Order By A.SerialNo ) where rownum < " & Int(pTrnAmount / pInstlAmt) + 1
                ' The rows returned are those where Amount exceeds CreditAmount, nulls counting as
                ' 0. For example, Amount 1000 with CreditAmount 400 leaves 600 owing and is
                ' included, and Amount 1000 with CreditAmount 1000 is not.
                mQuery = "select a.acno,a.serialno,a.instalmentdate,a.paymentdate,a.creditamount,a.Amount from loanrepaymentsschedule" & _
                        " a where a.acno=" & pAcno & " and (nvl(a.amount,0)-nvl(a.creditamount,0))>0 order by a.serialno"
            Else
                mQuery = "Select Top " & Int(pTrnAmount / pInstlAmt) & " A.SerialNo,A.InstalmentDate,A.PaymentDate From LoanRepaymentsSchedule A" & _
                       " Where A.Acno=" & pAcno & " And A.PaymentDate Is Null" & _
                       " And A.ActiveIndicator<>9 And IsNull(A.Status,0)<>9 Order By A.SerialNo"
                ' The same owing-line filter is written with isnull for non-Oracle databases,
                ' again ordered by SerialNo so the lowest unpaid instalment comes first.
                mQuery = "select a.acno,a.serialno,a.instalmentdate,a.paymentdate,a.creditamount,a.Amount from loanrepaymentsschedule" & _
                        " a where a.acno=" & pAcno & " and (isnull(a.amount,0)-isnull(a.creditamount,0))>0 order by a.serialno"
            End If

            GetListToMarkPaidDateByTrn = OpenDataTable(mQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkPaidDateByTrn", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same owing-line selection as GetListToMarkPaidDateByTrn, but ordered by instalment date
    ''' first and by serial only to break ties, so an added row with a higher serial but an earlier
    ''' date is reached earlier.
    ''' </summary>
    Public Function GetListToMarkPaidDateByTrnForCFA(ByVal pAcno As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal) As DataTable
        Dim mQuery As String
        Try
            'To retrieve the oldest installment irrespective of the Due Date.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle form, using nvl so that a null Amount or CreditAmount counts as 0 when
                ' the owing amount is tested.
                mQuery = "select a.acno,a.serialno,a.instalmentdate,a.paymentdate,a.creditamount,a.Amount from loanrepaymentsschedule" & _
                        " a where a.acno=" & pAcno & " and (nvl(a.amount,0)-nvl(a.creditamount,0))>0 order by a.instalmentdate,a.serialno"
            Else
                mQuery = "select a.acno,a.serialno,a.instalmentdate,a.paymentdate,a.creditamount,a.Amount from loanrepaymentsschedule" & _
                        " a where a.acno=" & pAcno & " and (isnull(a.amount,0)-isnull(a.creditamount,0))>0 order by a.instalmentdate,a.serialno"
            End If

            GetListToMarkPaidDateByTrnForCFA = OpenDataTable(mQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkPaidDateByTrnForCFA", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the lines that have received any credit, newest serial first, so credit can be taken
    ''' back starting from the latest instalment.
    ''' </summary>
    Public Function GetListToUnMarkPaidDateByTrn(ByVal pAcno As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal) As DataTable
        Dim mQuery As String
        Try
            'To retrieve the oldest installment irrespective of the Due Date.
            If DBType = DataBaseTypeEnum.Oracle Then

                mQuery = "select * from (Select  A.SerialNo,A.InstalmentDate,A.PaymentDate From LoanRepaymentsSchedule A" & _
                    " Where A.Acno=" & pAcno & " And A.PaymentDate Is Not Null" & _
                    " And A.ActiveIndicator<>9 And nvl(A.Status,0)<>9 Order By A.SerialNo Desc ) where rownum<" & Int(pTrnAmount / pInstlAmt) + 1

                ' Only creditamount greater than 0 is tested here; PaymentDate and ActiveIndicator
                ' play no part in this selection.
                mQuery = "select * from loanrepaymentsschedule a where a.acno=" & pAcno & " and nvl(a.creditamount,0)>0 order by a.serialno desc"
            Else
                mQuery = "Select Top " & Int(pTrnAmount / pInstlAmt) & " A.SerialNo,A.InstalmentDate,A.PaymentDate From LoanRepaymentsSchedule A" & _
                        " Where A.Acno=" & pAcno & " And A.PaymentDate Is Not Null" & _
                        " And A.ActiveIndicator<>9 And IsNull(A.Status,0)<>9 Order By A.SerialNo Desc"
                mQuery = "select a.* from loanrepaymentsschedule a where a.acno=" & pAcno & " and isnull(a.creditamount,0)>0 order by a.serialno desc"
            End If

            GetListToUnMarkPaidDateByTrn = OpenDataTable(mQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToUnMarkPaidDateByTrn", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Gives the next repayment schedule number for an account as the stored maximum repayschdno
    ''' plus one.
    ''' </summary>
    Public Function GetNextRepaySchdNo(ByVal dblAcNo As Double) As Integer
        Dim mQuery As String
        Dim rsTemp As DataTable
        GetNextRepaySchdNo = 0
        Try
            ' GetIsNullForSQL supplies the null-replacement function name placed before the
            ' parentheses, so an account with no rows gives 0 + 1 = 1, and a stored maximum of 3
            ' gives 4.
            mQuery = "select " & GetIsNullForSQL() & "(Max(repayschdno),0)+1 from loanrepaymentsschedule " & _
                     " where acno = " & dblAcNo
            rsTemp = OpenDataTable(mQuery, "", True)
            ' The result stays at the preset 0 only if no table or no row comes back.
            If Not (rsTemp Is Nothing) Then
                If rsTemp.Rows.Count > 0 Then
                    GetNextRepaySchdNo = IIf((IsDBNull(rsTemp.Rows(0)(0)) = True), 1, rsTemp.Rows(0)(0))
                End If
            End If
            If Not (rsTemp Is Nothing) Then
                rsTemp.Dispose()
                rsTemp = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextRepaySchdNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Removes the account's instalments from pFromInstNo upward. For example, pFromInstNo 13
    ''' deletes 13, 14 and later rows and keeps 1 to 12.
    ''' </summary>
    Public Function DeleteExistingSchd(ByVal pAcno As Double, ByVal pFromInstNo As Long) As Boolean
        Dim mQuery As String
        Try

            mQuery = "delete from loanrepaymentsschedule where acno=" & pAcno & " and serialno>=" & pFromInstNo
            ExecuteQuery(mQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteExistingSchd", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds, in memory only, a new schedule for the instalments still to come after pAmountRec is
    ''' taken off the loan balance. It reads the loan through GetLoanDetails and the rate slab
    ''' through GetInterestRate, and returns rows shaped by InitNewSchdTable. It returns Nothing
    ''' when the loan row is missing.
    ''' </summary>
    Public Function GenerateNewSchd(ByVal pAcno As Long, ByVal pAmountRec As Decimal, ByVal pAdjType As RePayAdjType) As DataTable
        Dim mInstNo As Integer
        Dim mPunchPrin As Decimal
        Dim mBusyInstNo As Integer
        Dim mInstSkip As Integer
        Dim mNextInstDate As Date
        Dim mLastInstNo As Integer
        Dim mInstFrequency As Integer
        Dim mIntRate As Single
        Dim mInstAmt As Decimal
        Dim mIntRecAmt As Decimal
        Dim mTable As DataTable
        Dim mRetTable As DataTable
        Dim mRow As DataRow
        Dim mAdjInstAmt As Decimal
        Dim mOutstandingPrin As Decimal
        Dim mMonth As Integer
        Dim intDueInstDate As Integer

        Try
            ' mOutstandingPrin is filled here with DuePrinciple but is replaced on the next line,
            ' and mBusyInstNo starts as the count of instalments still to run.
            If GetLoanDetails(pAcno, mPunchPrin, mOutstandingPrin, mInstAmt, mInstSkip, mBusyInstNo, mLastInstNo, mNextInstDate, mInstFrequency) = False Then
                GoTo ExpErr
            End If

            ' Abs turns the signed balance into a positive amount. For example, a balance of
            ' -51500 with 10000 received leaves 41500.
            mOutstandingPrin = Math.Abs(mPunchPrin) - pAmountRec
            ' The rate slab is chosen by the principal left after the receipt, not by the original
            ' balance.
            mIntRate = GetInterestRate(pAcno, mOutstandingPrin)
            ' Instalment type 1 divides principal into even parts with no interest in the
            ' instalment amount; any other type uses an annuity payment at the annual rate divided
            ' by 1200, as a monthly fraction.
            If mInstSkip = 1 Then
                If pAdjType = RePayAdjType.LoanTenureRed Then
                    ' For LoanTenureRed the number of instalments stays the same and the amount
                    ' shrinks, while the other adjustment keeps the amount and shortens the count.
                    mAdjInstAmt = mOutstandingPrin / mBusyInstNo
                    ' This rounds half up to two places. For example, 10000 / 3 = 3333.3333, plus
                    ' 0.005 is 3333.3383, times 100 and truncated is 333333, giving 3333.33.
                    mAdjInstAmt = Fix((CDbl(mAdjInstAmt) + 0.005) * 100) / 100
                Else
                    mAdjInstAmt = mInstAmt
                    ' A non-zero remainder counts as True, so a partial last instalment adds one
                    ' more. For example, 10000 with instalment 3000 leaves 1000, so the count is
                    ' Int(3.33) + 1 = 4.
                    If mOutstandingPrin Mod mInstAmt Then
                        mBusyInstNo = Int(mOutstandingPrin / mInstAmt) + 1

                    Else
                        mBusyInstNo = Int(mOutstandingPrin / mInstAmt)
                    End If
                End If
            Else
                If pAdjType = RePayAdjType.LoanTenureRed Then
                    ' Pmt returns a negative payment for a positive loan, which Abs makes
                    ' positive. For example, 10000 at 12 for 12 instalments uses a rate of 0.01
                    ' and gives 888.49.
                    mAdjInstAmt = System.Math.Abs(-Pmt(Val(mIntRate) / 1200, mBusyInstNo, CDbl(mOutstandingPrin), 0))
                Else
                    mAdjInstAmt = mInstAmt
                    ' NPer returns a fractional count. Any fraction adds one more instalment, so
                    ' 7.4 and 7.6 both become 8.
                    mBusyInstNo = Math.Ceiling(NPer((mIntRate / 1200), CDbl(-mInstAmt), CDbl(mOutstandingPrin), 0))
                End If
            End If
            mTable = InitNewSchdTable()
            mIntRecAmt = mBusyInstNo / 2 * (mBusyInstNo + 1) * CDbl(mAdjInstAmt) * mIntRate / 1200

            If (mIntRecAmt = 0) Or (mIntRecAmt > mAdjInstAmt) Then
                mIntRecAmt = mAdjInstAmt
            End If

            ' Rows are numbered locally from 1, but for type 1 the loop may stop before
            ' mBusyInstNo once the principal reaches zero.
            For mInstNo = 1 To mBusyInstNo
                mRow = mTable.NewRow

                ' Serials continue after the last instalment already due. For example,
                ' DueInstalment 10 makes the new rows 11, 12 and onward.
                mRow(0) = mLastInstNo + mInstNo
                If mInstNo = 1 Then
                    mRow(1) = mNextInstDate
                    ' The first row's day of month is remembered so later rows can be pushed back
                    ' to the 30th or 31st when the schedule started on the 31st.
                    intDueInstDate = mNextInstDate.Day
                Else
                    ' A frequency that divides evenly by 30 is taken as whole months, and any
                    ' other value as a number of days. For example, 90 steps three months per row
                    ' and 45 steps 45 days.
                    If mInstFrequency Mod 30 Then
                        ' Day steps build on the previous row. Month steps count from the first
                        ' date, so a day clipped in a short month is not carried forward: 31-Jan
                        ' plus one month gives 28-Feb, and plus two months gives 31-Mar. The
                        ' checks below put a 30th or 31st back where needed.
                        mRow(1) = DateAdd("d", mInstFrequency, mTable.Rows(mInstNo - 2)(1))
                    Else
                        ' For example, frequency 90 on row 3 adds (90 / 30) * 2 = 6 months to the
                        ' first date.
                        mRow(1) = DateAdd("m", (mInstFrequency / 30) * (mInstNo - 1), mTable.Rows(0)(1))
                    End If
                    mMonth = CDate(mRow(1)).Month
                    ' In 30-day months, a day before the 30th is moved to the 30th when the first
                    ' due day was the 31st. For example, 31-Jan plus 75 days lands on 16-Apr in a
                    ' non-leap year and becomes 30-Apr.
                    If mMonth = 4 Or mMonth = 6 Or mMonth = 9 Or mMonth = 11 Then
                        If CDate(mRow(1)).Day < 30 And intDueInstDate > 30 Then
                            mRow(1) = "30-" & Format(mMonth, "00") & "-" & CDate(mRow(1)).Year
                        End If
                    ElseIf mMonth <> 2 And mMonth <> 4 And mMonth <> 6 And mMonth <> 9 And mMonth <> 11 Then
                        If CDate(mRow(1)).Day < 31 And intDueInstDate = 31 Then
                            mRow(1) = "31-" & Format(mMonth, "00") & "-" & CDate(mRow(1)).Year
                        End If
                    End If
                End If
                ' Every new row carries the same instalment amount worked out above.
                mRow(2) = mAdjInstAmt
                ' For type 0, DuePrin starts at the first instalment amount and grows by it
                ' each row. For type 1 it is the principal left after each instalment.
                If mInstSkip = 0 Then
                    If mInstNo = 1 Then
                        mRow(3) = mAdjInstAmt
                    Else
                        mRow(3) = mTable.Rows(mInstNo - 2)(3) + mAdjInstAmt
                    End If
                Else
                    If mInstNo = 1 Then
                        mRow(3) = mOutstandingPrin - mAdjInstAmt
                    Else
                        mRow(3) = mTable.Rows(mInstNo - 2)(3) - mAdjInstAmt
                        ' A negative remainder is clamped to zero, which also triggers the early
                        ' exit below.
                        If mRow(3) <= 0 Then
                            mRow(3) = "0.00"
                        End If
                    End If
                End If
                ' These four values are the same on every row. UpdateNewSchd reads NewPrinAmt,
                ' InstAmt and IntRate from the first row and InstType and TotalInst from each row.
                mRow("NewPrinAmt") = mOutstandingPrin
                mRow("IntRate") = mIntRate
                mRow("InstType") = mInstSkip
                mRow("TotalInst") = mBusyInstNo
                mTable.Rows.Add(mRow)
                ' For type 1 the schedule ends at the row that clears the principal. For example,
                ' 10000 in steps of 3000 gives 7000, 4000, 1000, then 0 on the fourth row, and the
                ' loop stops there.
                If mInstSkip <> 0 AndAlso mRow(3) = 0 Then Exit For
            Next mInstNo
            mRetTable = mTable

            GoTo ExpErr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateNewSchd", gModuleName, True)
        End Try
ExpErr:
        ' mRetTable is only set after the loop, so an early jump when the loan is not found
        ' returns Nothing.
        GenerateNewSchd = mRetTable
    End Function

    ''' <summary>
    ''' There is no Try here, so database errors reach the caller without LANVOVEXError wrapping.
    ''' </summary>
    Private Function GetLoanDetails(ByVal pAcNo As Long, ByRef rpPrinciple As Decimal, ByRef rpRecPrinciple As Decimal, ByRef rpInstallmentAmt As Decimal, ByRef rpInstallmentType As Integer, ByRef rpInstStillRemained As Integer, ByRef rpLastInstNo As Integer, ByRef rpNextInstDueDate As Date, ByRef rpInstFreq As Integer) As Boolean
        ' Reads the loan and account figures that GenerateNewSchd needs through its ByRef
        ' arguments, and returns False without touching them when no matching row exists.
        Dim mTable As New DataTable("LoanDetails")
        Dim mQuery As String
        If DBType = DataBaseTypeEnum.Oracle Then
            ' Balance is ClearBalance minus six interest columns, each null counting as 0. For
            ' example, ClearBalance -50000 with DrInterest 1200 and PenalInterest 300 gives
            ' -51500.
            mQuery = "Select A.ClearBalance - (nvl(A.DrInterest,0) + nvl(A.PenalInterest,0) + nvl(A.AgClgInterest,0) + " & _
                    "nvl(A.AccumulatedInt,0) + nvl(A.InterestInd7,0) + nvl(A.NPAInterest,0)) as Balance, " & _
                    "L.Principle, L.DuePrinciple, L.InstalmentAmount, L.InstallmentType, L.NumberOfInst, " & _
                    "L.DueInstalment, L.NextInstDate, L.InstFrequency from LoanDetails L, AccountMaster A " & _
                    "where a.acno = l.acno and l.acno = " & pAcNo
        Else
            mQuery = "Select A.ClearBalance - (isnull(A.DrInterest,0) + isnull(A.PenalInterest,0) + isnull(A.AgClgInterest,0) + " & _
                    "isnull(A.AccumulatedInt,0) + isnull(A.InterestInd7,0) + isnull(A.NPAInterest,0)) as Balance, " & _
                    "L.Principle, L.DuePrinciple, L.InstalmentAmount, L.InstallmentType, L.NumberOfInst, " & _
                    "L.DueInstalment, L.NextInstDate, L.InstFrequency from LoanDetails L, AccountMaster A " & _
                    "where a.acno = l.acno and l.acno = " & pAcNo
        End If
        mTable = OpenDataTable(mQuery, "", True)
        With mTable
            ' Reaching Errr leaves every ByRef argument as the caller passed it.
            If .Rows.Count = 0 Then GoTo Errr
            rpPrinciple = IIf(IsDBNull(.Rows(0)("Balance")) = True, 0, .Rows(0)("Balance"))
            rpRecPrinciple = IIf(IsDBNull(.Rows(0)("DuePrinciple")) = True, 0, .Rows(0)("DuePrinciple"))
            rpInstallmentAmt = IIf(IsDBNull(.Rows(0)("InstalmentAmount")) = True, 0, .Rows(0)("InstalmentAmount"))
            rpInstallmentType = IIf(IsDBNull(.Rows(0)("InstallmentType")) = True, 0, .Rows(0)("InstallmentType"))
            ' Remaining instalments are the total less those already due. For example,
            ' NumberOfInst 24 with DueInstalment 10 gives 14, and DueInstalment 10 is also
            ' returned as the last instalment number.
            rpInstStillRemained = IIf(IsDBNull(.Rows(0)("NumberOfInst")) = True, 0, .Rows(0)("NumberOfInst")) - IIf(IsDBNull(.Rows(0)("DueInstalment")) = True, 0, .Rows(0)("DueInstalment"))
            rpLastInstNo = IIf(IsDBNull(.Rows(0)("DueInstalment")) = True, 0, .Rows(0)("DueInstalment"))
            ' A null NextInstDate becomes DateTime.MinValue, and GenerateNewSchd then starts its
            ' dates from that value.
            rpNextInstDueDate = IIf(IsDBNull(.Rows(0)("NextInstDate")) = True, System.DateTime.MinValue, .Rows(0)("NextInstDate"))
            rpInstFreq = IIf(IsDBNull(.Rows(0)("InstFrequency")) = True, 0, .Rows(0)("InstFrequency"))
        End With
        GetLoanDetails = True
        GoTo ExpExit
Errr:
        GetLoanDetails = False
ExpExit:
    End Function

    ''' <summary>
    ''' Picks the interest rate for an amount from the account's daily rate record, which holds five
    ''' amount and rate slabs.
    ''' </summary>
    Private Function GetInterestRate(ByVal pAcno As Double, ByVal pAmount As Decimal) As Single
        Dim mDaily As New dIntRateMaster
        Dim mTable As New DataTable("Rate")
        Dim mSysDate As Date

        mSysDate = GetWorkingDate(9999)

        mTable = mDaily.GetRecord(pAcno, InterestRateTypeEnum.Daily, mSysDate, Nothing)
        ' With no rate record the rate is 0, and GenerateNewSchd then builds its schedule at a
        ' zero rate.
        If mTable.Rows.Count = 0 Then
            Return 0
        End If
        With mTable
            Try
                ' Slabs are checked from the lowest. For example, Amount1 50000 and Amount2 100000
                ' with pAmount 75000 select Rate2, and anything above Amount4 selects Rate5.
                If pAmount <= .Rows(0)("Amount1") Then
                    GetInterestRate = .Rows(0)("Rate1")
                ElseIf pAmount > .Rows(0)("Amount1") And pAmount <= .Rows(0)("Amount2") Then
                    GetInterestRate = .Rows(0)("Rate2")
                ElseIf pAmount > .Rows(0)("Amount2") And pAmount <= .Rows(0)("Amount3") Then
                    GetInterestRate = .Rows(0)("Rate3")
                ElseIf pAmount > .Rows(0)("Amount3") And pAmount <= .Rows(0)("Amount4") Then
                    GetInterestRate = .Rows(0)("Rate4")
                ElseIf pAmount > .Rows(0)("Amount4") Then
                    GetInterestRate = .Rows(0)("Rate5")
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetInterestRate", gModuleName, True)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Column order matters: GenerateNewSchd writes Sr, InstDate, InstAmt and DuePrin by index 0 to
    ''' 3, and UpdateNewSchd reads Sr as index 0.
    ''' </summary>
    Private Function InitNewSchdTable() As DataTable
        Dim mTable As New DataTable("NewSchd")
        Dim mColumn As New DataColumn
        mColumn = New DataColumn("Sr", GetType(Integer))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("InstDate", GetType(Date))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("InstAmt", GetType(Decimal))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("DuePrin", GetType(Decimal))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("NewPrinAmt", GetType(Decimal))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("IntRate", GetType(Decimal))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("InstType", GetType(Integer))
        mTable.Columns.Add(mColumn)
        mColumn = New DataColumn("TotalInst", GetType(Decimal))
        mTable.Columns.Add(mColumn)
        InitNewSchdTable = mTable
    End Function

    ''' <summary>
    ''' Writes a table from GenerateNewSchd into the stored schedule, adding or overwriting rows
    ''' from its first Sr onward. It then zeroes any stored rows past its last Sr. There is no Try,
    ''' so failures reach the caller unwrapped.
    ''' </summary>
    Public Function UpdateNewSchd(ByVal pAcno As Double, ByVal dtNewSchd As DataTable) As Boolean

        Dim mInstNo As Integer
        Dim mRow As DataRow
        Dim mNewPrinAmt As Decimal
        Dim mInstAmt As Decimal
        Dim mIntRate As Single
        Dim mInterestAmt As Decimal
        Dim mQuery As String
        Dim dtSchd As DataTable
        Dim dtSchd2 As DataTable
        Dim mCntr As Integer = 0

        ' An empty new schedule changes nothing and returns False.
        If dtNewSchd.Rows.Count = 0 Then
            Return False
        End If

        ' Loads the stored rows from the first new serial upward, in serial order, so they can be
        ' matched in step with the new rows.
        mQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRepaymentsSchedule" _
            & " where acno = " & pAcno & " and SerialNo >= " & dtNewSchd.Rows(0)(0) & " order by acno, serialno"

        dtSchd = OpenDataTable(mQuery, TableName, True)

        With dtSchd
            ' The running principal, the instalment amount and the rate start from the first new
            ' row; InstAmt is recomputed for each row only for type 0.
            mNewPrinAmt = dtNewSchd.Rows(0)("NewPrinAmt")
            mInstAmt = dtNewSchd.Rows(0)("InstAmt")
            mIntRate = dtNewSchd.Rows(0)("IntRate")

            For mInstNo = 0 To (dtNewSchd.Rows.Count - 1)
                ' A new row is added once the stored rows run out, or when the stored serial at
                ' the counter position is lower than the new Sr; otherwise a stored row is reused.
                If mCntr >= .Rows.Count OrElse Val(.Rows(mCntr)("SerialNo")) < Val(dtNewSchd.Rows(mInstNo)("Sr")) Then
                    mRow = .NewRow
                    .Rows.Add(mRow)
                    mRow("BranchCode") = gBranchCode(pAcno)
                    mRow("Acno") = pAcno
                    mRow("SerialNo") = Val(dtNewSchd.Rows(mInstNo)("Sr"))
                    mRow("InstalmentDate") = dtNewSchd.Rows(mInstNo)("InstDate")
                    mRow("InstalmentType") = Val(dtNewSchd.Rows(mInstNo)("InstType"))
                Else
                    ' The stored row is taken by the loop index, which moves in step with mCntr
                    ' because both advance once per pass.
                    mRow = .Rows(mInstNo)
                End If
                mRow("Amount") = Val(dtNewSchd.Rows(mInstNo)("InstAmt"))
                mRow("BalancePrincipal") = Val(dtNewSchd.Rows(mInstNo)("DuePrin"))
                If Val(dtNewSchd.Rows(mInstNo)("InstType")) = 0 Then
                    ' For type 0, PPmt gives the principal part of this period's annuity payment.
                    ' For example, 10000 at 12 over 12 periods gives 788.49 in period 1, so
                    ' interest is 888.49 - 788.49 = 100.00.
                    mInstAmt = PPmt(Val(dtNewSchd.Rows(mInstNo)("IntRate")) / 1200, mInstNo + 1, Val(dtNewSchd.Rows(mInstNo)("TotalInst")), -Val(dtNewSchd.Rows(mInstNo)("NewPrinAmt")))
                    mInstAmt = Fix((CDbl(mInstAmt) + 0.005) * 100) / 100
                    mInterestAmt = Val(dtNewSchd.Rows(mInstNo)("InstAmt")) - mInstAmt
                    mInterestAmt = Fix((CDbl(mInterestAmt) + 0.005) * 100) / 100
                Else
                    ' Other types charge a month's interest on the running principal. For example,
                    ' 10000 at 12 gives 100.00, and after a 1000 principal part the next row gives
                    ' 90.00.
                    mInterestAmt = mNewPrinAmt * mIntRate / 1200
                    mInterestAmt = Fix((CDbl(mInterestAmt) + 0.005) * 100) / 100
                End If
                ' The running principal drops by each principal part and never goes below zero.
                mNewPrinAmt = mNewPrinAmt - mInstAmt
                If mNewPrinAmt < 0 Then mNewPrinAmt = 0
                mRow("PrincipleBreakUp") = mInstAmt
                mRow("Interest") = mInterestAmt
                ' Saving inside the loop writes each row's changes before the next row is
                ' processed.
                UpdateDataTable(dtSchd)
                mCntr += 1
            Next mInstNo
        End With

        ' Stored rows past the last new serial are kept but neutralised with a far-future date and
        ' zero amounts, rather than deleted.
        mQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanRepaymentsSchedule" _
            & " where acno = " & pAcno & " and SerialNo > " & dtNewSchd.Rows(dtNewSchd.Rows.Count - 1)(0) & " order by acno, serialno"

        dtSchd2 = OpenDataTable(mQuery, TableName, True)

        With dtSchd2
            For mInstNo = 0 To (dtSchd2.Rows.Count - 1)
                mRow = dtSchd2.Rows(mInstNo)

                mRow("InstalmentDate") = CDate("31-dec-2099")
                mRow("InstalmentType") = 0
                mRow("Amount") = 0
                mRow("BalancePrincipal") = 0
                mRow("Interest") = 0
                UpdateDataTable(dtSchd2)
            Next mInstNo
        End With
        UpdateNewSchd = True
    End Function

    ''' <summary>
    ''' Sets only PaymentDate on one instalment; the credit and received columns are left unchanged.
    ''' The result of ExecuteQuery is returned as the Boolean.
    ''' </summary>
    Public Function UpdatePaidDate(ByVal AcNo As Decimal, ByVal SrNo As Integer, ByVal PaidDate As Object) As Boolean
        Dim mRet As Boolean = False
        Dim mQuery As String
        Try
            mQuery = String.Empty
            mQuery = mQuery & " " & "UPDATE LoanRepaymentsSchedule SET PaymentDate='" & GetDateStringForSQL(CDate(PaidDate), False) & "'" & _
            " WHERE AcNo=" & AcNo & " AND SerialNo=" & SrNo
            mRet = ExecuteQuery(mQuery, True, 180)
            UpdatePaidDate = mRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePaidDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' pCreditAmount is the instalment's new total credit and replaces creditamount rather than
    ''' being added to it. The received interest and principal are updated either to full or by the
    ''' portion of the increase.
    ''' </summary>
    Public Function UpdateLoanSchdDetails(ByVal pAcno As Double, ByVal pSrNo As Integer, ByVal pCreditAmount As Decimal, _
    ByVal pPaidDate As Date, ByVal pUpdatePaidDate As Boolean) As Boolean
        Dim mSQLStr As String
        Dim mIntamt As Decimal
        Dim mPrinAmt As Decimal
        Try
            mSQLStr = "update loanrepaymentsschedule" _
                & " set creditamount=" & pCreditAmount
            ' Marking the instalment paid copies the whole scheduled interest and principal into
            ' the received columns, whatever the credit amount.
            If pUpdatePaidDate = True Then
                mSQLStr = mSQLStr & ",paymentdate='" & GetDateStringForSQL(pPaidDate, False) & "'"
                mSQLStr = mSQLStr & ",interestrecv= " & GetIsNullForSQL() & "(interest,0)" _
                & ",principlerecv = " & GetIsNullForSQL() & "(principleBreakup,0) "
            Else
                ' This must run before the update, because it works out the increase by
                ' subtracting the credit still stored from pCreditAmount.
                GetIntAndPrincipleRec(pAcno, pSrNo, pCreditAmount, mIntamt, mPrinAmt)
                mSQLStr = mSQLStr & ",interestrecv= " & GetIsNullForSQL() & "(interestRecv,0) + " & mIntamt _
                    & ",principlerecv = " & GetIsNullForSQL() & "(principleRecv,0) + " & mPrinAmt
            End If
            mSQLStr = mSQLStr & " where acno=" & pAcno & " and serialno=" & pSrNo
            ExecuteQuery(mSQLStr, True, 180)
            UpdateLoanSchdDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanSchdDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Records one CFA repayment receipt in CFARepayTrn with Status 0.
    ''' </summary>
    Public Function UPDATECFARepayTRN(ByVal pAcno As Double, ByVal pSrNo As Integer, ByVal pCreditAmount As Decimal, _
    ByVal pPaidDate As Date, ByVal pTrnAuto As Integer) As Boolean
        Dim mSQLStr As String
        Try
            mSQLStr = " insert into CFARepayTrn (AcNo,SerialNo,Amount,ReceiveDate,trnAuto,Status) " & _
                     " values (" & pAcno & "," & pSrNo & "," & pCreditAmount & ",'" & _
                    GetDateStringForSQL(pPaidDate, False) & "'," & pTrnAuto & ",0)"

            ExecuteQuery(mSQLStr, True, 180)
            UPDATECFARepayTRN = True
        Catch EX As Exception
            Throw LANVOVEXError(EX, "UPDATECFARepayTRN", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Splits the increase in an instalment's credit between unpaid interest and unpaid principal,
    ''' interest first, returning the two parts through mIntamt and mPrinAmt.
    ''' </summary>
    Public Sub GetIntAndPrincipleRec(ByVal pAcno As Double, ByVal pSrNo As Integer, ByVal pCreditAmount As Decimal, _
        ByRef mIntamt As Decimal, ByRef mPrinAmt As Decimal)
        Dim mTable As DataTable
        Dim mAmount As Decimal
        mAmount = 0.0
        Try
            ' The full query passed as sQuery means GetRecord ignores its other arguments and
            ' returns these null-safe columns.
            mTable = GetRecord(pAcno, pSrNo, "Select Acno,Serialno," & GetIsNullForSQL() & "(CreditAmount,0) as CreditAmount," & _
        "Interest," & GetIsNullForSQL() & "(InterestRecv,0) as InterestRecv,PrincipleBreakup," & GetIsNullForSQL() & "(PrincipleRecv,0) as PrincipleRecv" & _
            " from LoanRepaymentsSchedule where acno =" & pAcno & " and Serialno=" & pSrNo)
            ' With anything other than exactly one row, the ByRef outputs keep their incoming
            ' values; UpdateLoanSchdDetails passes fresh locals, so it then adds 0 to both
            ' received columns.
            If mTable.Rows.Count = 1 Then
                ' Appending an empty string before Val turns a null into 0. For example, a new
                ' total of 1500 over a stored 500 gives an increase of 1000.
                mAmount = pCreditAmount - Val(mTable.Rows(0)("CreditAmount") & "")
                ' Continuing the example, Interest 300 with InterestRecv 100 leaves 200 owing, so
                ' 200 goes to interest and 800 is left for principal.
                If mAmount > Val(mTable.Rows(0)("Interest") & "") - Val(mTable.Rows(0)("InterestRecv") & "") Then
                    mIntamt = Val(mTable.Rows(0)("Interest") & "") - Val(mTable.Rows(0)("InterestRecv") & "")
                    mAmount = mAmount - mIntamt
                    ' If PrincipleBreakup less PrincipleRecv is 2000, the remaining 800 is all
                    ' principal. Any excess over unpaid principal stays in mAmount and is not
                    ' returned.
                    If mAmount > Val(mTable.Rows(0)("PrincipleBreakup") & "") - Val(mTable.Rows(0)("principlerecv") & "") Then
                        mPrinAmt = Val(mTable.Rows(0)("PrincipleBreakup") & "") - Val(mTable.Rows(0)("principlerecv") & "")
                        mAmount = mAmount - mPrinAmt
                    Else
                        mPrinAmt = mAmount
                        mAmount = 0.0
                    End If
                Else
                    mIntamt = mAmount
                    mAmount = 0.0
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntAndPrincipleRec", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the unpaid instalment amounts used for CFA transactions, either every active line for
    ''' a voucher or the lines due on the working date for one account type or customer.
    ''' </summary>
    Public Function GetListToGenerateDirectCFATrans(ByVal pActype As Integer, ByVal pWorkingdate As Object, ByVal pIsBorrowing As Boolean, _
                                                    Optional ByVal ForVoucher As Boolean = False, Optional ByVal mIsCustomerWise As Boolean = False, _
                                                    Optional ByVal pCustNo As Integer = 0) As DataTable
        Dim mQuery As String
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Name is the account name followed by one rate1 from intratemaster whose starting
                ' date lies between the opening date and the working date; when that concatenation
                ' is null, the plain name is used.
                mQuery = "select a.Acno, nvl(a.Name  || trim(trim((Select cast(nvl(rate1,'') as varchar2(20)) from intratemaster where acno = a.acno" & _
                                " and startingdate between a.openingdate and '" & GetDateStringForSQL(CDate(pWorkingdate), False) & "' and rownum <2 ))),a.name) as Name ," & _
                                "(l.Amount - nvl(creditamount,0)) as Amount ,l.serialno,l.Activeindicator,m.OldAcNo " & _
                         " from loanrepaymentsschedule l,accounts a,accounttype at,accountmapping m " & _
                         " where a.acno = l.acno And at.code = a.actype and a.acno = m.acno "
            Else
                mQuery = "select a.Acno, " & GetIsNullForSQL() & "(a.Name  + ltrim(rtrim((Select top 1 cast(isnull(rate1,'') as char) from intratemaster where acno = a.acno  " & _
                                "and startingdate between a.openingdate and '" & GetDateStringForSQL(CDate(pWorkingdate), False) & "'))),a.name) as Name ," & _
                                "(l.Amount - isnull(creditamount,0)) as Amount,l.serialno,l.Activeindicator,m.OldAcNo  " & _
                         " from loanrepaymentsschedule l,accounts a,accounttype at,accountmapping m " & _
                         " where a.acno = l.acno And at.code = a.actype and a.acno = m.acno"
            End If

            ' Borrowing requests keep account types flagged Isborrowertype = 1, and other requests
            ' keep types with a non-zero borroweractype.
            If pIsBorrowing = True Then
                mQuery = mQuery & " And " & GetIsNullForSQL() & "(at.Isborrowertype, 0) = 1 "
            Else
                mQuery = mQuery & " And " & GetIsNullForSQL() & "(at.borroweractype, 0) <> 0 "
            End If

            ' Only lines where Amount still exceeds CreditAmount are listed, and the Amount column
            ' returns that difference.
            mQuery = mQuery & " and l.amount- " & GetIsNullForSQL() & "(creditamount,0) > 0 "

            ' For a voucher, any unpaid line with Activeindicator 1 is listed across all accounts
            ' and dates, ordered by account and then serial.
            If ForVoucher = True Then
                mQuery = mQuery & " and Paymentdate is null "
                mQuery = mQuery & " and " & GetIsNullForSQL() & "(l.Activeindicator,0) = 1  " & _
                        "order by l.Acno,l.SerialNo "
            Else
                ' Otherwise only unpaid lines due exactly on the working date with Activeindicator
                ' 0 or below are listed, limited to one account type or one customer.
                mQuery = mQuery & " and Paymentdate is null and instalmentdate = '" & GetDateStringForSQL(CDate(pWorkingdate), False) & "'"
                mQuery = mQuery & " and " & GetIsNullForSQL() & "(l.Activeindicator,0) <= 0 "
                If mIsCustomerWise = False Then
                    mQuery = mQuery & " And at.code = " & pActype
                Else
                    mQuery = mQuery & " And a.CustomerNumber = " & pCustNo
                End If
                mQuery = mQuery & "  order by serialno "
            End If

            GetListToGenerateDirectCFATrans = OpenDataTable(mQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToGenerateDirectCFATrans", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Adds a schedule row for a CFA repayment and reduces BalanceInstAmt on the matching
    ''' cfatransactions row in one batch, setting RePayGenerete when the balance reaches exactly
    ''' zero.
    ''' </summary>
    Public Function UpdateCFARePayment(ByVal trnAuto As Long, ByVal branchCode As Short, ByVal acNo As Long, ByVal trnDate As Date, ByVal amount As Decimal, ByVal balanceInstAmt As Decimal, ByVal opr As Short, ByVal iTrnDate As Date) As Boolean
        Dim mRSTemp As DataTable
        Dim mIsBorrowingTrn As Short
        Dim objSQL As New System.Text.StringBuilder

        Try
            ' isborrowingTrn from the first cfatransactions row with this TrnAuto and date decides
            ' which side is updated; with no such row the non-borrowing side is used.
            mRSTemp = OpenDataTable("select * from cfatransactions where TrnAuto = " & trnAuto & " and trndate = '" & GetDateStringForSQL(iTrnDate, False) & "'", mRSTemp, "", True)
            If mRSTemp.Rows.Count <> 0 Then
                mIsBorrowingTrn = Val(mRSTemp.Rows(0)("isborrowingTrn") & "")
            Else
                mIsBorrowingTrn = 0
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                If mIsBorrowingTrn = 0 Then
                    ' The new SerialNo is the account's maximum plus one, worked out inside the
                    ' same batch as the insert.
                    objSQL.Append("Declare maxSrNo int;  begin ")
                    objSQL.Append("select nvl(max(serialno),0) +1 into maxSrNo from loanrepaymentsschedule where acno=" & acNo & "; ")
                    objSQL.Append(" insert into loanrepaymentsschedule(BranchCode,AcNo,SerialNo,InstalmentDate,Amount,BalancePrincipal,CreditAmount,InstalmentType,Interest,ActiveIndicator,Operator,Status,IntAppAmt) ")
                    ' The inserted row stores trnAuto in IntAppAmt and zero for CreditAmount,
                    ' InstalmentType, Interest, ActiveIndicator and Status.
                    objSQL.Append(" Values(" & branchCode & "," & acNo & ",maxSrNo,'" & GetDateStringForSQL(trnDate, False) & "'," & amount & "," & balanceInstAmt & ",0,0,0,0," & opr & ",0," & trnAuto & ");")

                    objSQL.Append(" Declare BalInstAmt number; RePayGen int; begin ")
                    objSQL.Append(" select nvl(BalanceInstAmt,0)- " & amount & "  into BalInstAmt from cfatransactions where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0; ")
                    ' RePayGen is 1 only when the new balance is exactly zero. For example, 5000
                    ' less 5000 sets it to 1, and 5000 less 3000 leaves 2000 and sets it to 0.
                    objSQL.Append(" select (case BalInstAmt when 0 then 1 else 0 end) into RePayGen from dual; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=BalInstAmt,RePayGenerete=RePayGen where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; end; end;")
                Else
                    objSQL.Append("Declare maxSrNo int; begin ")
                    objSQL.Append("select nvl(max(serialno),0) +1 into maxSrNo from loanrepaymentsschedule where acno=" & acNo & "; ")
                    objSQL.Append(" insert into loanrepaymentsschedule(BranchCode,AcNo,SerialNo,InstalmentDate,Amount,BalancePrincipal,CreditAmount,InstalmentType,Interest,ActiveIndicator,Operator,Status,IntAppAmt) ")
                    objSQL.Append(" Values(" & branchCode & "," & acNo & ",maxSrNo,'" & GetDateStringForSQL(trnDate, False) & "'," & amount & "," & balanceInstAmt & ",0,0,0,0," & opr & ",0," & trnAuto & ");")

                    objSQL.Append(" Declare BalInstAmt number; RePayGen int; begin ")
                    ' The borrowing side matches cfatransactions on BorrowerAcno with crdr 3 and
                    ' isborrowingTrn 1, where the other side uses acno with crdr 6 and
                    ' isborrowingTrn 0.
                    objSQL.Append(" select nvl(BalanceInstAmt,0)-" & amount & " into BalInstAmt from cfatransactions where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1; ")
                    objSQL.Append(" select (case BalInstAmt when 0 then 1 else 0 end) into RePayGen from dual; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=BalInstAmt,RePayGenerete=RePayGen where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; end; End;")
                End If
            Else
                If mIsBorrowingTrn = 0 Then
                    objSQL.Append("Declare @maxSrNo bigint; ")
                    objSQL.Append("set @maxSrNo = (select isnull(max(serialno),0) +1 from loanrepaymentsschedule where acno=" & acNo & "); ")
                    objSQL.Append(" insert into loanrepaymentsschedule(BranchCode,AcNo,SerialNo,InstalmentDate,Amount,BalancePrincipal,CreditAmount,InstalmentType,Interest,ActiveIndicator,Operator,Status,IntAppAmt) ")
                    objSQL.Append(" Values(" & branchCode & "," & acNo & ",@maxSrNo,'" & GetDateStringForSQL(trnDate, False) & "'," & amount & "," & balanceInstAmt & ",0,0,0,0," & opr & ",0," & trnAuto & ");")

                    objSQL.Append(" Declare @BalInstAmt money,@RePayGen tinyint; ")
                    objSQL.Append(" select @BalInstAmt=isnull(BalanceInstAmt,0)-" & amount & "  from cfatransactions where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0; ")
                    objSQL.Append(" select @RePayGen = (case @BalInstAmt when 0 then 1 else 0 end) ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=@BalInstAmt,RePayGenerete=@RePayGen where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'")
                Else
                    objSQL.Append("Declare @maxSrNo bigint; ")
                    objSQL.Append("set @maxSrNo = (select isnull(max(serialno),0) +1 from loanrepaymentsschedule where acno=" & acNo & "); ")
                    objSQL.Append(" insert into loanrepaymentsschedule(BranchCode,AcNo,SerialNo,InstalmentDate,Amount,BalancePrincipal,CreditAmount,InstalmentType,Interest,ActiveIndicator,Operator,Status,IntAppAmt) ")
                    objSQL.Append(" Values(" & branchCode & "," & acNo & ",@maxSrNo,'" & GetDateStringForSQL(trnDate, False) & "'," & amount & "," & balanceInstAmt & ",0,0,0,0," & opr & ",0," & trnAuto & ");")

                    objSQL.Append(" Declare @BalInstAmt money,@RePayGen tinyint; ")
                    objSQL.Append(" select @BalInstAmt=isnull(BalanceInstAmt,0)-" & amount & "  from cfatransactions where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1; ")
                    objSQL.Append(" select @RePayGen = (case @BalInstAmt when 0 then 1 else 0 end) ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=@BalInstAmt,RePayGenerete=@RePayGen where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'")
                End If
            End If
            ' Success is a positive value from ExecuteQuery for the whole batch.
            If ExecuteQuery(objSQL.ToString, True, 180) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCFARePayment", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reverses UpdateCFARePayment by deleting schedule rows from pFromInstNo upward and adding the
    ''' amount back to BalanceInstAmt with RePayGenerete reset to 0. For example, a balance of 2000
    ''' plus 3000 becomes 5000.
    ''' </summary>
    Public Function UpdateCFARePaymentForDeletion(ByVal trnAuto As Long, ByVal acNo As Long, ByVal amount As Decimal, ByVal iTrnDate As Date, ByVal pFromInstNo As Integer) As Boolean
        Dim mRSTemp As DataTable
        Dim mIsBorrowingTrn As Short
        Dim objSQL As New System.Text.StringBuilder
        Try
            ' The same cfatransactions lookup as in UpdateCFARePayment picks the borrowing or
            ' non-borrowing row to restore.
            mRSTemp = OpenDataTable("select * from cfatransactions where TrnAuto = " & trnAuto & " and trndate = '" & GetDateStringForSQL(iTrnDate, False) & "'", mRSTemp, "", True)
            If mRSTemp.Rows.Count <> 0 Then
                mIsBorrowingTrn = Val(mRSTemp.Rows(0)("isborrowingTrn") & "")
            Else
                mIsBorrowingTrn = 0
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                If mIsBorrowingTrn = 0 Then
                    ' Oracle needs the two statements wrapped in a Begin ... end block to run as
                    ' one command.
                    objSQL.Append(" Begin ")
                    objSQL.Append(" delete from loanrepaymentsschedule where acno=" & acNo & " and serialno>=" & pFromInstNo & "; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=nvl(BalanceInstAmt,0)+" & amount & ",RePayGenerete=0 where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; ")
                    objSQL.Append(" end; ")
                Else
                    objSQL.Append(" Begin ")
                    objSQL.Append(" delete from loanrepaymentsschedule where acno=" & acNo & " and serialno>=" & pFromInstNo & "; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=nvl(BalanceInstAmt,0)+" & amount & ",RePayGenerete=0 where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; ")
                    objSQL.Append(" end; ")
                End If
            Else
                If mIsBorrowingTrn = 0 Then
                    objSQL.Append(" delete from loanrepaymentsschedule where acno=" & acNo & " and serialno>=" & pFromInstNo & "; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=isnull(BalanceInstAmt,0)+" & amount & ",RePayGenerete=0 where acno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=6 and isborrowingTrn=0 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; ")
                Else
                    objSQL.Append(" delete from loanrepaymentsschedule where acno=" & acNo & " and serialno>=" & pFromInstNo & "; ")
                    objSQL.Append(" update cfatransactions set BalanceInstAmt=isnull(BalanceInstAmt,0)+" & amount & ",RePayGenerete=0 where BorrowerAcno=" & acNo & " and trnAuto=" & trnAuto & " and crdr=3 and isborrowingTrn=1 and trndate='" & GetDateStringForSQL(iTrnDate, False) & "'; ")
                End If
            End If
            If ExecuteQuery(objSQL.ToString, True, 180) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCFARePaymentForDeletion", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns what is due on the next instalment after dueInstNo: the full Amount for type 1,
    ''' otherwise the principal part. For example, dueInstNo 10 reads serial 11, and only while it
    ''' is unpaid.
    ''' </summary>
    Public Function GetCurrentMonthPrincipleDue(ByVal acno As Long, ByVal dueInstNo As Integer, ByVal pInstType As Short) As Decimal
        Dim mQuery As String = ""
        Dim mDue As Decimal
        Try
            If pInstType = 1 Then
                mQuery = " select " & GetIsNullForSQL() & "(Amount,0) from LoanRepaymentsSchedule " & _
                        " where acno=" & acno & " and serialno = " & dueInstNo + 1 & " and paymentdate is null "
            Else
                mQuery = " select " & GetIsNullForSQL() & "(principlebreakup,0) from LoanRepaymentsSchedule " & _
                   " where acno=" & acno & " and serialno = " & dueInstNo + 1 & " and paymentdate is null "
            End If
            mDue = ExecuteScalar(mQuery, True)
            Return mDue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentMonthPrincipleDue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Allows a rebate only when the loan has no Overdue5 and no instalment due before dtIntCalDate
    ''' was paid after its due date.
    ''' </summary>
    Public Function IsValidForLoanRebate(ByVal dblAcno As Double, ByVal dtIntCalDate As Date) As Boolean
        Dim mQuery As String
        Dim mUnderOverdue As Object
        Try

            mQuery = "select COUNT(*) from loandetails where Acno = " & dblAcno & " and " & GetIsNullForSQL() & "(Overdue5,0) >0 "

            mUnderOverdue = ExecuteScalar(mQuery, True)
            ' A null or missing count is treated the same as a positive count and refuses the
            ' rebate.
            If (IsDBNull(mUnderOverdue) = True) OrElse (IsNothing(mUnderOverdue) = True) OrElse (CLng(mUnderOverdue) > 0) Then
                IsValidForLoanRebate = False
                GoTo ExpErr
            End If

            ' For example, an instalment due 5-Mar and paid 8-Mar, before the calculation date,
            ' refuses the rebate. Unpaid instalments have a null PaymentDate, so they do not match
            ' this comparison.
            mQuery = "select count(*) from LoanRepaymentsSchedule" & _
            " where Acno  = " & dblAcno & " and InstalmentDate < '" & GetDateStringForSQL(dtIntCalDate, False) & "' and PaymentDate > InstalmentDate"

            mUnderOverdue = ExecuteScalar(mQuery, True)
            If (IsDBNull(mUnderOverdue) = True) OrElse (IsNothing(mUnderOverdue) = True) OrElse (CLng(mUnderOverdue) > 0) Then
                IsValidForLoanRebate = False
                GoTo ExpErr
            End If

            IsValidForLoanRebate = True
ExpErr:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForLoanRebate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of the account's lines that still owe money, lowest serial first.
    ''' </summary>
    Public Function GetListToMArkIntandPrinRecv(ByVal pAcno As Double, ByVal pTrnAmount As Decimal) As DataTable
        Dim mQuery As String
        Try
            If DBType = DataBaseTypeEnum.Oracle Then
                mQuery = "select a.* from loanrepaymentsschedule a where a.acno=" & pAcno & " and (nvl(a.amount,0)-nvl(a.creditamount,0))>0 order by a.serialno"
            Else
                mQuery = "select a.* from loanrepaymentsschedule a where a.acno=" & pAcno & " and (isnull(a.amount,0)-isnull(a.creditamount,0))>0 order by a.serialno"
            End If
            GetListToMArkIntandPrinRecv = OpenDataTable(mQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMArkIntandPrinRecv", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the scheduled interest summed over serials 1 to intPaidInst. For example,
    ''' intPaidInst 3 with interest of 100, 95 and 90 gives 285.
    ''' </summary>
    Public Function InterestRecForAB(ByVal intPaidInst As Integer, ByVal dblAcno As Double) As Decimal
        Dim mRetInt As Decimal
        Dim mQueryCmd As String
        Dim mQueryCsr As Object
        Try
            mQueryCmd = "select " & GetIsNullForSQL() & "(sum(interest),0) from loanrepaymentsschedule where acno = " & dblAcno & " And SerialNo <=" & intPaidInst
            mQueryCsr = ExecuteScalar(mQueryCmd, True)
            If IsNothing(mQueryCsr) Then
                mRetInt = 0
                GoTo ExpErr
            End If
            mRetInt = mQueryCsr
ExpErr:
            InterestRecForAB = mRetInt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InterestRecForAB", gModuleName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' True when the account has at least one schedule row.
    ''' </summary>
    Public Function IsLoanRepaymentScheduleGen(ByVal dblAcno As Double) As Boolean
        Dim mQuery As String
        Dim mCount As Object
        Try
            mQuery = "select count(*)  from LoanRepaymentsSchedule where acno = " & dblAcno
            mCount = ExecuteScalar(mQuery, True)
            If IsNothing(mCount) OrElse IsDBNull(mCount) Then
                IsLoanRepaymentScheduleGen = False
                GoTo ExpErr
            Else
                If CShort(mCount) > 0 Then
                    IsLoanRepaymentScheduleGen = True
                    GoTo ExpErr
                Else
                    IsLoanRepaymentScheduleGen = False
                    GoTo ExpErr
                End If
            End If
ExpErr:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLoanRepaymentScheduleGen", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the unpaid instalments due on or before the working date. For example, rows due in
    ''' Jan, Feb and Mar with only Jan paid give 2 at the end of March.
    ''' </summary>
    Public Function GetTotalPendingInst(ByVal dblAcno As Double, ByVal mWorkingDate As Object) As Short
        Dim mQuery As String
        Dim mCount As Object
        Try
            mQuery = "select count(*) as NoofInst" & _
                     " from loanrepaymentsschedule " & _
                     " where instalmentdate <='" & GetDateStringForSQL(CDate(mWorkingDate), False) & "'" & _
                     " and paymentdate is null and acno = " & dblAcno

            mCount = ExecuteScalar(mQuery, True)
            If IsNothing(mCount) OrElse IsDBNull(mCount) Then
                GetTotalPendingInst = 0
                GoTo ExpErr
            Else
                GetTotalPendingInst = mCount
            End If
ExpErr:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalPendingInst", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums the principal parts of all instalments due on or before the working date, whether paid
    ''' or not.
    ''' </summary>
    Public Function GetBalancePrinciple(ByVal dblAcno As Double, ByVal mWorkingDate As Object) As Decimal
        Dim mQuery As String
        Dim mPrinc As Object
        Try
            mQuery = "select " & GetIsNullForSQL() & "(sum(principlebreakup),0) from loanrepaymentsschedule " & _
                     " where acno = " & dblAcno & _
                     " and instalmentdate <='" & GetDateStringForSQL(CDate(mWorkingDate), False) & "' "

            mPrinc = ExecuteScalar(mQuery, True)
            If IsNothing(mPrinc) OrElse IsDBNull(mPrinc) Then
                GetBalancePrinciple = 0
                GoTo ExpErr
            Else
                GetBalancePrinciple = mPrinc
            End If
ExpErr:
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalancePrinciple", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the principal part, principal received and IntAppAmt of one unpaid instalment into the
    ''' ByRef arguments; a paid or missing instalment returns False and leaves them unchanged.
    ''' </summary>
    Public Function GetDueDetails(ByVal dblacno As Double, ByVal intInstallmentNumber As Integer, ByRef duePrinciple As Decimal, ByRef recPrinciple As Decimal, ByRef dueint As Decimal) As Boolean
        Dim mTempMultiInstTable As DataTable
        Dim mQryCmd As String
        Try
            mQryCmd = "select " & GetIsNullForSQL() & "(principlebreakup,0) as principlebreakup," & GetIsNullForSQL() & "(principlerecv,0) as  principlerecv," & GetIsNullForSQL() & "(intappamt,0) as intappamt" & _
                      " from loanrepaymentsschedule where acno = " & dblacno & " and serialno=" & intInstallmentNumber & " and paymentdate is null "

            mTempMultiInstTable = OpenDataTable(mQryCmd, "", True)
            If mTempMultiInstTable.Rows.Count = 0 Then
                GetDueDetails = False
                GoTo ExpErr
            End If
            GetDueDetails = True
            duePrinciple = Val(mTempMultiInstTable.Rows(0)("principlebreakup"))
            recPrinciple = Val(mTempMultiInstTable.Rows(0)("principlerecv"))
            dueint = Val(mTempMultiInstTable.Rows(0)("intappamt"))

ExpErr:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDueDetails", gModuleName, True)
        End Try
    End Function
End Class
