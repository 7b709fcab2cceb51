' Keeps ten-step loan rate patterns, each step being a month count and a rate, and on a working
' date applies whichever step falls due to each listed loan account, then rebuilds that account's
' repayment schedule. ChangeRateforFixedFloat walks the rows from getListforRateChange, picks the
' due step's rate, saves it as the account's interest record, recomputes instalment count and
' amount, logs any change, and regenerates the schedule from the next due instalment.
' GenerateNewSchd is a separate path: it keeps the instalment amount, works out the number of
' instalments from a given rate, adds or trims schedule rows and re-splits principal and interest.
' Pattern records pass through rsMain: GetRecord loads one row and FillProperties copies it into
' the properties. InsertUpdateRecord writes the properties back through FillRs, and for an update
' RecordChanges must run first, while rsMain still holds the stored values.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Imports VB = Microsoft.VisualBasic
Public Class bLoanRatePatternFixedFloat : Inherits BusinessCommon
    ''' <summary>
    ''' rsMain holds the single pattern row loaded by GetRecord and is shared by FillProperties,
    ''' FillRs, RecordChanges and InsertUpdateRecord. mobjData is the data-layer object that every
    ''' read and save in this class goes through.
    ''' </summary>
    Private rsMain As DataTable : Public ErrorStr As String : Private mobjData As New dLoanRatePatternFixedFloat()
    Private ReadOnly Property objData() As dLoanRatePatternFixedFloat
        Get
            Return mobjData
        End Get
    End Property
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLoanRatePatternFixedFloat"
    ''' <summary>
    ''' The mvar fields back the public properties one for one. iBatchID is the change-history batch
    ''' number that RecordChanges takes once per call. bDataChanged is set there whenever any
    ''' compared field differs.
    ''' </summary>
    Private mvarCode As Int32, mvarDescription As String, mvarMonth As Int32, mvarUptoMonth1 As Int32, mvarUptoRate1 As Decimal, mvarUptoMonth2 As Int32, mvarUptoRate2 As Decimal, mvarUptoMonth3 As Int32, mvarUptoRate3 As Decimal, mvarUptoMonth4 As Int32, mvarUptoRate4 As Decimal, mvarUptoMonth5 As Int32, mvarUptoRate5 As Decimal, mvarUptoMonth6 As Int32, mvarUptoRate6 As Decimal, mvarUptoMonth7 As Int32, mvarUptoRate7 As Decimal, mvarUptoMonth8 As Int32, mvarUptoRate8 As Decimal, mvarUptoMonth9 As Int32, mvarUptoRate9 As Decimal, mvarUptoMonth10 As Int32, mvarUptoRate10 As Decimal, iBatchID As Integer, bDataChanged As Boolean
    ''' <summary>
    ''' Callers set these before InsertUpdateRecord, because every change-history entry written by
    ''' InsertUpdateRecord and RecordChanges is stamped with them.
    ''' </summary>
    Public CorrectedOpr As Integer, CorrectedNode As Integer

    ''' <summary>
    ''' Returns True only after every listed row has been handled or skipped. An account is skipped
    ''' when its interest details cannot be loaded or it is not valid. If isValidLoanRepSchd rejects
    ''' an account, control jumps to the label at the end, the remaining rows are not processed and
    ''' the result stays False.
    ''' </summary>
    Public Function ChangeRateforFixedFloat(ByVal dtWorkingDate As Date, ByVal intOperatorId As Integer) As Boolean
        Dim oAccount As bAccounts
        ' This local Long shadows the class field of the same name, so batch numbers taken here
        ' never touch the field that RecordChanges uses.
        Dim iBatchID As Long
        Dim blnAccount As Boolean
        Dim dLoanDetails As dLoanDetails
        Dim dataChange As bChangeHistory : dataChange = New bChangeHistory() : dLoanDetails = New dLoanDetails() : Dim objRunNumber As bRunningNumbers : Dim m As Integer
        Dim strSQL As String
        Dim rsChangeList As DataTable
        Dim dPrinciple As Decimal, dWrittenOff As dTrnWrittenOff
        Dim lNumOfInst As Long, dActualPrincipal As Decimal
        Dim intUpto As Integer
        Dim lInst As Integer
        Dim dAmount As Decimal, dInterest As Decimal
        Dim nRemainingInst As Integer
        Dim lReducedNoOfInst As Integer
        Dim dOldInstAmt As Decimal
        Dim rate As Decimal
        Try
            Dim dt1 As New dLoanRatePatternFixedFloat

            ' Each returned row must carry Acno, firstinstdate and the Upto1..Upto10 and
            ' Rate1..Rate10 columns, because the loop reads them by name.
            rsChangeList = dt1.getListforRateChange(dtWorkingDate)
            For m = 0 To rsChangeList.Rows.Count - 1
                ' lNumOfInst receives the row's Acno value and from here on is the account number
                ' passed to GetInterestDetailsRecord and InterestRates.GetRecord.
                lNumOfInst = GetDoubleValue(rsChangeList.Rows(m)!Acno)
                ' A fresh bAccounts is created for each row, so no loaded state from the previous
                ' account carries over.
                oAccount = New bAccounts
                oAccount.NewAccountInitialise()
                ' Steps are tested in order from 1 to 10 and the first match wins. A step counts
                ' only when its upto value is positive and the first instalment date moved forward
                ' by that many calendar months equals the working date exactly. With upto3 = 24,
                ' Rate3 applies on the day exactly 24 months after the first instalment. DateAdd
                ' clamps to the month end, so a 31st moved one month lands on the last day of a
                ' shorter month.
                If GetDoubleValue(rsChangeList.Rows(m)!upto1) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto1), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate1))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto2) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto2), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate2))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto3) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto3), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate3))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto4) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto4), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate4))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto5) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto5), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate5))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto6) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto6), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate6))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto7) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto7), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate7))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto8) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto8), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate8))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto9) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto9), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate9))
                ElseIf GetDoubleValue(rsChangeList.Rows(m)!upto10) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsChangeList.Rows(m)!upto10), CDate(rsChangeList.Rows(m)!firstinstdate)) = dtWorkingDate Then
                    rate = GetDecimalValue(GetDoubleValue(rsChangeList.Rows(m)!Rate10))
                End If
                ' Nothing has been written for this account yet, so skipping here leaves it
                ' untouched.
                If Not (oAccount.GetInterestDetailsRecord(2, lInst, lNumOfInst, Nothing)) Then Continue For
                If Not (oAccount.IsValidAccount()) Then Continue For
                'Rababt yojana, 2020-04-23, rababt pechi ali navin rates ne facility deta yene sathi navin functionality additionally added.
                blnAccount = oAccount.InterestRates.GetRecord(lNumOfInst, 2, dtWorkingDate)
                ' The operator is put on the account before SaveInterestDetails, so the saved
                ' interest record carries it.
                oAccount.LastCorrectionOpr = intOperatorId
                With oAccount.InterestRates
                    ' Only the first amount and rate pair is filled. The amount is set to
                    ' 999999999.0 and the rate to the step rate chosen above.
                    .Amount1 = GetDecimalValue(999999999.0)
                    .Rate1 = GetDecimalValue(rate)
                End With
                ' The save mode follows the lookup above: 1 when InterestRates.GetRecord found no
                ' record for the working date, and 2 when it found one. The working date is passed
                ' as both date arguments.
                oAccount.SaveInterestDetails(IIf(blnAccount = False, 1, 2), 2, Nothing, dtWorkingDate, dtWorkingDate)
                'rababe yojana ends...2020-04-23

                strSQL = "Update accounts set authorised =0 where acno =" & oAccount.AcNo
                ' The account is marked unauthorised before any schedule work. This stays in place
                ' even if the schedule check below fails.
                dLoanDetails.executeQueryNew(strSQL, True)
                ' The principal due by the working date comes from the existing schedule. It is
                ' stored as RecPrinciple and later passed to both isValidLoanRepSchd and
                ' GenerateNewSchd as dActualPrincipal.
                dActualPrincipal = oAccount.LoanDetails.GetDuePrincipleFromSch(oAccount.AcNo, dtWorkingDate)
                oAccount.LoanDetails.RecPrinciple = dActualPrincipal
                ' The old total and old instalment amount are captured before the recalculation,
                ' so the comparisons below can tell whether either changed. With 60 instalments of
                ' which 24 are paid, nRemainingInst is 36 and intUpto stays 60.
                intUpto = oAccount.LoanDetails.NumberOfInst
                dOldInstAmt = oAccount.LoanDetails.InstalmentAmount
                nRemainingInst = oAccount.LoanDetails.NumberOfInst - oAccount.LoanDetails.PaidInstalment

                ' LoanDetails is saved in mode 2 with the new RecPrinciple before the schedule
                ' check reads the account again.
                oAccount.LoanDetails.InsertUpdateRecord(2)
                ' The check receives the remaining instalment count, the due principal and the new
                ' rate as a decimal. The comparisons below then read dAmount and lReducedNoOfInst
                ' after this call.
                If Not (oAccount.isValidLoanRepSchd(oAccount.AcNo, nRemainingInst, dPrinciple, 1, dAmount, lReducedNoOfInst, dInterest, True, oAccount.LoanDetails.InstallmentType, True, dActualPrincipal, GetDecimalValue(rate))) Then GoTo err_handle
                ' Any error raised while writing change history is caught and dropped here, so the
                ' schedule is still rebuilt for this account.
                Try
                    ' A batch number is taken only when at least one of the two values changed,
                    ' and both history entries for the account share it.
                    If (intUpto <> lReducedNoOfInst OrElse dOldInstAmt <> dAmount) Then
                        objRunNumber = New bRunningNumbers
                        iBatchID = objRunNumber.NextNumber(9)
                    End If
                    If (intUpto <> lReducedNoOfInst) Then
                        ' The entry records the old and new instalment counts as values and as
                        ' readable text, keyed by the account number and dated with the working
                        ' date.
                        dataChange.AddChanges(oAccount.BranchCode, iBatchID, "loandetails", "numberofinst", intUpto, "Old number of installment:" & intUpto, (lReducedNoOfInst), "New Number of Installment :" & (lReducedNoOfInst), oAccount.AcNo, , dtWorkingDate, intOperatorId, , , , , oAccount.AcNo)
                    End If
                    If (dOldInstAmt <> dAmount) Then
                        ' This entry pairs the old and new instalment amounts in the same batch as
                        ' the count change, if there is one.
                        dataChange.AddChanges(oAccount.BranchCode, iBatchID, "loandetails", "instalmentamount", dOldInstAmt, "Old installment Amount:" & dOldInstAmt, (dAmount), "New Installment Amount:" & (dAmount), oAccount.AcNo, , dtWorkingDate, intOperatorId, , , , , oAccount.AcNo)
                    End If
                Catch exp As Exception

                End Try
                ' Schedule history rows for the account are deleted before SaveLoanRepaySchHistory
                ' runs, so that call starts with no history rows for this account.
                dLoanDetails.executeQueryNew("Delete from LoanRepaySchHistory where acno =" & oAccount.AcNo, True)

                dWrittenOff = New dTrnWrittenOff
                dWrittenOff.SaveLoanRepaySchHistory(oAccount.AcNo)
                With oAccount.LoanDetails
                    ' Regeneration starts at the instalment after the last due one: 24 due gives
                    ' serial 25, and none due gives serial 1. The due principal computed above is
                    ' passed in as the last argument.
                    .GenerateNewSchd(.Acno, IIf(.DueInstalment = 0, 1, .DueInstalment + 1), intOperatorId, True, , , True, dActualPrincipal)
                End With
            Next
            ChangeRateforFixedFloat = True
        Catch exp As Exception
            ' Any exception, including one from a later row after earlier rows were already saved,
            ' reaches the caller wrapped with this method's name instead of producing False.
            Throw LANVOVEXError(exp, "ChangeRateforFixedFloat", "")
        End Try
' The GoTo from the schedule check lands here, so the function ends with its default False result.
Err_handle:
    End Function

    ''' <summary>
    ''' Keeps the current instalment amount and derives how many instalments the new annual rate
    ''' pRate needs for the principal not yet due. It then grows or trims the schedule, re-splits
    ''' each later row into principal and interest and saves the loan totals. It returns False when
    ''' the loan is not found or a row insert fails, and otherwise returns the result of
    ''' UpdateLoanInfo.
    ''' </summary>
    Public Function GenerateNewSchd(ByVal pAcno As Double, ByVal pOpr As Long, ByVal pRate As Decimal) As Boolean
        Dim i As Long
        Dim bResult As DataTable
        Dim oLoanRepaySchedule As bLoanRepaymentsSchedule
        Dim rsLoanDetails As dLoanDetails
        Dim objAccount As bLoanDetails
        Dim dDuePrinciple As Decimal, dRemPrinciple As Decimal, lNumberofinst As Integer
        Dim dtIntPayDate As Object
        Dim drData As DataRow
        Dim dPrevBalPrinciple As Decimal
        Try
            oLoanRepaySchedule = New bLoanRepaymentsSchedule
            objAccount = New bLoanDetails
            ' When the loan record is missing the function leaves at once with False. Otherwise
            ' the result is set to True early, so later failures can clear it.
            If Not (objAccount.GetRecord(pAcno)) Then
                Exit Function
            Else
                GenerateNewSchd = True
            End If
            dDuePrinciple = objAccount.DuePrinciple
            ' The principal still to schedule is the total less what is already due: 150000 with
            ' 50000 due leaves 100000.
            dRemPrinciple = objAccount.Principle - dDuePrinciple
            ' The annual percentage becomes a monthly rate, so 12 gives 0.01. The instalment is
            ' negative and the balance positive, following the usual sign rule for payments and
            ' present value. With 100000 at 3321.43 the result is close to 36. Assigning the
            ' Double to an Integer rounds to the nearest whole number, so 35.6 becomes 36.
            lNumberofinst = NPer(Val(pRate) / 1200, -Val(objAccount.InstalmentAmount), Val(dRemPrinciple))
            ' The new total is the due instalments plus the computed count. With 60 instalments,
            ' 24 due and 40 computed, the total is 64, so serials 61 to 64 are added. With 30
            ' computed the total is 54, which is below 60, so rows from serial 55 on are removed.
            ' When the total equals the old count, the loop runs zero times.
            If lNumberofinst + objAccount.DueInstalment >= objAccount.NumberOfInst Then
                For i = objAccount.NumberOfInst + 1 To lNumberofinst + objAccount.DueInstalment
                    ' One schedule object is reused for every new serial, and all its fields are
                    ' set again on each pass before the insert.
                    With oLoanRepaySchedule
                        .Acno = objAccount.Acno
                        .BranchCode = objAccount.BranchCode
                        .SerialNo = i
                        .InstalmentType = objAccount.InstallmentType
                        ' A frequency that is a multiple of 30 is treated as whole months,
                        ' otherwise as days. Frequency 30 at serial 5 gives 4 months after the
                        ' first date, frequency 90 gives 12 months, and frequency 15 gives 60
                        ' days.
                        If objAccount.InstFrequency Mod 30 = 0 Then
                            .InstalmentDate = DateAdd("m", (objAccount.InstFrequency * (i - 1)) \ 30, objAccount.FirstInstDate)
                        Else
                            .InstalmentDate = DateAdd("d", (objAccount.InstFrequency * (i - 1)), objAccount.FirstInstDate)
                        End If
                        dtIntPayDate = .InstalmentDate
                        .Amount = objAccount.InstalmentAmount
                        .Operator_Renamed = pOpr
                        .Status = 0
                        .RepaySchdNo = 1
                        .PaymentDate = Nothing
                        .CreditAmount = 0
                        ' New rows start with a zero balance, which makes the pass below fill them
                        ' in from the previous row.
                        .BalancePrincipal = 0
                        .ActiveIndicator = 0
                        ' A failed insert clears the result but the loop goes on, and the pass
                        ' below is then skipped.
                        If Not (.InsertUpdateRecord(1)) Then GenerateNewSchd = False
                    End With
                Next i
            Else
                ' DeleteExistingSchd receives the first serial past the new total, for example 24
                ' + 30 + 1 = 55.
                oLoanRepaySchedule.DeleteExistingSchd(objAccount.Acno, objAccount.DueInstalment + lNumberofinst + 1)
            End If
            ' This runs only when the loan was found and every insert succeeded.
            If GenerateNewSchd = True Then
                ' This is the new total number of instalments, saved by UpdateLoanInfo after
                ' the pass below.
                objAccount.NumberOfInst = lNumberofinst + objAccount.DueInstalment
                bResult = New DataTable
                ' The balance carry below moves from row to row in the order GetList returns them.
                bResult = oLoanRepaySchedule.GetList(objAccount.Acno)

                ' Below code for updating oLoanRepaySchedule.PrincipleBreakUp
                For Each drData In bResult.Rows
                    ' Only rows after the due instalments are rewritten. Earlier rows still pass
                    ' their balance on through dPrevBalPrinciple.
                    If drData!SerialNo > objAccount.DueInstalment Then
                        ' The row is reloaded into the schedule object so that its own Amount and
                        ' SerialNo drive the split.
                        If oLoanRepaySchedule.GetRecord(drData!Acno, drData!SerialNo) Then
                            ' A zero balance is filled from the previous row plus one instalment:
                            ' a previous balance of 20000 and an instalment of 3321.43 give
                            ' 23321.43. The value is written back to drData so the next row
                            ' carries it on.
                            If oLoanRepaySchedule.BalancePrincipal = 0 Then oLoanRepaySchedule.BalancePrincipal = dPrevBalPrinciple + objAccount.InstalmentAmount
                            drData!BalancePrincipal = oLoanRepaySchedule.BalancePrincipal
                            ' PPmt gives the principal part of payment SerialNo - DueInstalment
                            ' when dRemPrinciple is repaid over lNumberofinst periods. It raises
                            ' an error when that position is outside 1 to lNumberofinst. Int drops the
                            ' fraction and interest absorbs it. At 12, serial 1 of 36 on
                            ' 100000 has principal 2321.43, which becomes 2321, so an amount
                            ' of 3321.43 leaves 1000.43 as interest.
                            oLoanRepaySchedule.PrincipleBreakUp = Int(PPmt((pRate / 1200), oLoanRepaySchedule.SerialNo - objAccount.DueInstalment, lNumberofinst, -dRemPrinciple))
                            ' Interest is whatever remains of the row's own amount, so new rows
                            ' take the account's instalment amount as their total.
                            oLoanRepaySchedule.interest = oLoanRepaySchedule.Amount - oLoanRepaySchedule.PrincipleBreakUp
                            oLoanRepaySchedule.InsertUpdateRecord(2)
                        End If
                    End If
                    ' This is updated for every row, including due ones, so the first rewritten
                    ' row continues from the last due row's balance.
                    dPrevBalPrinciple = drData!BalancePrincipal
                Next
                rsLoanDetails = New dLoanDetails
                ' The final result is whatever UpdateLoanInfo returns, and it saves the new total
                ' instalment count set above.
                GenerateNewSchd = rsLoanDetails.UpdateLoanInfo(pAcno, objAccount.InstalmentAmount, objAccount.NumberOfInst, objAccount.PaidInstalment, objAccount.DueInstalment, objAccount.NextInstDate)
            End If
            oLoanRepaySchedule = Nothing
            rsLoanDetails = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GenerateNewSchd", "")
        End Try
    End Function


    ''' <summary>
    ''' Code is the pattern key used by GetRecord and by the change-history entries. FillRs stores a
    ''' zero code as DBNull.
    ''' </summary>
    Public Property Code() As Int32
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Int32)
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Month maps to the month column and is one of the fields RecordChanges compares.
    ''' </summary>
    Public Property Month() As Int32
        Get
            Month = mvarMonth
        End Get
        Set(ByVal Value As Int32)
            mvarMonth = Value
        End Set
    End Property
    ''' <summary>
    ''' UptoMonth1 to UptoMonth10 pair with UptoRate1 to UptoRate10 and map to the Upto1..Upto10 and
    ''' Rate1..Rate10 columns. ChangeRateforFixedFloat reads those columns from its own list rows,
    ''' not from these properties.
    ''' </summary>
    Public Property UptoMonth1() As Int32
        Get
            UptoMonth1 = mvarUptoMonth1
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth1 = Value
        End Set
    End Property
    Public Property UptoRate1() As Decimal
        Get
            UptoRate1 = mvarUptoRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate1 = Value
        End Set
    End Property
    Public Property UptoMonth2() As Int32
        Get
            UptoMonth2 = mvarUptoMonth2
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth2 = Value
        End Set
    End Property
    Public Property UptoRate2() As Decimal
        Get
            UptoRate2 = mvarUptoRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate2 = Value
        End Set
    End Property
    Public Property UptoMonth3() As Int32
        Get
            UptoMonth3 = mvarUptoMonth3
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth3 = Value
        End Set
    End Property
    Public Property UptoRate3() As Decimal
        Get
            UptoRate3 = mvarUptoRate3
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate3 = Value
        End Set
    End Property
    Public Property UptoMonth4() As Int32
        Get
            UptoMonth4 = mvarUptoMonth4
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth4 = Value
        End Set
    End Property
    Public Property UptoRate4() As Decimal
        Get
            UptoRate4 = mvarUptoRate4
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate4 = Value
        End Set
    End Property
    Public Property UptoMonth5() As Int32
        Get
            UptoMonth5 = mvarUptoMonth5
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth5 = Value
        End Set
    End Property
    Public Property UptoRate5() As Decimal
        Get
            UptoRate5 = mvarUptoRate5
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate5 = Value
        End Set
    End Property
    Public Property UptoMonth6() As Int32
        Get
            UptoMonth6 = mvarUptoMonth6
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth6 = Value
        End Set
    End Property
    Public Property UptoRate6() As Decimal
        Get
            UptoRate6 = mvarUptoRate6
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate6 = Value
        End Set
    End Property
    Public Property UptoMonth7() As Int32
        Get
            UptoMonth7 = mvarUptoMonth7
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth7 = Value
        End Set
    End Property
    Public Property UptoRate7() As Decimal
        Get
            UptoRate7 = mvarUptoRate7
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate7 = Value
        End Set
    End Property
    Public Property UptoMonth8() As Int32
        Get
            UptoMonth8 = mvarUptoMonth8
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth8 = Value
        End Set
    End Property
    Public Property UptoRate8() As Decimal
        Get
            UptoRate8 = mvarUptoRate8
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate8 = Value
        End Set
    End Property
    Public Property UptoMonth9() As Int32
        Get
            UptoMonth9 = mvarUptoMonth9
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth9 = Value
        End Set
    End Property
    Public Property UptoRate9() As Decimal
        Get
            UptoRate9 = mvarUptoRate9
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate9 = Value
        End Set
    End Property
    Public Property UptoMonth10() As Int32
        Get
            UptoMonth10 = mvarUptoMonth10
        End Get
        Set(ByVal Value As Int32)
            mvarUptoMonth10 = Value
        End Set
    End Property
    Public Property UptoRate10() As Decimal
        Get
            UptoRate10 = mvarUptoRate10
        End Get
        Set(ByVal Value As Decimal)
            mvarUptoRate10 = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 or an empty string. With
    ''' Option Strict Off, each Object value is converted to the property's type at run time.
    ''' </summary>
    Private Sub FillProperties()
        If Not (rsMain Is Nothing) Then
            With rsMain.Rows(0)
                Try
                    ' IIf evaluates both branches, but the DBNull branch is never chosen for
                    ' assignment, so only real values are converted.
                    Code = VB.IIf(IsDBNull(!Code), 0, !Code)
                    Description = VB.IIf(IsDBNull(!Description), "", !Description)
                    Month = VB.IIf(IsDBNull(!month), 0, !month)
                    UptoMonth1 = VB.IIf(IsDBNull(!Upto1), 0, !Upto1)
                    UptoRate1 = VB.IIf(IsDBNull(!Rate1), 0, !Rate1)
                    UptoMonth2 = VB.IIf(IsDBNull(!Upto2), 0, !Upto2)
                    UptoRate2 = VB.IIf(IsDBNull(!Rate2), 0, !Rate2)
                    UptoMonth3 = VB.IIf(IsDBNull(!Upto3), 0, !Upto3)
                    UptoRate3 = VB.IIf(IsDBNull(!Rate3), 0, !Rate3)
                    UptoMonth4 = VB.IIf(IsDBNull(!Upto4), 0, !Upto4)
                    UptoRate4 = VB.IIf(IsDBNull(!Rate4), 0, !Rate4)
                    UptoMonth5 = VB.IIf(IsDBNull(!Upto5), 0, !Upto5)
                    UptoRate5 = VB.IIf(IsDBNull(!Rate5), 0, !Rate5)
                    UptoMonth6 = VB.IIf(IsDBNull(!Upto6), 0, !Upto6)
                    UptoRate6 = VB.IIf(IsDBNull(!Rate6), 0, !Rate6)
                    UptoMonth7 = VB.IIf(IsDBNull(!Upto7), 0, !Upto7)
                    UptoRate7 = VB.IIf(IsDBNull(!Rate7), 0, !Rate7)
                    UptoMonth8 = VB.IIf(IsDBNull(!Upto8), 0, !Upto8)
                    UptoRate8 = VB.IIf(IsDBNull(!Rate8), 0, !Rate8)
                    UptoMonth9 = VB.IIf(IsDBNull(!Upto9), 0, !Upto9)
                    UptoRate9 = VB.IIf(IsDBNull(!Rate9), 0, !Rate9)
                    UptoMonth10 = VB.IIf(IsDBNull(!Upto10), 0, !Upto10)
                    UptoRate10 = VB.IIf(IsDBNull(!Rate10), 0, !Rate10)

                Catch exp As Exception
                    Throw LANVOVEXError(exp, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Does the reverse of FillProperties on row 0, storing 0 and empty strings as DBNull. A rate
    ''' saved as 0 therefore goes to the database as NULL and reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain.Rows(0)
                !Code = VB.IIf(Code = 0, System.DBNull.Value, Code)
                !Description = VB.IIf(Description = "", System.DBNull.Value, Description)
                !month = VB.IIf(Month = 0, System.DBNull.Value, Month)
                !Upto1 = VB.IIf(UptoMonth1 = 0, System.DBNull.Value, UptoMonth1)
                !Rate1 = VB.IIf(UptoRate1 = 0, System.DBNull.Value, UptoRate1)
                !Upto2 = VB.IIf(UptoMonth2 = 0, System.DBNull.Value, UptoMonth2)
                !Rate2 = VB.IIf(UptoRate2 = 0, System.DBNull.Value, UptoRate2)
                !Upto3 = VB.IIf(UptoMonth3 = 0, System.DBNull.Value, UptoMonth3)
                !Rate3 = VB.IIf(UptoRate3 = 0, System.DBNull.Value, UptoRate3)
                !Upto4 = VB.IIf(UptoMonth4 = 0, System.DBNull.Value, UptoMonth4)
                !Rate4 = VB.IIf(UptoRate4 = 0, System.DBNull.Value, UptoRate4)
                !Upto5 = VB.IIf(UptoMonth5 = 0, System.DBNull.Value, UptoMonth5)
                !Rate5 = VB.IIf(UptoRate5 = 0, System.DBNull.Value, UptoRate5)
                !Upto6 = VB.IIf(UptoMonth6 = 0, System.DBNull.Value, UptoMonth6)
                !Rate6 = VB.IIf(UptoRate6 = 0, System.DBNull.Value, UptoRate6)
                !Upto7 = VB.IIf(UptoMonth7 = 0, System.DBNull.Value, UptoMonth7)
                !Rate7 = VB.IIf(UptoRate7 = 0, System.DBNull.Value, UptoRate7)
                !Upto8 = VB.IIf(UptoMonth8 = 0, System.DBNull.Value, UptoMonth8)
                !Rate8 = VB.IIf(UptoRate8 = 0, System.DBNull.Value, UptoRate8)
                !Upto9 = VB.IIf(UptoMonth9 = 0, System.DBNull.Value, UptoMonth9)
                !Rate9 = VB.IIf(UptoRate9 = 0, System.DBNull.Value, UptoRate9)
                !Upto10 = VB.IIf(UptoMonth10 = 0, System.DBNull.Value, UptoMonth10)
                !Rate10 = VB.IIf(UptoRate10 = 0, System.DBNull.Value, UptoRate10)

            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads one pattern by code into rsMain and fills the properties. When there is no row it sets
    ''' ErrorStr and returns False, leaving the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Int32) As Boolean
        Try
            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For an update, GetRecord must have loaded rsMain first, because RecordChanges compares that
    ''' stored row with the current properties before FillRs overwrites it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' GetRecord(0) reloads rsMain from the data layer so that the appended row has the
                ' table's columns. FillRs writes Rows(0), so the new row is the one saved only
                ' when no pattern has code 0. If one did, its values would also replace the
                ' caller's properties.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                ' This must run before FillRs, while row 0 still holds the old values.
                RecordChanges()
            End If
            FillRs()
            ' The whole of rsMain is handed to the data layer for saving.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' After a successful save the properties are refreshed from rsMain.
            If InsertUpdateRecord Then FillProperties()
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' An insert writes one history entry keyed by Code, stamped with CorrectedOpr and
                ' CorrectedNode, under the fixed value 9999.
                ADDChangeHistory(9999, "LoanRatePatternFixedFloat", "Code", IIf(mvarCode = 0, System.DBNull.Value, mvarCode), "New Code " & IIf(Code = 0, System.DBNull.Value, Code), Code, , CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Code)
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' This and GetLoanFixedRateList pass the data layer's table straight through and only wrap
    ''' errors with the method name.
    ''' </summary>
    Public Function GetList() As DataTable
        Try
            GetList = objData.GetList()
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetLoanFixedRateList() As DataTable
        Try
            GetLoanFixedRateList = objData.GetLoanFixedRateList()
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLoanFixedRateList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry for each of the 22 compared fields (Description, Month,
    ''' Upto1..Upto10 and Rate1..Rate10) whose stored value differs from the current property. All
    ''' of the entries share one batch number. Code itself is not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Dim WorkingDate As Object
        Dim mDataChange As bChangeHistory : Dim CorrectionGLs As DataTable

        Try
            ' Every entry in this call is dated with the working date fetched for 9999.
            WorkingDate = FetchWorkingDate(9999)
            ' A batch number is taken on every call, even when no field turns out to differ.
            iBatchID = New bRunningNumbers().NextNumber(9)
            CorrectionGLs = rsMain
            mDataChange = New bChangeHistory

            ' Both sides are trimmed, and Description & "" turns Nothing into an empty string. As
            ' a result, " Abc " against "Abc" writes no entry.
            If rsMain.Rows(0).Item("Description").ToString().Trim() <> (Description & "").Trim() Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "Description", rsMain.Rows(0).Item("Description").ToString().Trim(), "Old Description : " & rsMain.Rows(0)!Description.ToString().Trim(), (Description & "").Trim(), "New Description: " & (Description & "").Trim(), Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            ' The numeric columns are compared as integers, and the rate columns below as
            ' decimals.
            If (GetIntegerValue(rsMain.Rows(0)!Month) <> Month) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "Month", GetIntegerValue(rsMain.Rows(0)!Month), "Old Month : " & GetIntegerValue(rsMain.Rows(0)!Month), Month, "New Month: " & Month, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto1) <> UptoMonth1) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "Upto1", GetIntegerValue(rsMain.Rows(0)!upto1), "Old Month1 : " & GetIntegerValue(rsMain.Rows(0)!upto1), UptoMonth1, "New Month1: " & UptoMonth1, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate1) <> UptoRate1) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "Rate1", GetDecimalValue(rsMain.Rows(0)!rate1), "Old Rate1 : " & GetDecimalValue(rsMain.Rows(0)!rate1), UptoRate1, "New Rate1: " & UptoRate1, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto2) <> UptoMonth2) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto2", GetIntegerValue(rsMain.Rows(0)!upto2), "Old month2 : " & GetIntegerValue(rsMain.Rows(0)!upto2), UptoMonth2, "New month2: " & UptoMonth2, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate2) <> UptoRate2) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate2", GetDecimalValue(rsMain.Rows(0)!rate2), "Old rate2 : " & GetDecimalValue(rsMain.Rows(0)!rate2), UptoRate2, "New rate2: " & UptoRate2, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto3) <> UptoMonth3) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto3", GetIntegerValue(rsMain.Rows(0)!upto3), "Old month3 : " & GetIntegerValue(rsMain.Rows(0)!upto3), UptoMonth3, "New month3: " & UptoMonth3, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate3) <> UptoRate3) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate3", GetDecimalValue(rsMain.Rows(0)!rate3), "Old rate3 : " & GetDecimalValue(rsMain.Rows(0)!rate3), UptoRate3, "New rate3: " & UptoRate3, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto4) <> UptoMonth4) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto4", GetIntegerValue(rsMain.Rows(0)!upto4), "Old month4 : " & GetIntegerValue(rsMain.Rows(0)!upto4), UptoMonth4, "New month4: " & UptoMonth4, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate4) <> UptoRate4) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate4", GetDecimalValue(rsMain.Rows(0)!rate4), "Old rate4 : " & GetDecimalValue(rsMain.Rows(0)!rate4), UptoRate4, "New rate4: " & UptoRate4, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto5) <> UptoMonth5) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto5", GetIntegerValue(rsMain.Rows(0)!upto5), "Old month5 : " & GetIntegerValue(rsMain.Rows(0)!upto5), UptoMonth5, "New month5: " & UptoMonth5, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate5) <> UptoRate5) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate5", GetDecimalValue(rsMain.Rows(0)!rate5), "Old rate5 : " & GetDecimalValue(rsMain.Rows(0)!rate5), UptoRate5, "New rate5: " & UptoRate5, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto6) <> UptoMonth6) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto6", GetIntegerValue(rsMain.Rows(0)!upto6), "Old month6 : " & GetIntegerValue(rsMain.Rows(0)!upto6), UptoMonth6, "New month6: " & UptoMonth6, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate6) <> UptoRate6) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate6", GetDecimalValue(rsMain.Rows(0)!rate6), "Old rate6 : " & GetDecimalValue(rsMain.Rows(0)!rate6), UptoRate6, "New rate6: " & UptoRate6, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto7) <> UptoMonth7) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto7", GetIntegerValue(rsMain.Rows(0)!upto7), "Old month7 : " & GetIntegerValue(rsMain.Rows(0)!upto7), UptoMonth7, "New month7: " & UptoMonth7, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate7) <> UptoRate7) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate7", GetDecimalValue(rsMain.Rows(0)!rate7), "Old rate7 : " & GetDecimalValue(rsMain.Rows(0)!rate7), UptoRate7, "New rate7: " & UptoRate7, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto8) <> UptoMonth8) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto8", GetIntegerValue(rsMain.Rows(0)!upto8), "Old month8 : " & GetIntegerValue(rsMain.Rows(0)!upto8), UptoMonth8, "New month8: " & UptoMonth8, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate8) <> UptoRate8) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate8", GetDecimalValue(rsMain.Rows(0)!rate8), "Old rate8 : " & GetDecimalValue(rsMain.Rows(0)!rate8), UptoRate8, "New rate8: " & UptoRate8, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto9) <> UptoMonth9) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto9", GetIntegerValue(rsMain.Rows(0)!upto9), "Old month9 : " & GetIntegerValue(rsMain.Rows(0)!upto9), UptoMonth9, "New month9: " & UptoMonth9, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate9) <> UptoRate9) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate9", GetDecimalValue(rsMain.Rows(0)!rate9), "Old rate9 : " & GetDecimalValue(rsMain.Rows(0)!rate9), UptoRate9, "New rate9: " & UptoRate9, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetIntegerValue(rsMain.Rows(0)!upto10) <> UptoMonth10) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "upto10", GetIntegerValue(rsMain.Rows(0)!upto10), "Old month10 : " & GetIntegerValue(rsMain.Rows(0)!upto10), UptoMonth10, "New month10: " & UptoMonth10, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            If (GetDecimalValue(rsMain.Rows(0)!rate10) <> UptoRate10) Then
                bDataChanged = True
                mDataChange.AddChanges(9999, iBatchID, "LoanRatePatternFixedFloat", "rate10", GetDecimalValue(rsMain.Rows(0)!rate10), "Old rate10 : " & GetDecimalValue(rsMain.Rows(0)!rate10), UptoRate10, "New rate10: " & UptoRate10, Code, , WorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, , Code)
            End If
            CorrectionGLs = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
