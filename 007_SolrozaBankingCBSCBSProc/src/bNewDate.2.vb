' Runs day-begin deposit work: it renews fixed deposits that are due for renewal on request on the
' working date, and it passes transaction reversal and cashier and vault reopening through to
' objNewDate. FDRequestRenewal reads the pending deposits through objNewDate and positions
' objDaily.Accounts on each one. It then posts a debit that closes the old deposit and may credit
' pending interest to a payout account. Next it inserts a new deposit master with a fresh
' maturity, rate and provision due date, credits that deposit, and moves liens, distribution
' details and interest payment records across. Each posting works by filling class-level fields
' such as AcNo, Amount, CreditDebit and TrnType and then calling DailyTransaction, so every field
' a posting needs must be set before that call. Errors are rethrown after wrapping by
' LANVOVEXError, except in CashierClos2Open, which returns False instead.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNewDate
	Inherits BusinessCommon
	
    ''' <summary>
    ''' Processes each pending renewal row in turn; a row whose account record is not found, whose
    ''' renewal amount is zero or whose debit posting fails is skipped without stopping the batch.
    ''' </summary>
    Public Sub FDRequestRenewal()
        Dim byteCount As Byte
        Dim intCount As Integer
        ' Keeps the deposit's own interest pattern, read before InitialiseValuesForRenewal,
        ' because it chooses how the new rate is looked up.
        Dim intIntNumber As Short
        ' Set when an interest payment detail exists whose payout account differs from the
        ' deposit's account; together with RenewWithInterest it decides whether pending interest
        ' is credited out.
        Dim isvalid As Boolean
        Dim blnRecordFound As Boolean
        Dim oINT As bInterestPaymentDetail

        Dim dblrenewalPamt As Decimal

        Dim objDeposit As dDepositmaster
        Dim intProvisionFreq As Short

        Dim intNextDepo As Short
        'UPGRADE_NOTE: dtmDateTime was upgraded to dtmDateTime_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim dtmDateTime_Renamed As Object
        Dim rsLien As dLien
        Dim rsLienData As DataTable
        Dim indic As Short
        Dim i As Integer

        Try

            objDeposit = New dDepositmaster

            TrnFieldINI()

            ' An empty or missing result ends the run quietly without an error.
            rsMain = objNewDate.GetRecordsForFDRequestRenewal(WorkingDate)
            If rsMain Is Nothing Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count

            For intCount = 0 To rsMain.Rows.Count - 1
                CurrentRecord = intCount

                RaiseEvent Process("Processing " & rsMain.Rows(intCount).Item("AcNo") & "/" & _
                                        rsMain.Rows(intCount).Item("DepositNumber"), CurrentRecord, TotalRecords)

                ' Yields to the message loop a few times so the Process progress event can repaint
                ' the UI.
                For byteCount = 1 To 3
                    System.Windows.Forms.Application.DoEvents()
                Next

                'Move cursor to Deposit Record...
                If objDaily.Accounts.GetRecord(rsMain.Rows(intCount).Item("AcNo"), rsMain.Rows(intCount).Item("DepositNumber"), 0, 0, True, True) Then
                    With objDaily.Accounts.DepositMaster

                        'Get interest amount to be paid back to customer, it could be Full Deposit Value or Int. Amount only
                        If rsMain.Rows(intCount).Item("RenewWithInterest") = 1 Then
                            dblrenewalPamt = .NetPayable
                        Else
                            ' When InterestIndicator is 2 and no interest is outstanding, nothing
                            ' is subtracted.
                            If .InterestIndicator = 2 And (.InterestAmount - .InterestPaid - .CummulativeTax) <= 0 Then
                                dblrenewalPamt = .NetPayable
                            Else
                                dblrenewalPamt = .NetPayable - (.InterestAmount - .InterestPaid - .CummulativeTax)
                            End If
                            oINT = New bInterestPaymentDetail
                            If oINT.GetRecord(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), True, False) Then
                                isvalid = True
                                ' Interest paid to the deposit's own account stays in the deposit,
                                ' so the full NetPayable is renewed and no separate interest
                                ' credit is posted.
                                If oINT.PayToAcno = .Acno Then
                                    isvalid = False
                                    dblrenewalPamt = .NetPayable
                                End If
                            End If
                        End If

                        intIntNumber = .InterestPattern

                        If dblrenewalPamt <> 0 Then

                            'Intest if fully paid by debit to Indirect
                            AcNo = .Acno
                            ' The debit that closes the old deposit uses principal less part
                            ' withdrawals, not the renewal amount worked out above.
                            Amount = .DepositAmount - .PartWithdrawal
                            DepositNumber = .DepositNumber
                            BranchCode = .BranchCode
                            CreditDebit = TransactionTypeEnum.Debit
                            TrnType = TransactionTypeEnum.Transfer
                            Particulars = "Renewal done on Request"
                            LedgerNumber = objDaily.Accounts.Ledger
                            VoucherType = VoucherTypesEnum.ContraVoucher
                            TransferBatchNumber = 0
                            TDBatchNumber = 0

                            ' If this posting fails, the row is abandoned before anything else is
                            ' written for it.
                            If DailyTransaction(False) = False Then Continue For

                            ' blnFromDayBegin stays True only across the deposit save and the
                            ' interest credit, and is cleared on both the failure path and the
                            ' normal path.
                            objDaily.blnFromDayBegin = True
                            If objDaily.SaveDepositTransaction(CDec(0), False, 0) = False Then
                                objDaily.blnFromDayBegin = False
                                Continue For
                            End If

                            'For FD with Int. Trf Fy Indirect, TDS is not Deducted, So No need to deduct only fully interest is sausfied
                            If Not (Val(rsMain.Rows(intCount).Item("RenewWithInterest") & "") = 1) And isvalid Then 'Indirect Trf for Disccinned FD is allowed only for last fly of Int.. All other non prev renewal / FDDiscontiued cases credit pending interest non cumm FD acc

                                oINT = New bInterestPaymentDetail
                                If oINT.GetRecord(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), True, False) Then
                                    If oINT.PayToAcno <> 0 Then
                                        AcNo = oINT.PayToAcno
                                        ' Credits the same outstanding interest to the payout
                                        ' account; DepositNumber 0 marks it as a plain account
                                        ' posting, and the result of the call is not checked.
                                        Amount = .InterestAmount - .InterestPaid - .CummulativeTax
                                        DepositNumber = 0
                                        BranchCode = .BranchCode
                                        CreditDebit = TransactionTypeEnum.Credit
                                        TrnType = TransactionTypeEnum.Transfer
                                        Particulars = "Interest For Deposit " & .Acno & "/" & .DepositNumber
                                        VoucherType = VoucherTypesEnum.ContraVoucher

                                        DailyTransaction(False)
                                    End If
                                End If
                            End If
                            objDaily.blnFromDayBegin = False

                            ' Re-reads the deposit after the postings so the With block works on
                            ' its saved state; the return value is kept but not tested.
                            blnRecordFound = objDaily.Accounts.GetRecord(rsMain.Rows(intCount).Item("AcNo"), rsMain.Rows(intCount).Item("DepositNumber"), 0, 0, True, True)

                            'Calculate Maturity Amount and Dates for Renewing Deposit...
                            MaturityDate = DateAdd(DateInterval.Day, .RenewalPeriodDays, .MaturityDate)
                            ' The new maturity adds the renewal days and then the renewal months
                            ' to the old maturity. For example, an old maturity of 15 Jan with 0
                            ' days and 12 months gives 15 Jan of the next year.
                            MaturityDate = DateAdd(DateInterval.Month, .RenewalPeriodMonth, MaturityDate)

                            deciRate = 0
                            ' With no pattern on the deposit, the branch account type's pattern is
                            ' used if it is non-zero. The rate is looked up at the old maturity
                            ' date for the renewal amount.
                            If intIntNumber = 0 Then
                                If objDaily.Accounts.AccountTypeBranch.InterestRatePattern Then deciRate = .FindRate(objDaily.Accounts.AccountTypeBranch.InterestRatePattern, .MaturityDate, dblrenewalPamt, .PeriodMonth, .PeriodDays, False)
                            Else
                                deciRate = .FindRate(intIntNumber, .MaturityDate, dblrenewalPamt, .PeriodMonth, .PeriodDays, False)
                            End If

                            ' If no rate is found, the current rate is kept. A higher rate is
                            ' capped at the current rate unless getBankNature is 11.
                            If deciRate = 0 Then
                                deciRate = .InterestRate
                            ElseIf deciRate > .InterestRate And getBankNature <> 11 Then
                                deciRate = .InterestRate
                            End If
                            ' Computes the maturity value of the renewal amount from the old
                            ' maturity to the new one, using the account type's cumulative setting
                            ' and interest rest.
                            MaturityAmount = .GetMaturity(2, Me(rsMain.Rows(intCount).Item("AcNo")), dblrenewalPamt, .RenewalPeriodMonth, .RenewalPeriodDays, .MaturityDate, MaturityDate, deciRate, objDaily.Accounts.AccountType.CummulativeNoncummulative, objDaily.Accounts.AccountType.InterestRest, False, 0, objDaily.Accounts.CurrencyCode, False, True)

                            'Saving Deposit Master for Renewing Deposit...
                            dtmDateTime_Renamed = .MaturityDate
                            ' Resets the master for the new deposit, which is why the values
                            ' needed after this point were copied out beforehand.
                            .InitialiseValuesForRenewal()

                            .Status = 3
                            ' The new deposit takes the next free deposit number under the same
                            ' account.
                            .DepositNumber = objDeposit.GetNextDepositNumber(rsMain.Rows(intCount).Item("AcNo"))
                            .DepositAmount = dblrenewalPamt
                            .DepositDate = dtmDateTime_Renamed
                            .PeriodDays = .RenewalPeriodDays
                            .PeriodMonth = .RenewalPeriodMonth
                            .InterestRate = deciRate
                            .ProvisionDate = dtmDateTime_Renamed

                            ' The provision schedule starts from the month of the new deposit
                            ' date.
                            intNextDepo = Month(dtmDateTime_Renamed)
                            ' Converts the interest frequency into months; monthly and
                            ' not-applicable both use 1, and case 5 maps to 99, which puts the
                            ' provision date at maturity.
                            Select Case .InterestFrequency
                                Case DepositInterestFrequencyEnum.Monthly, DepositInterestFrequencyEnum.NotApplicable
                                    intProvisionFreq = 1
                                Case DepositInterestFrequencyEnum.Quarterly
                                    intProvisionFreq = 3
                                Case DepositInterestFrequencyEnum.HalfYearly
                                    intProvisionFreq = 6
                                Case DepositInterestFrequencyEnum.Yearly
                                    intProvisionFreq = 12
                                Case 5 ' For Final payment
                                    intProvisionFreq = 99
                            End Select

                            ' For these account types, the due date is simply the deposit date
                            ' plus the frequency in months; otherwise it is aligned to calendar
                            ' period ends.
                            If objDaily.Accounts.AccountType.IntOnPartyQtr = 1 And objDaily.Accounts.AccountType.CummulativeNoncummulative = 2 Then
                                If intProvisionFreq = 1 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 1, dtmDateTime_Renamed)
                                ElseIf intProvisionFreq = 3 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 3, dtmDateTime_Renamed)
                                ElseIf intProvisionFreq = 6 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 6, dtmDateTime_Renamed)
                                ElseIf intProvisionFreq = 12 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 12, dtmDateTime_Renamed)
                                ElseIf intProvisionFreq = 99 Then
                                    .ProvisionDueDate = MaturityDate
                                End If
                            Else

                                If intProvisionFreq = 1 Or intProvisionFreq = 3 Then
                                    ' Rounds the month up to the end of its period. For example,
                                    ' with month 5 and quarterly frequency, 5 Mod 3 = 2, so 5 + (3
                                    ' - 2) = 6, giving the last day of June. Month 6 stays 6, and
                                    ' a monthly frequency keeps the same month. The date is built
                                    ' as a day/month-name/year string.
                                    intNextDepo = intNextDepo + (intProvisionFreq - IIf(intNextDepo Mod intProvisionFreq = 0, intProvisionFreq, intNextDepo Mod intProvisionFreq))
                                    .ProvisionDueDate = getLastDayOfMonth(intNextDepo, Val(VB6.Format(dtmDateTime_Renamed, "YYYY"))) & "/" & MonthName(intNextDepo, True) & "/" & VB6.Format(dtmDateTime_Renamed, "YYYY")
                                End If
                                ' Half-yearly: deposits in Jan-Mar fall due on 31 Mar of the same
                                ' year, Apr-Sep on 30 Sep, and Oct-Dec on 31 Mar of the next year.
                                If intProvisionFreq = 6 Then
                                    If intNextDepo >= 1 And intNextDepo < 4 Then
                                        .ProvisionDueDate = "31/Mar/" & VB6.Format(dtmDateTime_Renamed, "YYYY")
                                    ElseIf intNextDepo > 3 And intNextDepo < 10 Then
                                        .ProvisionDueDate = "30/Sep/" & VB6.Format(dtmDateTime_Renamed, "YYYY")
                                    Else
                                        .ProvisionDueDate = "31/Mar/" & Val(VB6.Format(dtmDateTime_Renamed, "YYYY")) + 1
                                    End If
                                End If
                                ' Yearly: Jan-Mar fall due on 31 Mar of the same year, and later
                                ' months on 31 Mar of the next year.
                                If intProvisionFreq = 12 Then
                                    .ProvisionDueDate = "31/Mar/" & VB6.Format(dtmDateTime_Renamed, "YYYY")
                                    If intNextDepo > 3 Then
                                        .ProvisionDueDate = "31/Mar/" & Val(VB6.Format(dtmDateTime_Renamed, "YYYY")) + 1
                                    End If
                                End If
                                If intProvisionFreq = 99 Then
                                    .ProvisionDueDate = MaturityDate
                                End If
                            End If

                            ' A provision due date is never allowed to fall after the new
                            ' maturity.
                            If .ProvisionDueDate > MaturityDate Then
                                .ProvisionDueDate = MaturityDate
                            End If

                            .MaturityAmount = MaturityAmount
                            .MaturityDate = MaturityDate
                            .RenewalDate = WorkingDate
                            .DateOfDeposit = WorkingDate
                            .TotalRenewal += 1
                            ' The new deposit keeps the source row's original deposit date and
                            ' receipt number; a null receipt number becomes an empty string.
                            .OriginalDepoDate = rsMain.Rows(intCount).Item("DepositDate")
                            .OriginalReceiptNo = IIf(IsDBNull(rsMain.Rows(intCount).Item("ReceiptNumber")), "", rsMain.Rows(intCount).Item("ReceiptNumber"))
                            ' Both branches set NoOfRenewal to 99; only when getBankNature is not
                            ' 11 are the renewal instruction and renewal period cleared on the new
                            ' deposit.
                            If getBankNature() = 11 Then
                                .NoOfRenewal = 99
                            Else
                                .NoOfRenewal = 99   '' 0  REMOVED AS IT IS BLOCKING DEPOSIT RENEWAL
                                .RenewInstruction = 0
                                .RenewalPeriodDays = 0
                                .RenewalPeriodMonth = 0
                            End If
                            .ExtConvRenInd = 10
                            ' After the insert, the credit of the renewal amount goes to the new
                            ' deposit number. VoucherType and the batch numbers carry over from
                            ' the earlier debit.
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                            DepositNumber = .DepositNumber
                            AcNo = .Acno
                            BranchCode = .BranchCode
                            CreditDebit = TransactionTypeEnum.Credit
                            TrnType = TransactionTypeEnum.Transfer
                            Amount = dblrenewalPamt
                            Particulars = "Renewal OF " & rsMain.Rows(intCount).Item("DepositNumber") & " for " & .DepositNumber
                            LedgerNumber = objDaily.Accounts.Ledger

                            DailyTransaction(False)

                            ' Liens on the old deposit move to the new one. Rows whose Indicator
                            ' is not 9 (a null counts as 0) get the new deposit number,
                            ' WorkingDate as noting and effective date, and Authorised 0, and are
                            ' saved back together.
                            If .Lien = 1 Then
                                rsLien = New dLien
                                rsLienData = rsLien.GetList(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), Nothing)
                                If rsLienData.Rows.Count > 0 Then
                                    For i = 0 To rsLienData.Rows.Count - 1
                                        indic = IIf(IsDBNull(rsLienData.Rows(i)("Indicator")) = True, 0, rsLienData.Rows(i)("Indicator"))
                                        If indic <> 9 Then
                                            rsLienData.Rows(i)("Authorised") = 0
                                            rsLienData.Rows(i)("NotingDate") = WorkingDate
                                            rsLienData.Rows(i)("EffectiveDate") = WorkingDate
                                            rsLienData.Rows(i)("DepositNumber") = DepositNumber
                                        End If
                                    Next
                                    rsLien.InsertUpdateRecord(rsLienData)
                                End If
                            End If

                            ' Copies distribution details from the old deposit number to the new
                            ' one under the same account.
                            .CopyDistributionDetails(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), .Acno, .DepositNumber, True, True)

                            'set Pattern off
                            oINT = New bInterestPaymentDetail
                            ' Both interest payment detail records of the old deposit, fetched
                            ' with the last argument False and then True, are set to status 9.
                            If oINT.GetRecord(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), True, False) Then
                                oINT.Status = 9
                                oINT.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                            If oINT.GetRecord(.Acno, rsMain.Rows(intCount).Item("DepositNumber"), True, True) Then
                                oINT.Status = 9
                                oINT.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                            oINT = Nothing

                        End If

                    End With
                End If
            Next

            ' Batch numbers are cleared only after the whole loop completes normally.
            TDBatchNumber = 0
            TransferBatchNumber = 0
            Exit Sub

        Catch ex As Exception

            ' Any failure stops the remaining rows and is rethrown after wrapping; the Finally
            ' block still releases rsMain.
            Throw LANVOVEXError(ex, "FDRequestRenewal", gModuleName)
            
        Finally
            'UPGRADE_NOTE: Object rsMain may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            rsMain = Nothing
        End Try

	End Sub
	
	''' <summary>
	''' Passes LastDate and WorkingDate to objNewDate; the function returns True on success and
	''' otherwise raises a wrapped exception, so it never returns False.
	''' </summary>
	Public Function FriTransReversal() As Boolean
        Try

            FriTransReversal = True

            objNewDate.FriTransReversal(LastDate, WorkingDate)

            FriTransReversal = True

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FriTransReversal", gModuleName)

        Finally
            'UPGRADE_NOTE: Object rsMain may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            rsMain = Nothing
        End Try

    End Function
	
	''' <summary>
	''' Uses On Error handling instead of exceptions: any error from the back-end call makes the
	''' function return False and nothing is rethrown.
	''' </summary>
	Public Function CashierClos2Open() As Boolean

        On Error GoTo ErrHandler

        CashierClos2Open = True
        objNewDate.CashierClos2Open(WorkingDate)


        On Error GoTo 0
        Exit Function

ErrHandler:
        CashierClos2Open = False
        'UPGRADE_NOTE: Object rsMain may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        rsMain = Nothing
        Exit Function

    End Function

    ''' <summary>
    ''' Returns whatever objNewDate reports for reopening the vault on WorkingDate and rethrows
    ''' failures after wrapping them.
    ''' </summary>
    Public Function VaultClos2Open() As Boolean

        Try

            Return objNewDate.VaultClos2Open(WorkingDate)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "VaultClos2Open", gModuleName)

        End Try

    End Function

End Class
