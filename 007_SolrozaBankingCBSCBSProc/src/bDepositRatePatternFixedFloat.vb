' Keeps one rate-pattern record (a code, a description, a month value and ten pairs of month
' offsets and rates), loads and saves it through the dDepositRatePatternFixedFloat data object,
' and also runs the working-date rate change for the loan accounts that object lists. GetRecord
' fills rsMain and copies its first row into the properties. InsertUpdateRecord writes the
' properties back through FillRs; for an update it first logs each differing field through
' RecordChanges, so GetRecord must have loaded the same code on this instance beforehand.
' ChangeRateforFixedFloat picks a rate per listed loan, saves it, records any change in instalment
' count or amount, and has the loan rebuild its repayment schedule. GenerateNewSchd separately
' recomputes one loan's instalment count and principal split at a given annual rate.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' One instance holds one pattern record at a time: rsMain and the mvar fields are per-instance
''' state shared by GetRecord, FillProperties, FillRs, RecordChanges and InsertUpdateRecord, so a
''' load, edit and save must all go through the same instance.
''' </summary>
Public Class bDepositRatePatternFixedFloat : Inherits BusinessCommon

    ''' <summary>
    ''' Table loaded by GetRecord, or started empty by InsertUpdateRecord; only Rows(0) is ever read
    ''' or written, and on update it still holds the stored values that RecordChanges compares
    ''' against.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set to "Record not found" by GetRecord when nothing is loaded and never cleared on success,
    ''' so it can still hold a message from an earlier call, including the GetRecord(0) made during
    ''' an insert.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Data-layer object behind every load, list and save in this class, reached through the
    ''' objData property.
    ''' </summary>
    Private __objData As New dDepositRatePatternFixedFloat
    ''' <summary>
    ''' Key of the loaded pattern; it is passed as the record key in every change-history entry this
    ''' class writes.
    ''' </summary>
    Private mvarCode As Integer    'local copy
    Private mvarDescription As String    'local copy
    ''' <summary>
    ''' Maps to the column "month"; FillRs stores 0 as DBNull and FillProperties reads DBNull back
    ''' as 0.
    ''' </summary>
    Private mvarMonth As Integer    'local copy
    ''' <summary>
    ''' Ten slots follow, each pairing UptoMonthN (column UptoN) with UptoRateN (column RateN); a
    ''' zero in either is stored as DBNull, and ChangeRateforFixedFloat skips a slot whose UptoN is
    ''' not above zero.
    ''' </summary>
    Private mvarUptoMonth1 As Integer    'local copy
    Private mvarUptoRate1 As Decimal    'local copy
    Private mvarUptoMonth2 As Integer    'local copy
    Private mvarUptoRate2 As Decimal    'local copy
    Private mvarUptoMonth3 As Integer    'local copy
    Private mvarUptoRate3 As Decimal    'local copy
    Private mvarUptoMonth4 As Integer    'local copy
    Private mvarUptoRate4 As Decimal    'local copy
    Private mvarUptoMonth5 As Integer    'local copy
    Private mvarUptoRate5 As Decimal    'local copy
    Private mvarUptoMonth6 As Integer    'local copy
    Private mvarUptoRate6 As Decimal    'local copy
    Private mvarUptoMonth7 As Integer    'local copy
    Private mvarUptoRate7 As Decimal    'local copy
    Private mvarUptoMonth8 As Integer    'local copy
    Private mvarUptoRate8 As Decimal    'local copy
    Private mvarUptoMonth9 As Integer    'local copy
    Private mvarUptoRate9 As Decimal    'local copy
    Private mvarUptoMonth10 As Integer    'local copy
    Private mvarUptoRate10 As Decimal    'local copy

    ''' <summary>
    ''' Passed to LANVOVEXError by the record methods so raised errors carry this class's full name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bDepositRatePatternFixedFloat"

    ''' <summary>
    ''' Drawn once per RecordChanges call and shared by all the entries that call writes, so one
    ''' edit's field changes form a single batch.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set True by RecordChanges whenever a field differs; nothing in this class sets it back to
    ''' False.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' The caller sets CorrectedOpr and CorrectedNode before InsertUpdateRecord; both are passed
    ''' into every change-history entry the record methods write.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Walks the rows getListforRateChange returns for dtWorkingDate and, for each valid loan
    ''' account whose rate slot falls due that day, saves the new rate, re-derives the schedule
    ''' values through isValidLoanRepSchd, logs any change and regenerates the schedule. It returns
    ''' True once every row is handled, including when the list is empty. It returns False at the
    ''' first account whose schedule check fails; accounts handled before that keep their saved
    ''' changes.
    ''' </summary>
    Public Function ChangeRateforFixedFloat(ByVal dtWorkingDate As Date, ByVal intOperatorId As Integer) As Boolean
        Dim IsValidTypeAcc As Boolean
        Dim RateOfInterest As Decimal
        Dim vNextBatchNumber As Long
        Dim i As Integer
        Dim objAccounts As bAccounts
        Dim objDRPFF As dDepositRatePatternFixedFloat
        Dim objChange As New bChangeHistory
        Dim objLn As New dLoanDetails
        Dim rsRingProcedures As DataTable
        Dim objRN As bRunningNumbers
        Dim npNewPrincipal As Decimal
        Dim npNewInstallment As Decimal
        Dim npTotODInterest As Decimal
        Dim npPrincipalInstallment As Decimal
        Dim intNumberOfInst As Integer
        Dim intRemainingInst As Integer
        Dim objTrnWrittenOff As dTrnWrittenOff
        Dim nlOpeningPrincipal As Integer
        Dim lAcno As Long
        Dim pPrincipal As Decimal

        Try
            objDRPFF = New dDepositRatePatternFixedFloat
            rsRingProcedures = objDRPFF.getListforRateChange(dtWorkingDate)

            ' Each row gets a fresh bAccounts, so no account state carries from one row to the
            ' next.
            For intcount As Integer = 0 To rsRingProcedures.Rows.Count - 1
                lAcno = GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Acno"))
                objAccounts = New bAccounts
                objAccounts.NewAccountInitialise()
                ' Slots are tried in order 1 to 10, and the first whose UptoN is positive and
                ' whose first instalment date plus UptoN months equals the working date supplies
                ' the rate. Example: with Upto1 = 12 and Upto2 = 24, a run on the day 24 months
                ' after the first instalment fails the first test and takes Rate2.
                If GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto1")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto1")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate1")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto2")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto2")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate2")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto3")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto3")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate3")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto4")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto4")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate4")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto5")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto5")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate5")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto6")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto6")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate6")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto7")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto7")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate7")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto8")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto8")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate8")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto9")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto9")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate9")))
                ElseIf GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto10")) > 0 AndAlso DateAdd(DateInterval.Month, GetDoubleValue(rsRingProcedures.Rows(intcount).Item("upto10")), rsRingProcedures.Rows(intcount).Item("firstinstdate")) = dtWorkingDate Then
                    RateOfInterest = GetDecimalValue(GetDoubleValue(rsRingProcedures.Rows(intcount).Item("Rate10")))
                End If
                ' The 2 passed here is also the second argument of SaveInterestDetails below; only
                ' accounts that load and report IsValidAccount are changed.
                If objAccounts.GetInterestDetailsRecord(2, i, lAcno, Nothing) Then
                    If objAccounts.IsValidAccount Then
                        ' The result decides the save mode below: False means no interest-rate
                        ' record was found for this loan on the working date, so one is added, and
                        ' True means the found one is modified.
                        IsValidTypeAcc = objAccounts.InterestRates.GetRecord(lAcno, TypeOfAccount.LoanAccount, dtWorkingDate)
                        objAccounts.LastCorrectionOpr = intOperatorId
                        With objAccounts.InterestRates
                            ' The chosen rate is written into the first amount and rate fields of
                            ' InterestRates, which SaveInterestDetails then stores with the
                            ' working date as both dates.
                            .Amount1 = GetDecimalValue(999999999.0#)
                            .Rate1 = GetDecimalValue(RateOfInterest)
                        End With
                        Call objAccounts.SaveInterestDetails(IIf(IsValidTypeAcc = False, AcAddEditEnum.Add, AcAddEditEnum.Modify), 2, Nothing, dtWorkingDate, dtWorkingDate)
                        ' Clears the authorised flag on the account row straight away, before any
                        ' schedule work. The statement is built by appending AcNo to the text, and
                        ' the 180 is passed on to executeQueryNew.
                        Call objLn.executeQueryNew("Update accounts set authorised =0 where acno =" & objAccounts.AcNo, True, 180)
                        ' Principal due per the current schedule on the working date; it is kept
                        ' as RecPrinciple and passed on to both isValidLoanRepSchd and
                        ' GenerateNewSchd.
                        pPrincipal = objAccounts.LoanDetails.GetDuePrincipleFromSch(objAccounts.AcNo, dtWorkingDate)
                        objAccounts.LoanDetails.RecPrinciple = pPrincipal
                        ' Saves the instalment count and amount before recalculation so they can
                        ' be compared with the new values below.
                        nlOpeningPrincipal = objAccounts.LoanDetails.NumberOfInst
                        npPrincipalInstallment = objAccounts.LoanDetails.InstalmentAmount
                        ' Instalments not yet paid, e.g. NumberOfInst 24 and PaidInstalment 10
                        ' give 14; this is the count handed to the schedule check.
                        intRemainingInst = objAccounts.LoanDetails.NumberOfInst - objAccounts.LoanDetails.PaidInstalment
                        ' Saves RecPrinciple to the loan details before the schedule check runs.
                        objAccounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                        ' The new rate and the remaining count go in, and npNewInstallment and
                        ' intNumberOfInst are read afterwards for the comparisons. A False result
                        ' ends the whole run rather than skipping this account.
                        If objAccounts.isValidLoanRepSchd(objAccounts.AcNo, intRemainingInst, npTotODInterest, 1, npNewInstallment, intNumberOfInst, npNewPrincipal, True, objAccounts.LoanDetails.InstallmentType, True, pPrincipal, GetDecimalValue(RateOfInterest)) Then
                            Try
                                ' A batch number is drawn only when at least one value changed,
                                ' and both history entries share it. Example: a count of 14 that
                                ' stays 14 while the amount moves from 5000 to 5200 gives one
                                ' batch with a single instalmentamount entry.
                                If nlOpeningPrincipal <> intNumberOfInst OrElse npPrincipalInstallment <> npNewInstallment Then
                                    objRN = New bRunningNumbers
                                    vNextBatchNumber = objRN.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                                End If
                                If nlOpeningPrincipal <> intNumberOfInst Then
                                    objChange.AddChanges(objAccounts.BranchCode, vNextBatchNumber, "loandetails", "numberofinst", nlOpeningPrincipal, "Old number of installment:" & nlOpeningPrincipal, CStr(intNumberOfInst), "New Number of Installment :" & intNumberOfInst, objAccounts.AcNo, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccounts.AcNo, 0, Nothing, Nothing)
                                End If
                                If npPrincipalInstallment <> npNewInstallment Then
                                    objChange.AddChanges(objAccounts.BranchCode, vNextBatchNumber, "loandetails", "instalmentamount", npPrincipalInstallment, "Old installment Amount:" & npPrincipalInstallment, CStr(npNewInstallment), "New Installment Amount:" & npNewInstallment, objAccounts.AcNo, 0, dtWorkingDate, intOperatorId, 0, 0, 0, DBNull.Value, objAccounts.AcNo, 0, Nothing, Nothing)
                                End If
                            Catch ex As Exception
                            End Try
                            ' The account's old rows in LoanRepaySchHistory are deleted before
                            ' SaveLoanRepaySchHistory runs, so only the snapshot taken now remains
                            ' for it.
                            objLn.executeQueryNew("Delete from LoanRepaySchHistory where acno =" & objAccounts.AcNo, True, 180)
                            objTrnWrittenOff = New dTrnWrittenOff
                            Call objTrnWrittenOff.SaveLoanRepaySchHistory(objAccounts.AcNo)
                            With objAccounts.LoanDetails
                                ' Both branches give DueInstalment + 1 (0 gives 1, 5 gives 6), so
                                ' regeneration starts after the last instalment already due and
                                ' earlier rows stay as they are.
                                Call .GenerateNewSchd(.AcNo, IIf(.DueInstalment = 0, 1, .DueInstalment + 1), intOperatorId, True, Date.MinValue, 0, True, pPrincipal)
                            End With
                        Else
                            Exit Function
                        End If
                    End If
                End If
            Next
            ' Reached only after every row is processed; any exception is wrapped by LANVOVEXError
            ' and raised instead of returning.
            ChangeRateforFixedFloat = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChangeRateforFixedFloat", "")
        End Try
    End Function
    ''' <summary>
    ''' Recomputes one loan's schedule at annual rate pRate: the outstanding balance (Principle
    ''' minus DuePrinciple), repaid at the current instalment amount, gives a new instalment count.
    ''' The schedule is then extended or cut to that count, principal and interest are re-split on
    ''' rows after DueInstalment, and the loan totals are saved. It returns False when the loan is
    ''' not found, when an added row fails to insert, or when UpdateLoanInfo reports failure.
    ''' </summary>
    Public Function GenerateNewSchd(ByVal pAcno As Double, ByVal pOpr As Long, ByVal pRate As Decimal) As Boolean
        Try

            Dim i As Long
            Dim pPrincipal As Decimal
            Dim pDuePrincipal As Decimal
            Dim pBalanceAmount As Decimal
            Dim lNumberOfInst As Integer
            Dim objRepaySch As New bLoanRepaymentsSchedule
            Dim rsTempRepaySch As DataRow
            Dim objLn As dLoanDetails
            Dim bRepaySch As DataTable
            Dim objLnDetails As New bLoanDetails
            Dim pInstallmentDate As Object

            ' A missing loan ends the method with False before any schedule row is touched.
            If Not objLnDetails.GetRecord(pAcno) Then
                GenerateNewSchd = False
                Exit Function
            Else
                GenerateNewSchd = True
            End If

            pDuePrincipal = objLnDetails.DuePrinciple
            ' Balance still to repay, e.g. Principle 50000 and DuePrinciple 40000 give 10000.
            pBalanceAmount = objLnDetails.Principle - pDuePrincipal
            ' NPer counts the monthly payments needed at pRate / 1200 per period. Example: pRate
            ' 12, instalment 1000, balance 10000 gives about 10.59, which the Integer variable
            ' rounds to 11.
            lNumberOfInst = NPer(Val(pRate) / 1200, -Val(objLnDetails.InstalmentAmount), Val(pBalanceAmount), 0, DueDate.EndOfPeriod)
            ' New total = due instalments + recomputed count. Example: DueInstalment 20 and 11
            ' give 31 against an old 24, so serials 25 to 31 are added; if the total equals the
            ' old count the loop adds nothing. A smaller total, such as 23, goes to the Else
            ' branch.
            If lNumberOfInst + objLnDetails.DueInstalment >= objLnDetails.NumberOfInst Then
                For i = objLnDetails.NumberOfInst + 1 To lNumberOfInst + objLnDetails.DueInstalment
                    With objRepaySch
                        .Acno = objLnDetails.Acno
                        .BranchCode = objLnDetails.BranchCode
                        .SerialNo = CInt(i)
                        .InstalmentType = objLnDetails.InstallmentType
                        ' Frequencies that are whole multiples of 30 step by months and all others
                        ' by days. Example: 90 at serial 5 gives 90 * 4 \ 30 = 12 months after
                        ' FirstInstDate, while 14 at serial 3 gives 28 days.
                        If objLnDetails.InstFrequency Mod 30 = 0 Then
                            .InstalmentDate = DateAdd("m", objLnDetails.InstFrequency * (i - 1) \ 30, objLnDetails.FirstInstDate)
                        Else
                            .InstalmentDate = DateAdd("d", objLnDetails.InstFrequency * (i - 1), objLnDetails.FirstInstDate)
                        End If
                        pInstallmentDate = .InstalmentDate
                        ' Each added row carries the current instalment amount and a zero
                        ' BalancePrincipal; the zero is what the later pass fills in from the
                        ' running balance.
                        .Amount = objLnDetails.InstalmentAmount
                        .Operator_Renamed = pOpr
                        .Status = 0
                        .RepaySchdNo = 1
                        .PaymentDate = Nothing
                        .CreditAmount = 0
                        .BalancePrincipal = 0
                        .ActiveIndicator = 0
                        ' A failed insert marks the result False but the loop goes on adding the
                        ' remaining serials; a False result then skips the recalculation pass and
                        ' the UpdateLoanInfo call.
                        If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            GenerateNewSchd = False
                        End If
                    End With
                Next i
            Else
                ' Removes the schedule rows beyond the new total, passing the first serial to
                ' drop, e.g. 20 + 3 + 1 = 24.
                Call objRepaySch.DeleteExistingSchd(objLnDetails.Acno, objLnDetails.DueInstalment + lNumberOfInst + 1)
            End If

            If GenerateNewSchd Then
                ' The new count is set only in memory here and reaches storage through
                ' UpdateLoanInfo below.
                objLnDetails.NumberOfInst = lNumberOfInst + objLnDetails.DueInstalment
                bRepaySch = New DataTable
                bRepaySch = objRepaySch.GetList(objLnDetails.Acno)
                ' pPrincipal carries the previous row's BalancePrincipal to the next row, starting
                ' at 0, so results depend on the order GetList returns rows in; no sort is done
                ' here.
                For Each rsTempRepaySch In bRepaySch.Rows
                    If (rsTempRepaySch("SerialNo") > objLnDetails.DueInstalment) Then
                        If (objRepaySch.GetRecord(rsTempRepaySch("Acno"), rsTempRepaySch("SerialNo"), Nothing)) Then
                            ' An empty balance is filled from the previous row plus one
                            ' instalment. Example: a previous balance of 3000 and an instalment of
                            ' 1000 give 4000.
                            If objRepaySch.BalancePrincipal = 0 Then
                                objRepaySch.BalancePrincipal = pPrincipal + objLnDetails.InstalmentAmount
                            End If
                            rsTempRepaySch("BalancePrincipal") = objRepaySch.BalancePrincipal
                            ' Int(PPmt) takes the whole-number principal part of payment k =
                            ' SerialNo - DueInstalment over lNumberOfInst periods. Example: rate
                            ' 12, balance 10000 and 11 periods give about 864.5 for k = 1, stored
                            ' as 864, and interest is then the row's Amount less 864.
                            objRepaySch.PrincipleBreakUp = Int(PPmt(pRate / 1200, objRepaySch.SerialNo - objLnDetails.DueInstalment, lNumberOfInst, -pBalanceAmount))
                            objRepaySch.interest = objRepaySch.Amount - objRepaySch.PrincipleBreakUp
                            Call objRepaySch.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                    pPrincipal = rsTempRepaySch("BalancePrincipal")
                Next
                objLn = New dLoanDetails
                With objLnDetails
                    ' Writes the instalment amount, new count, paid and due counts and next date
                    ' in one call, and its result becomes the return value.
                    GenerateNewSchd = objLn.UpdateLoanInfo(pAcno, .InstalmentAmount, .NumberOfInst, .PaidInstalment, .DueInstalment, .NextInstDate, 0, 0, 0, Date.MinValue)
                End With
            End If
            objLn = Nothing
            objRepaySch = Nothing
        Catch ex As Exception
            ' Rows written before a failure stay written; the error is passed up through
            ' LANVOVEXError.
            Throw LANVOVEXError(ex, "GenerateNewSchd", "")
        End Try
    End Function

    ''' <summary>
    ''' The properties below are plain accessors with no range checks, so any value, including a
    ''' negative one, passes to FillRs unchanged.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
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

    Public Property Month() As Integer
        Get
            Month = mvarMonth
        End Get
        Set(ByVal Value As Integer)
            mvarMonth = Value
        End Set
    End Property

    Public Property UptoMonth1() As Integer
        Get
            UptoMonth1 = mvarUptoMonth1
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth2() As Integer
        Get
            UptoMonth2 = mvarUptoMonth2
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth3() As Integer
        Get
            UptoMonth3 = mvarUptoMonth3
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth4() As Integer
        Get
            UptoMonth4 = mvarUptoMonth4
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth5() As Integer
        Get
            UptoMonth5 = mvarUptoMonth5
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth6() As Integer
        Get
            UptoMonth6 = mvarUptoMonth6
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth7() As Integer
        Get
            UptoMonth7 = mvarUptoMonth7
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth8() As Integer
        Get
            UptoMonth8 = mvarUptoMonth8
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth9() As Integer
        Get
            UptoMonth9 = mvarUptoMonth9
        End Get
        Set(ByVal Value As Integer)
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

    Public Property UptoMonth10() As Integer
        Get
            UptoMonth10 = mvarUptoMonth10
        End Get
        Set(ByVal Value As Integer)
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
    ''' Read-only access to the one data object created with the instance.
    ''' </summary>
    Private ReadOnly Property objData() As dDepositRatePatternFixedFloat
        Get
            Return __objData
        End Get
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, with DBNull becoming 0 or an empty string. If
    ''' rsMain is Nothing it does nothing and the properties keep their earlier values.
    ''' </summary>
    Private Sub FillProperties()
        If rsMain Is Nothing Then Exit Sub
        Dim rsTemp As DataRow

        ' Rows(0) is read before the Try, so an empty table raises an error that LANVOVEXError
        ' does not wrap; GetRecord calls this only after checking that rows exist.
        rsTemp = rsMain.Rows(0)
        Try
            ' With Option Strict Off each column value is converted implicitly to the property's
            ' type, so a value that does not convert raises an error that is passed up through
            ' LANVOVEXError.
            Me.Code = VB.IIf(IsDBNull(rsTemp.Item("Code")), 0, rsTemp.Item("Code"))
            Me.Description = VB.IIf(IsDBNull(rsTemp.Item("Description")), "", rsTemp.Item("Description"))
            Me.Month = VB.IIf(IsDBNull(rsTemp.Item("month")), 0, rsTemp.Item("month"))
            Me.UptoMonth1 = VB.IIf(IsDBNull(rsTemp.Item("Upto1")), 0, rsTemp.Item("Upto1"))
            Me.UptoRate1 = VB.IIf(IsDBNull(rsTemp.Item("Rate1")), 0, rsTemp.Item("Rate1"))
            Me.UptoMonth2 = VB.IIf(IsDBNull(rsTemp.Item("Upto2")), 0, rsTemp.Item("Upto2"))
            Me.UptoRate2 = VB.IIf(IsDBNull(rsTemp.Item("Rate2")), 0, rsTemp.Item("Rate2"))
            Me.UptoMonth3 = VB.IIf(IsDBNull(rsTemp.Item("Upto3")), 0, rsTemp.Item("Upto3"))
            Me.UptoRate3 = VB.IIf(IsDBNull(rsTemp.Item("Rate3")), 0, rsTemp.Item("Rate3"))
            Me.UptoMonth4 = VB.IIf(IsDBNull(rsTemp.Item("Upto4")), 0, rsTemp.Item("Upto4"))
            Me.UptoRate4 = VB.IIf(IsDBNull(rsTemp.Item("Rate4")), 0, rsTemp.Item("Rate4"))
            Me.UptoMonth5 = VB.IIf(IsDBNull(rsTemp.Item("Upto5")), 0, rsTemp.Item("Upto5"))
            Me.UptoRate5 = VB.IIf(IsDBNull(rsTemp.Item("Rate5")), 0, rsTemp.Item("Rate5"))
            Me.UptoMonth6 = VB.IIf(IsDBNull(rsTemp.Item("Upto6")), 0, rsTemp.Item("Upto6"))
            Me.UptoRate6 = VB.IIf(IsDBNull(rsTemp.Item("Rate6")), 0, rsTemp.Item("Rate6"))
            Me.UptoMonth7 = VB.IIf(IsDBNull(rsTemp.Item("Upto7")), 0, rsTemp.Item("Upto7"))
            Me.UptoRate7 = VB.IIf(IsDBNull(rsTemp.Item("Rate7")), 0, rsTemp.Item("Rate7"))
            Me.UptoMonth8 = VB.IIf(IsDBNull(rsTemp.Item("Upto8")), 0, rsTemp.Item("Upto8"))
            Me.UptoRate8 = VB.IIf(IsDBNull(rsTemp.Item("Rate8")), 0, rsTemp.Item("Rate8"))
            Me.UptoMonth9 = VB.IIf(IsDBNull(rsTemp.Item("Upto9")), 0, rsTemp.Item("Upto9"))
            Me.UptoRate9 = VB.IIf(IsDBNull(rsTemp.Item("Rate9")), 0, rsTemp.Item("Rate9"))
            Me.UptoMonth10 = VB.IIf(IsDBNull(rsTemp.Item("Upto10")), 0, rsTemp.Item("Upto10"))
            Me.UptoRate10 = VB.IIf(IsDBNull(rsTemp.Item("Rate10")), 0, rsTemp.Item("Rate10"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: writes the properties into Rows(0) of rsMain, turning 0 or an
    ''' empty string into DBNull, so a slot saved as 0 is stored as null and loads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim rsTemp As DataRow
            ' Only the first row is filled; a table with no rows makes this throw, and the
            ' error is passed up through LANVOVEXError.
            rsTemp = rsMain.Rows(0)
            ' A Code of 0 is written as DBNull too, as happens for a freshly inserted row whose
            ' code has not been set.
            rsTemp.Item("Code") = VB.IIf(Me.Code = 0, System.DBNull.Value, Me.Code)
            rsTemp.Item("Description") = VB.IIf(Me.Description = "", System.DBNull.Value, Me.Description)
            rsTemp.Item("month") = VB.IIf(Me.Month = 0, System.DBNull.Value, Me.Month)
            rsTemp.Item("Upto1") = VB.IIf(Me.UptoMonth1 = 0, System.DBNull.Value, Me.UptoMonth1)
            rsTemp.Item("Rate1") = VB.IIf(Me.UptoRate1 = 0, System.DBNull.Value, Me.UptoRate1)
            rsTemp.Item("Upto2") = VB.IIf(Me.UptoMonth2 = 0, System.DBNull.Value, Me.UptoMonth2)
            rsTemp.Item("Rate2") = VB.IIf(Me.UptoRate2 = 0, System.DBNull.Value, Me.UptoRate2)
            rsTemp.Item("Upto3") = VB.IIf(Me.UptoMonth3 = 0, System.DBNull.Value, Me.UptoMonth3)
            rsTemp.Item("Rate3") = VB.IIf(Me.UptoRate3 = 0, System.DBNull.Value, Me.UptoRate3)
            rsTemp.Item("Upto4") = VB.IIf(Me.UptoMonth4 = 0, System.DBNull.Value, Me.UptoMonth4)
            rsTemp.Item("Rate4") = VB.IIf(Me.UptoRate4 = 0, System.DBNull.Value, Me.UptoRate4)
            rsTemp.Item("Upto5") = VB.IIf(Me.UptoMonth5 = 0, System.DBNull.Value, Me.UptoMonth5)
            rsTemp.Item("Rate5") = VB.IIf(Me.UptoRate5 = 0, System.DBNull.Value, Me.UptoRate5)
            rsTemp.Item("Upto6") = VB.IIf(Me.UptoMonth6 = 0, System.DBNull.Value, Me.UptoMonth6)
            rsTemp.Item("Rate6") = VB.IIf(Me.UptoRate6 = 0, System.DBNull.Value, Me.UptoRate6)
            rsTemp.Item("Upto7") = VB.IIf(Me.UptoMonth7 = 0, System.DBNull.Value, Me.UptoMonth7)
            rsTemp.Item("Rate7") = VB.IIf(Me.UptoRate7 = 0, System.DBNull.Value, Me.UptoRate7)
            rsTemp.Item("Upto8") = VB.IIf(Me.UptoMonth8 = 0, System.DBNull.Value, Me.UptoMonth8)
            rsTemp.Item("Rate8") = VB.IIf(Me.UptoRate8 = 0, System.DBNull.Value, Me.UptoRate8)
            rsTemp.Item("Upto9") = VB.IIf(Me.UptoMonth9 = 0, System.DBNull.Value, Me.UptoMonth9)
            rsTemp.Item("Rate9") = VB.IIf(Me.UptoRate9 = 0, System.DBNull.Value, Me.UptoRate9)
            rsTemp.Item("Upto10") = VB.IIf(Me.UptoMonth10 = 0, System.DBNull.Value, Me.UptoMonth10)
            rsTemp.Item("Rate10") = VB.IIf(Me.UptoRate10 = 0, System.DBNull.Value, Me.UptoRate10)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the pattern with code pCode into rsMain and the properties. It returns False with
    ''' ErrorStr set when the data layer gives Nothing or no rows; in that case rsMain is still
    ''' replaced but the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Try

            rsMain = objData.GetRecord(pCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                GetRecord = False
                Exit Function
            End If

            Call FillProperties()
            GetRecord = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through objData. For Insert a new row is added to the table
    ''' that GetRecord(0) returns; for Update RecordChanges first logs the differences against the
    ''' stored row. It returns the data layer's result and refreshes the properties from rsMain only
    ''' when that result is True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try

            ' Ensures FillRs has a table to write into when nothing has been loaded yet.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Replaces rsMain with the data layer's result for code 0 and then adds a row to
                ' it; because FillRs writes into Rows(0), this path relies on that table being
                ' empty so that the new row is row 0.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Must run before FillRs, while Rows(0) still holds the stored values; after FillRs
            ' the comparison would see no differences. It also needs a row already loaded by
            ' GetRecord.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges()

            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from rsMain after a successful save, so values the save put
            ' into the row appear in the properties.
            If InsertUpdateRecord Then FillProperties()


            ' The "New Code" history entry is written whenever UpdateMode equals 1, after the save
            ' and whether or not the save returned True.
            If UpdateMode = 1 Then 'New record

                Call ADDChangeHistory(9999, "DepositRatePatternFixedFloat", "Code", mvarCode, "New Code " & Me.Code, Me.Code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Me.Code)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the data layer's list straight through, wrapping any error with this class's name.
    ''' </summary>
    Public Function GetList() As DataTable
        Try

            GetList = objData.GetList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for the list from GetLoanFixedRateList.
    ''' </summary>
    Public Function GetLoanFixedRateList() As DataTable
        Try

            GetLoanFixedRateList = objData.GetLoanFixedRateList()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanFixedRateList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Compares Rows(0) of rsMain with the current properties field by field and writes one
    ''' change-history entry per difference, all under a single new batch number. Code is not
    ''' compared, and a Rows(0) that does not exist raises an error that is passed up through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub RecordChanges()

        Dim ChangeId As Object
        Try
            ' The working date fetched for 9999 is passed as the date of every entry, and the same
            ' 9999 is the first argument of each AddChanges call.
            ChangeId = FetchWorkingDate(9999)

            ' A batch number is taken from the running-number series on every call, even when no
            ' field ends up differing.
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                Dim objChange As New bChangeHistory

                ' Strings are compared after trimming, and String.Concat turns a Nothing
                ' Description into "", so an added trailing space alone records no change.
                If (.Rows(0).Item("Description").ToString.Trim <> String.Concat(Me.Description, "").Trim) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "Description", (.Rows(0).Item("Description").ToString.Trim), "Old Description : " & rsMain.Rows(0).Item("Description").ToString.Trim, String.Concat(Me.Description, "").Trim, "New Description: " & String.Concat(Me.Description, "").Trim, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                ' Integer columns go through GetIntegerValue, so a stored DBNull compares as 0 and
                ' a property left at 0 records no change.
                If (GetIntegerValue(.Rows(0).Item("Month")) <> Me.Month) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "Month", GetIntegerValue(.Rows(0).Item("Month")), "Old Month : " & GetIntegerValue(rsMain.Rows(0).Item("Month")), CStr(Me.Month), "New Month: " & Me.Month, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("Upto1")) <> Me.UptoMonth1) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "Upto1", GetIntegerValue(.Rows(0).Item("Upto1")), "Old Month1 : " & GetIntegerValue(rsMain.Rows(0).Item("Upto1")), CStr(Me.UptoMonth1), "New Month1: " & Me.UptoMonth1, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                ' Rate columns go through GetDecimalValue. Example: stored Rate1 7.5 against
                ' UptoRate1 8 writes one "Rate1" entry, old 7.5 and new 8, labelled "Old Rate1"
                ' and "New Rate1".
                If (GetDecimalValue(.Rows(0).Item("Rate1")) <> Me.UptoRate1) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "Rate1", GetDecimalValue(.Rows(0).Item("Rate1")), "Old Rate1 : " & GetDecimalValue(rsMain.Rows(0).Item("Rate1")), CStr(Me.UptoRate1), "New Rate1: " & Me.UptoRate1, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto2")) <> Me.UptoMonth2) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto2", GetIntegerValue(.Rows(0).Item("upto2")), "Old month2 : " & GetIntegerValue(rsMain.Rows(0).Item("upto2")), CStr(Me.UptoMonth2), "New month2: " & Me.UptoMonth2, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate2")) <> Me.UptoRate2) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate2", GetDecimalValue(.Rows(0).Item("rate2")), "Old rate2 : " & GetDecimalValue(rsMain.Rows(0).Item("rate2")), CStr(Me.UptoRate2), "New rate2: " & Me.UptoRate2, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto3")) <> Me.UptoMonth3) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto3", GetIntegerValue(.Rows(0).Item("upto3")), "Old month3 : " & GetIntegerValue(rsMain.Rows(0).Item("upto3")), CStr(Me.UptoMonth3), "New month3: " & Me.UptoMonth3, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate3")) <> Me.UptoRate3) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate3", GetDecimalValue(.Rows(0).Item("rate3")), "Old rate3 : " & GetDecimalValue(rsMain.Rows(0).Item("rate3")), CStr(Me.UptoRate3), "New rate3: " & Me.UptoRate3, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto4")) <> Me.UptoMonth4) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto4", GetIntegerValue(.Rows(0).Item("upto4")), "Old month4 : " & GetIntegerValue(rsMain.Rows(0).Item("upto4")), CStr(Me.UptoMonth4), "New month4: " & Me.UptoMonth4, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate4")) <> Me.UptoRate4) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate4", GetDecimalValue(.Rows(0).Item("rate4")), "Old rate4 : " & GetDecimalValue(rsMain.Rows(0).Item("rate4")), CStr(Me.UptoRate4), "New rate4: " & Me.UptoRate4, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto5")) <> Me.UptoMonth5) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto5", GetIntegerValue(.Rows(0).Item("upto5")), "Old month5 : " & GetIntegerValue(rsMain.Rows(0).Item("upto5")), CStr(Me.UptoMonth5), "New month5: " & Me.UptoMonth5, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate5")) <> Me.UptoRate5) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate5", GetDecimalValue(.Rows(0).Item("rate5")), "Old rate5 : " & GetDecimalValue(rsMain.Rows(0).Item("rate5")), CStr(Me.UptoRate5), "New rate5: " & Me.UptoRate5, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto6")) <> Me.UptoMonth6) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto6", GetIntegerValue(.Rows(0).Item("upto6")), "Old month6 : " & GetIntegerValue(rsMain.Rows(0).Item("upto6")), CStr(Me.UptoMonth6), "New month6: " & Me.UptoMonth6, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate6")) <> Me.UptoRate6) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate6", GetDecimalValue(.Rows(0).Item("rate6")), "Old rate6 : " & GetDecimalValue(rsMain.Rows(0).Item("rate6")), CStr(Me.UptoRate6), "New rate6: " & Me.UptoRate6, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto7")) <> Me.UptoMonth7) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto7", GetIntegerValue(.Rows(0).Item("upto7")), "Old month7 : " & GetIntegerValue(rsMain.Rows(0).Item("upto7")), CStr(Me.UptoMonth7), "New month7: " & Me.UptoMonth7, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate7")) <> Me.UptoRate7) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate7", GetDecimalValue(.Rows(0).Item("rate7")), "Old rate7 : " & GetDecimalValue(rsMain.Rows(0).Item("rate7")), CStr(Me.UptoRate7), "New rate7: " & Me.UptoRate7, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto8")) <> Me.UptoMonth8) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto8", GetIntegerValue(.Rows(0).Item("upto8")), "Old month8 : " & GetIntegerValue(rsMain.Rows(0).Item("upto8")), CStr(Me.UptoMonth8), "New month8: " & Me.UptoMonth8, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate8")) <> Me.UptoRate8) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate8", GetDecimalValue(.Rows(0).Item("rate8")), "Old rate8 : " & GetDecimalValue(rsMain.Rows(0).Item("rate8")), CStr(Me.UptoRate8), "New rate8: " & Me.UptoRate8, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto9")) <> Me.UptoMonth9) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto9", GetIntegerValue(.Rows(0).Item("upto9")), "Old month9 : " & GetIntegerValue(rsMain.Rows(0).Item("upto9")), CStr(Me.UptoMonth9), "New month9: " & Me.UptoMonth9, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate9")) <> Me.UptoRate9) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate9", GetDecimalValue(.Rows(0).Item("rate9")), "Old rate9 : " & GetDecimalValue(rsMain.Rows(0).Item("rate9")), CStr(Me.UptoRate9), "New rate9: " & Me.UptoRate9, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetIntegerValue(.Rows(0).Item("upto10")) <> Me.UptoMonth10) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "upto10", GetIntegerValue(.Rows(0).Item("upto10")), "Old month10 : " & GetIntegerValue(rsMain.Rows(0).Item("upto10")), CStr(Me.UptoMonth10), "New month10: " & Me.UptoMonth10, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

                If (GetDecimalValue(.Rows(0).Item("rate10")) <> Me.UptoRate10) Then bDataChanged = True : objChange.AddChanges(9999, iBatchID, "DepositRatePatternFixedFloat", "rate10", GetDecimalValue(.Rows(0).Item("rate10")), "Old rate10 : " & GetDecimalValue(rsMain.Rows(0).Item("rate10")), CStr(Me.UptoRate10), "New rate10: " & Me.UptoRate10, Me.Code, 0, ChangeId, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, Me.Code, 0, Nothing, Nothing)

            End With

        Catch ex As Exception
            ' Any failure while comparing or logging ends the method, and entries already written
            ' for this batch stay in place.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

End Class
