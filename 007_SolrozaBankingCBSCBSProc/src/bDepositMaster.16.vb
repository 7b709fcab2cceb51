' Supplies deposit-master operations for fixed deposits: it undoes logged field corrections,
' builds interest payout schedules for non-cumulative deposits opened on a date, works out an
' agent's commission for a reversal, checks whether a deposit may be paid out against security,
' and passes interest-calculation totals to the data layer. The first and fourth methods use
' instance state: GetRecord fills rsMain and the mvar fields for the current deposit, and
' mvarErrorStr gathers validation messages. The other methods load what they need through their
' own helper objects. Every method wraps any exception with LANVOVEXError, giving its own name and
' g_modName, and rethrows it.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Utilities
Partial Public Class bDepositMaster

    Inherits BusinessCommon


    ''' <summary>
    ''' Each history row names a deposit (AcNo, Depositnumber), a column index (FieldCode) and the
    ''' value to restore (OldValue). For example, FieldCode 5 writes OldValue into the sixth column
    ''' of rsMain. If a row's deposit is not found by GetRecord, that row is skipped without notice.
    ''' </summary>
    Public Function ReverseDailyDepositCorrDetails(ByRef rsHist As DataTable) As Boolean
        Dim rsD As bDailyTransactions
        Dim i As Short
        Dim HistDataRow As DataRow

        Try
            Dim dtDep As New dDepositmaster

            ' The result is True both when there is nothing to undo and when the rows are applied,
            ' so callers learn of a failure only through the rethrown exception.
            ReverseDailyDepositCorrDetails = True
            'Nothing to reverse
            If rsHist.Rows.Count = 0 Then
                Exit Function
            End If
            dtDep = New dDepositmaster

            For Each HistDataRow In rsHist.Rows
                'get the deposit record
                If Me.GetRecord(HistDataRow("AcNo"), HistDataRow("Depositnumber")) Then

                    ' The loop looks for the column whose index equals FieldCode. If FieldCode is
                    ' outside the column range, nothing is written or saved for that row.
                    For i = 0 To rsMain.Columns.Count - 1
                        If HistDataRow("FieldCode") = i Then
                            rsMain.Rows(0).Item(i) = HistDataRow("OldValue")
                            ' The record is saved once for each history row. Several corrections
                            ' to the same deposit therefore each reload the record, patch one
                            ' column and save it again, in the order the rows come.
                            dtDep.InsertUpdateRecord(rsMain)
                            Exit For
                        End If
                    Next i

                End If
            Next
            ReverseDailyDepositCorrDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseDailyDepositCorrDetails", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' For each deposit opened on the given date, this clears the old payout schedule and rebuilds
    ''' it. The first row covers the broken period from the deposit date to the first provision due
    ''' date. Each later row covers one full interest period, until the payment date passes
    ''' maturity. Rows are numbered from 1 for each deposit and saved together.
    ''' </summary>
    Public Sub GenereateInterestPaymentScheduleforFDNonCumm(ByVal dtDepsositDate As Date)

        Dim dtIntPaySchedule As New DataTable
        Dim IntRoundOff As Single = 0
        Dim intRate As Double
        Dim i As Integer
        Dim Daynumber As Integer
        Dim intInterestAmount As Decimal
        Dim objbAccountTypeBr As bAccountTypeBr
        Dim dtrImportDepInt As DataRow
        Dim dstImportDepInt As DataTable
        Dim dtDepositDate, dtStartDate As Date
        Try
            Dim objDep As New dDepositmaster
            Dim dtDailyTrn As DataTable
            dtDailyTrn = objDep.getListNewDepositByDate(dtDepsositDate)
            Dim j As Integer
            For j = 0 To dtDailyTrn.Rows.Count - 1
                ' The serial counter is reset for each deposit, so every deposit's schedule starts
                ' at SerialNo 1.
                i = 0
                Dim dblInterestAmount As Decimal
                dblInterestAmount = 0
                'Remove all entries of interest payment in FDIntPaySchedule based on deposit number and account Number
                objDep.removefromFDIntPaySchedule(GetDoubleValue(dtDailyTrn.Rows(j).Item("Acno")), GetIntegerValue(dtDailyTrn.Rows(j).Item("DepositNumber")))
                'Add amount to FDIntPaySchedule with provision due date as interest payment date.
                Dim objdFDIntPaySchedule As New dFDIntPaySchedule
                Dim dtFDIntPaySchedule As DataTable
                dtFDIntPaySchedule = objdFDIntPaySchedule.GetEmptyDataTable()
                objbAccountTypeBr = New bAccountTypeBr
                IntRoundOff = GetDecimalValue(dtDailyTrn.Rows(j).Item("CreditInterestRoundOff").ToString)
                intRate = GetDecimalValue(dtDailyTrn.Rows(j).Item("InterestRate").ToString)
                Dim intProcessingFrequency As Integer
                Dim dtProvisionDueDate, dtNewProvisionDueDate, dtDepositStartDate As Date
                intProcessingFrequency = GetIntegerValue(dtDailyTrn.Rows(j).Item("IntFrequency"))
                ' The names do not match the columns they hold. dtStartDate holds the maturity
                ' date and ends the loop. dtDepositDate starts at the first provision due date and
                ' is the payment date written to each row. dtProvisionDueDate and
                ' dtDepositStartDate both start at the deposit date and only decide which interest
                ' formula is used.
                dtStartDate = GetDateFromDB(dtDailyTrn.Rows(j).Item("MaturityDate"))
                dtDepositDate = GetDateFromDB(dtDailyTrn.Rows(j).Item("ProvisionDueDate"))
                dtNewProvisionDueDate = GetDateFromDB(dtDailyTrn.Rows(j).Item("ProvisionDueDate"))
                dtProvisionDueDate = GetDateFromDB(dtDailyTrn.Rows(j).Item("DepositDate"))
                dtDepositStartDate = GetDateFromDB(dtDailyTrn.Rows(j).Item("DepositDate"))
                ' The test is inclusive, so a payment date that falls exactly on maturity still
                ' gets a row.
                While dtDepositDate <= dtStartDate
                    ' The first pass takes the day-count branch because dtProvisionDueDate starts
                    ' equal to the deposit date. After that it is set to a due date, so later
                    ' passes take the full-period branch.
                    If dtProvisionDueDate = dtDepositStartDate Then
                        ' Example: deposit on 1 Jan with the first due date on 31 Jan gives 30
                        ' days, plus 1, so 31 days. On 100000 at 7.5 this is 100000 * 7.5 * 31 /
                        ' 36500, about 636.99.
                        Daynumber = DateDiff(DateInterval.Day, dtDepositStartDate, dtNewProvisionDueDate) + 1 'Plus one so that interest for the last date is calculated
                        intInterestAmount = dtDailyTrn.Rows(j).Item("DepositAmount") * intRate * (Daynumber / 36500)
                        dtProvisionDueDate = dtNewProvisionDueDate
                    Else
                        dtProvisionDueDate = dtNewProvisionDueDate
                        ' Frequency codes map through Choose to months: 1 gives 1, 2 gives 3, 3
                        ' gives 6 and 4 gives 12. Quarterly at 7.5 on 100000 gives 100000 * 7.5 *
                        ' 3 / 1200 = 1875 per row.
                        intInterestAmount = dtDailyTrn.Rows(j).Item("DepositAmount") * intRate * (Choose(GetDoubleValue(intProcessingFrequency), 1, 3, 6, 12) / 1200)
                    End If
                    dtrImportDepInt = dtFDIntPaySchedule.NewRow()
                    i = i + 1
                    ' Rounding uses the scheme's CreditInterestRoundOff before the amount is
                    ' stored. The stored figure and the running total therefore both use the
                    ' rounded value.
                    intInterestAmount = objbAccountTypeBr.AmountRoundOff(intInterestAmount, IntRoundOff)
                    dtrImportDepInt("SerialNo") = i
                    dtrImportDepInt("Acno") = GetDoubleValue(dtDailyTrn.Rows(j).Item("Acno"))
                    dtrImportDepInt("DepositNumber") = GetIntegerValue(dtDailyTrn.Rows(j).Item("DepositNumber"))
                    dtrImportDepInt("IntPaymentDate") = dtDepositDate
                    dtrImportDepInt("InterestAmount") = intInterestAmount
                    dtFDIntPaySchedule.Rows.Add(dtrImportDepInt)
                    ' The payment date moves forward from the day after the current one. The
                    ' separate due-date chain on the next line moves forward from itself, so the
                    ' two dates advance side by side.
                    dtDepositDate = GetProvisionDueDate(dtDepositDate.AddDays(1), intProcessingFrequency)
                    dtNewProvisionDueDate = GetProvisionDueDate(dtNewProvisionDueDate, intProcessingFrequency)
                    dblInterestAmount = dblInterestAmount + intInterestAmount
                End While

                ' The old entries were removed before this save, so running the method again for
                ' the same date replaces the schedule instead of adding a second copy.
                objdFDIntPaySchedule.InsertUpdateRecord(dtFDIntPaySchedule)
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenereateInterestPaymentScheduleforFDNonCumm", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when no daily agent exists for the branch and agent code. Otherwise the commission
    ''' is priced on the agent's collection account for the DepositComm voucher type. It uses the
    ''' pattern set for the branch grade and the sub-pattern set on the agent, with the transaction
    ''' amount passed as both amount arguments.
    ''' </summary>
    Public Function GetAgentCommForRev(ByVal pFromAgent As Integer, ByVal pBranchCode As Integer, ByVal mTrnAmt As Decimal) As Decimal
        Dim IntroAccode As Double
        Dim objbDailyAgent As New bDailyAgent
        Dim objdDailyDepositTransaction As New dDailyDepositTransaction
        Dim objbGradeAcType As New bBrGradeAcTypeCharges
        Dim objbBranch As New bBranchMaster
        Dim objbChgCalc As New bChargeCalc
        Dim objbChgSubPattern As New bChargesSubPattern
        Try
            Dim AuthoComm As Decimal
            Dim Accode As Double
            Dim strComPattern, strSubPattern As String
            Dim BranchGrade As String

            strComPattern = ""
            strSubPattern = ""

            objbDailyAgent = New bDailyAgent
            objdDailyDepositTransaction = New dDailyDepositTransaction
            objbGradeAcType = New bBrGradeAcTypeCharges
            objbBranch = New bBranchMaster
            objbChgCalc = New bChargeCalc
            objbChgSubPattern = New bChargesSubPattern

            'get the Branch Details for grade
            objbBranch.GetRecord(pBranchCode)

            If objbDailyAgent.GetRecord(pBranchCode, pFromAgent, GetRecordConditionEnum.ForEqual, _
                                        GetRecordReasonEnum.GetRecord) = True Then
                Accode = objbDailyAgent.AccountCode
                strSubPattern = objbDailyAgent.CommSubPatternNo
            Else
                Return 0
            End If

            'get the pattern number from branch grade table
            If objbGradeAcType.GetRecord(objbBranch.BranchGrade, 0, VoucherTypesEnum.DepositComm) Then
                strComPattern = objbGradeAcType.DefPatternNo
            End If
            'Get the commission amount based on the pattern and sub pattern number and also the daily agent record.
            AuthoComm = objbChgCalc.GetRunTimeChgForPatternSubPattern(objbDailyAgent.CollectionAccount, VoucherTypesEnum.DepositComm, _
            strComPattern, strSubPattern, IntroAccode, mTrnAmt, mTrnAmt, objbDailyAgent.BranchCode, False, False, 0, 0, "", "", 0, False)

            ' Rounding is applied only when the pattern and sub-pattern pair exists and its
            ' RoundOff1 is positive. Otherwise the raw charge is returned.
            If objbChgSubPattern.GetRecord(strComPattern, strSubPattern) AndAlso _
                objbChgSubPattern.RoundOff1 > 0 Then
                AuthoComm = AmountRoundOff(AuthoComm, objbChgSubPattern.RoundOff1)
            End If
            GetAgentCommForRev = AuthoComm

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentCommForRev", g_modName)
        Finally
            objbDailyAgent = Nothing
            objdDailyDepositTransaction = Nothing
            objbGradeAcType = Nothing
            objbBranch = Nothing
            objbChgCalc = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Checks whether the current deposit can be paid out against security. Every failed check
    ''' except the general one adds a message to mvarErrorStr, ending with "|", and clears
    ''' blnRetVal. Checking continues, so the caller gets every reason at once. If isValidGeneral
    ''' fails, the method returns False right away without adding its own messages.
    ''' </summary>
    Public Function IsValidForPaymentForSecurity(Optional ByVal pAuto As Integer = 0) As Boolean

        Dim mvarEligibleForNomCorr As Boolean
        Dim mvarCreditInttoSB As Boolean
        Dim mCorrectionsForAccountNo1 As Double
        Dim mCumulative As Boolean
        Dim blnRetVal As Boolean
        Dim Recordexists As Boolean
        Dim objbAccountTypeBr As bAccountTypeBr
        Dim objdDailyTransaction As dDailytransactions
        Dim objbLien As New bLien
        Dim objbAccountType As New bAccountType
        Dim objbDailyDepTrn As New bDailyDepositTransaction
        Dim dtDailyDep As New DataTable
        Dim objChangeHst As dChangeHistory

        Try


            IsValidForPaymentForSecurity = True
            ' Cleared so that messages from an earlier validation on this instance do not carry
            ' over.
            mvarErrorStr = ""

            blnRetVal = True
            If Not isValidGeneral() Then
                IsValidForPaymentForSecurity = False
                Exit Function
            End If

            '*******************************************************************************
            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0526") & "|"
                blnRetVal = False
            End If
            ' A nonzero pAuto checks the pending queue through IsTransactionAlreadyInQueue. Zero
            ' checks the daily transactions directly. Either way, maturity, withdrawal and close
            ' vouchers are tested in that order, and each later test runs only while blnRetVal is
            ' still True, so Msg0527 is added at most once.
            If pAuto Then
                objdDailyTransaction = New dDailytransactions

                ' This first queue test runs even if the custody check above has already failed.
                ' The two tests after it do not.
                If objdDailyTransaction.IsTransactionAlreadyInQueue(mvarAcno, mvarDepositNumber, VoucherTypesEnum.TermDepositPremOrMaturing, pAuto) Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                    blnRetVal = False
                End If

                If blnRetVal Then
                    If objdDailyTransaction.IsTransactionAlreadyInQueue(mvarAcno, mvarDepositNumber, VoucherTypesEnum.Withdrawal, pAuto) Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                        blnRetVal = False
                    End If
                End If

                If blnRetVal Then
                    If objdDailyTransaction.IsTransactionAlreadyInQueue(mvarAcno, mvarDepositNumber, VoucherTypesEnum.CloseTransaction, pAuto) Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                        blnRetVal = False
                    End If
                End If
                objdDailyTransaction = Nothing
            Else
                objdDailyTransaction = New dDailytransactions
                If objdDailyTransaction.GetRecordByVchTypeAcNoDepNo(mvarAcno, mvarDepositNumber, VoucherTypesEnum.TermDepositPremOrMaturing) Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                    blnRetVal = False
                End If

                If blnRetVal Then
                    If objdDailyTransaction.GetRecordByVchTypeAcNoDepNo(mvarAcno, mvarDepositNumber, VoucherTypesEnum.Withdrawal) Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                        blnRetVal = False
                    End If
                End If

                If blnRetVal Then
                    If objdDailyTransaction.GetRecordByVchTypeAcNoDepNo(mvarAcno, mvarDepositNumber, VoucherTypesEnum.CloseTransaction) Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                        blnRetVal = False
                    End If
                End If
                objdDailyTransaction = Nothing
            End If

            ' A failure here only clears the flag; no message is added at this point.
            If Not IsValidforDepPayment(mvarAcno, mvarDepositNumber) Then blnRetVal = False


            '*******************************************************************************
            If mvarFDRprinted = 0 Then
                objbAccountType = New bAccountType
                Recordexists = objbAccountType.GetRecord(gAccountType(mvarAcno), gAcCurrency(mvarAcno))
                If Recordexists Then
                    If objbAccountType.ReceiptIssue <> 0 And mvarStatus <> 2 Then
                        If objbAccountType.ReceiptPrinting <> 0 Then
                            mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0522") & "|"
                            blnRetVal = False
                        End If
                        'If FDR is printed automatically and this a cumulative type FDR 
                        'This will be eligible for one corrections and interest credit to SB
                        mCumulative = IIf(objbAccountType.SchemeNature = "D", True, False)
                    End If
                End If
                objbAccountType = Nothing
            Else
                objbAccountType = New bAccountType
                Recordexists = objbAccountType.GetRecord(gAccountType(mvarAcno), gAcCurrency(mvarAcno))
                If Recordexists Then
                    mCumulative = IIf(objbAccountType.SchemeNature = "D", True, False)
                End If
                objbAccountType = Nothing
            End If


            objbLien = New bLien

            ' For status 3, lien checks run only when the current deposit's LienForAccount differs
            ' from the old deposit's. If the old deposit has no lien record, the comparison is
            ' made against 0.
            If mvarStatus = 3 Then
                If objbLien.GetRecordAcno(mvarOldAcNo, mvarOldDepositNumber) Then
                    mCorrectionsForAccountNo1 = objbLien.LienForAccount
                End If
                If objbLien.GetRecordAcno(mvarAcno, mvarDepositNumber) Then
                    If Not mCorrectionsForAccountNo1 = objbLien.LienForAccount Then
                        If objbLien.GetTotalLienAmount(mvarAcno, mvarDepositNumber) > 0 Then
                            mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0528") & "|"
                            blnRetVal = False
                        Else
                            dtDailyDep = objbLien.GetDeleted_ReversalList(mvarAcno, mvarDepositNumber)

                            ' With Option Strict Off, a nonzero row count counts as True. Any
                            ' deleted or reversed lien entry that is still listed therefore blocks
                            ' payment.
                            If Not dtDailyDep Is Nothing AndAlso dtDailyDep.Rows.Count Then
                                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0529") & "|"
                                blnRetVal = False
                            End If
                        End If
                    End If
                End If
            Else
                ' For any other status, a positive total lien blocks payment with Msg0528. With no
                ' lien, leftover deleted or reversed lien entries block it with Msg0529.
                If objbLien.GetTotalLienAmount(mvarAcno, mvarDepositNumber) > 0 Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0528") & "|"
                    blnRetVal = False
                Else
                    dtDailyDep = objbLien.GetDeleted_ReversalList(mvarAcno, mvarDepositNumber)
                    If Not dtDailyDep Is Nothing AndAlso dtDailyDep.Rows.Count Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0529") & "|"
                        blnRetVal = False
                    End If
                End If
            End If
            objbLien = Nothing

            '*******************************************************************************
            If mCumulative = True Then
                objbDailyDepTrn = New bDailyDepositTransaction
                ' Cumulative deposits are checked for daily-deposit entries still in SAVED state.
                ' The search runs from a fixed early date up to the branch's current working date,
                ' with this account used as both the first and last account.
                dtDailyDep = objbDailyDepTrn.GetPendingEntriesForAcNo(CDate("01/jan/1991"), CDate(FetchWorkingDate(gBranchCode(Me.Acno))), Me.Acno, Me.Acno, DailyDepEntryStateEnum.SAVED)

                If Not dtDailyDep Is Nothing AndAlso dtDailyDep.Rows.Count Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0530") & "|" & _
                    GetBusinessMessage(BusinessResource.CommonResource, "Msg0531") & "|"
                    blnRetVal = False
                End If
                objbDailyDepTrn = Nothing
            End If
            '*******************************************************************************
            'check if any nominee change is to be authorised
            objChangeHst = New dChangeHistory
            ' A nominee correction still waiting for authorisation adds the same pair of messages,
            ' Msg0530 and Msg0531, as pending daily entries.
            If objChangeHst.IsCorrectionAuthoPending(mvarAcno, mvarDepositNumber, "Nominees") = True Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0530") & "|" & _
                GetBusinessMessage(BusinessResource.CommonResource, "Msg0531") & "|"
                blnRetVal = False
            End If
            objChangeHst = Nothing
            IsValidForPaymentForSecurity = blnRetVal
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForPaymentForSecurity", g_modName)
        Finally
            objbLien = Nothing
            objdDailyTransaction = Nothing
            objbAccountType = Nothing
            dtDailyDep = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes every interest, tax and date figure, in the same order, to the data-layer method of
    ''' the same name and returns its result unchanged. ProvisionDate, InterestPaidDate and
    ''' ProvisionDueDate are typed Object so the caller's value reaches the data layer as given.
    ''' </summary>
    Public Function UpdateDepMasterForIntCalc(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal InterestAmount As Decimal, _
                                      ByVal ProvisionDate As Object, ByVal AccumulateInterest As Decimal, ByVal InterestPaid As Decimal, _
                                      ByVal InterestPaidDate As Object, ByVal FiscalAmount As Decimal, ByVal TaxAmount As Decimal, _
                                    ByVal CummulativeTax As Decimal, ByVal YearlyTax As Decimal, ByVal TDSReceived As Decimal, _
                                    ByVal TDSRecoverable As Decimal, ByVal TdsMaturity As Decimal, ByVal ProvisionDueDate As Object, _
                                     ByVal EnticipatedInterest As Decimal) As Boolean


        Dim objdDepMaster As dDepositmaster
        Try
            objdDepMaster = New dDepositmaster
            Return objdDepMaster.UpdateDepMasterForIntCalc(pAcno, pDepNo, InterestAmount, ProvisionDate, AccumulateInterest, InterestPaid, InterestPaidDate, FiscalAmount, TaxAmount, CummulativeTax, YearlyTax, TDSReceived, TDSRecoverable, TdsMaturity, ProvisionDueDate, EnticipatedInterest)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepMasterForIntCalc", g_modName)
        Finally
            objdDepMaster = Nothing
        End Try
    End Function


End Class
