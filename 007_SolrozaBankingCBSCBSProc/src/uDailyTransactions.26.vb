' Reverses the effect of a deleted loan or recurring-deposit transaction on the stored account
' records. DeleteLoanTransaction loads the account through Accounts and the transaction's loan row
' through bTrnLoanDetails. It then undoes the recovered, due and silent-due amounts according to
' voucher type and bank nature, saves the loan details through SaveLoanDetails, and re-adjusts the
' repayment and disbursement schedules before saving the row as Deleted. For a cash-part loan
' entry it repeats this for every linked journal row fetched by transaction code and batch number.
' DeleteRDTransactions either cancels an RD account or rolls back one instalment, then saves the
' deposit master.
Imports System.Configuration

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' mSerChgAmt is only read when deleting a disbursement under the
    ''' Bank_Union_Cooperative_Multiplic nature, where it is reversed together with the disbursed
    ''' amount. Every path that leaves through Exit Function returns False, because the function's
    ''' own return variable is never assigned; only the Return statements yield lRetVal.
    ''' </summary>
    Private Function DeleteLoanTransaction(Optional ByVal mSerChgAmt As Decimal = 0) As Boolean
        Dim lRetVal As Boolean
        Dim objTrnLoanDetails As New bTrnLoanDetails

        ' lDue and lDeposit hold the totals compared when recomputing PaidInstalment, so they are
        ' reset on each pass.
        Dim lDue, lDeposit As Decimal
        Dim objDisbSchd As New bDisbursementSchedule
        Dim rsTrnDeletion As DataTable
        Dim drTrnDeletion As DataRow
        ' objDaily is created only when the loan row is missing and the voucher is an interest,
        ' service-charge or penal debit.
        Dim objDaily As dDailytransactions

        Try
            lRetVal = True

            objTrnLoanDetails = New bTrnLoanDetails
            objDisbSchd = New bDisbursementSchedule

            ' Initialise Accounts and then Loan details
            If Accounts Is Nothing Then Accounts = New bAccounts

            '========if the delete transaction action is for deleting the cash part for loan journal entry
            '           then we need to first fetch all the journal entry records that are linked to this
            '           cash transaction based on the Transaction Code
            '           After getting these records, we need to delete all of them - the code to delete for
            '           each of the linked journal entry record is same as the Else part of the Block as the
            '           case for Journal entry with Cash part also is same

            If BranchCode <> TransactionCode And VoucherType = VoucherTypesEnum.CashOBLoanEntry And VoucherTakenFrom = ModuleTypesEnum.LoanModule And GetBankNature() <> BankNatureEnum.Investment And GetBankNature() <> BankNatureEnum.Bank_Union_Cooporative Then

                ' This block runs only for a cash loan entry taken from the loan module, where
                ' BranchCode differs from TransactionCode and the bank nature is neither
                ' Investment nor Bank_Union_Cooporative. The rows come from
                ' GetRSForLoanFromTrnDeletionForCash, keyed by TransactionCode and TDBatchNumber,
                ' and each row is one linked journal entry to undo.
                rsTrnDeletion = GetRSForLoanFromTrnDeletionForCash(TransactionCode, TDBatchNumber)

                ' When no linked rows are found, control falls through to the general path below
                ' and works on mvarAcNo and this object's own TrnDate, Auto_Renamed and
                ' BranchCode.
                If rsTrnDeletion.Rows.Count <> 0 And VoucherType = VoucherTypesEnum.CashOBLoanEntry Then
                    ' Each row reloads Accounts for its own Acno, so the loan details being
                    ' changed always belong to that row's account.
                    For Each drTrnDeletion In rsTrnDeletion.Rows
                        '============== this has to be executed for each of the journal of the Cash part

                        If Accounts.GetRecord(drTrnDeletion("Acno"), Nothing, 0, 0, True, True) Then
                            With objTrnLoanDetails
                                ' The loan transaction row is located by the row's TrnDate, Auto
                                ' and BranchCode. It is marked Deleted here, but it is only
                                ' written after the schedules have been adjusted.
                                If .GetRecord(drTrnDeletion("TrnDate"), drTrnDeletion("Auto"), drTrnDeletion("BranchCode")) Then
                                    .Status = TransactionStatusEnum.Deleted

                                    With Accounts.LoanDetails
                                        If VoucherType = VoucherTypesEnum.CashOBLoanEntry Then
                                            .RecPrinciple = .RecPrinciple - objTrnLoanDetails.RecPrinciple
                                            .RecCharges = .RecCharges - objTrnLoanDetails.RecCharges
                                            .RecInterest = .RecInterest - objTrnLoanDetails.RecInterest
                                            .RecPenal = .RecPenal - objTrnLoanDetails.RecPenal
                                            ' Int truncates, so an Amount of 1250 against an
                                            ' InstalmentAmount of 500 removes 2 instalments, not
                                            ' 2.5. This value is replaced a few lines later by the
                                            ' recomputation from totals.
                                            .PaidInstalment = .PaidInstalment - Int(drTrnDeletion("Amount") / .InstalmentAmount)

                                            'Delete Transaction for Interest Applied transaction
                                            'Change the Amount to be recovered in the Account Master

                                            If GetBankNature() = BankNatureEnum.CommercialBank AndAlso .RecInterest > 0 Then
                                                ' Only commercial banks revert the interest-applied
                                                ' amount, and only while some recovered interest
                                                ' remains after the subtraction above.
                                                objTrnLoanDetails.RevertIntAppAmt(mvarAcNo, .RecInterest)
                                            End If

                                            ' Silent dues, due amounts and the account master's
                                            ' Ind7 fields are touched only when the account's
                                            ' debit interest indicator is Recovery.
                                            If Accounts.AccountMaster.InterestIndDr = InterestIndEnum.Recovery Then
                                                ' For the Investment and Bank_Union_Cooporative
                                                ' natures, or when the BankShortName app setting
                                                ' matches the literal checked here, the recovered
                                                ' amounts go back into silent dues. Charges exclude
                                                ' the insurance charge. Every other bank restores
                                                ' only the row's own silent interest and penal, and
                                                ' leaves silent charges alone.
                                                If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                                    .DueSilentInterest = .DueSilentInterest + objTrnLoanDetails.RecInterest
                                                    .DueSilentPenal = .DueSilentPenal + objTrnLoanDetails.RecPenal
                                                    .DueSilentCharges = .DueSilentCharges + objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg
                                                Else
                                                    .DueSilentInterest = .DueSilentInterest + objTrnLoanDetails.DueSilentInterest
                                                    .DueSilentPenal = .DueSilentPenal + objTrnLoanDetails.DueSilentPenal
                                                End If
                                                ' Due amounts and Ind7 totals are rebuilt only when
                                                ' the original transaction was a debit or a cash
                                                ' deposit.
                                                If CrDr = TransactionNatureEnum.Debit OrElse CrDr = TransactionNatureEnum.CashDeposit Then
                                                    If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                                        .DuePenal = .DuePenal - objTrnLoanDetails.RecPenal
                                                        .DueInterest = .DueInterest - objTrnLoanDetails.RecInterest
                                                        .DueCharges = .DueCharges - (objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg)
                                                    Else
                                                        ' Outside the special natures, the recovered and
                                                        ' silent parts together are taken off the dues.
                                                        ' Recovered interest is also reduced a second time
                                                        ' by the row's silent interest.
                                                        .DuePenal = .DuePenal - (objTrnLoanDetails.RecPenal + objTrnLoanDetails.DueSilentPenal)
                                                        .DueInterest = .DueInterest - (objTrnLoanDetails.RecInterest + objTrnLoanDetails.DueSilentInterest)
                                                        Accounts.LoanDetails.RecInterest = Accounts.LoanDetails.RecInterest - objTrnLoanDetails.DueSilentInterest
                                                    End If
                                                    ' This test also includes BankGroup, unlike the two
                                                    ' tests above. A BankGroup bank therefore keeps its
                                                    ' due and silent-due values from the general rule,
                                                    ' yet still moves the full recovered interest,
                                                    ' penal, charges and insurance into the account
                                                    ' master.
                                                    If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse GetBankNature() = BankNatureEnum.BankGroup OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                                        Accounts.AccountMaster.InterestInd7 = Accounts.AccountMaster.InterestInd7 + objTrnLoanDetails.RecInterest
                                                        Accounts.AccountMaster.PenalInterestInd7 = Accounts.AccountMaster.PenalInterestInd7 + objTrnLoanDetails.RecPenal
                                                        Accounts.AccountMaster.UnrecoverCharg = Accounts.AccountMaster.UnrecoverCharg + objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg
                                                        Accounts.AccountMaster.InsuranceChg = Accounts.AccountMaster.InsuranceChg + objTrnLoanDetails.InsuranceChg
                                                    Else
                                                        Accounts.AccountMaster.InterestInd7 = Accounts.AccountMaster.InterestInd7 + objTrnLoanDetails.DueSilentInterest
                                                        Accounts.AccountMaster.PenalInterestInd7 = Accounts.AccountMaster.PenalInterestInd7 + objTrnLoanDetails.DueSilentPenal
                                                    End If

                                                    ' The account master is saved only inside the debit
                                                    ' or cash-deposit branch. Silent-due changes made
                                                    ' outside it reach storage only through
                                                    ' SaveLoanDetails.
                                                    Accounts.AccountMaster.InsertUpdateRecord(DataUpdateEnum.InsertUpdate)
                                                End If
                                            End If

                                            ' For multiple-instalment loans every component counts
                                            ' toward the comparison; for other loans only
                                            ' principal is compared.
                                            If .InstallmentType = LoanInstallMentTypeEnum.Multiple Then
                                                lDue = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                                lDeposit = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                            Else
                                                lDue = .DuePrinciple
                                                lDeposit = .RecPrinciple
                                            End If
                                            ' PaidInstalment is rebuilt from the gap between dues
                                            ' and deposits. For example, with DueInstalment 5,
                                            ' InstalmentAmount 500, lDue 1500 and lDeposit 1000,
                                            ' it becomes 5 - 500/500 = 4. If lDeposit were 2000
                                            ' instead, it becomes 5 + 1 = 6. The division is not
                                            ' truncated, so fractional counts are possible.
                                            If lDue >= lDeposit Then
                                                .PaidInstalment = .DueInstalment - ((lDue - lDeposit) / .InstalmentAmount)
                                            Else
                                                .PaidInstalment = .DueInstalment + ((lDeposit - lDue) / .InstalmentAmount)
                                            End If

                                            ' The loan details must be saved before the schedules
                                            ' are unmarked; a failed save leaves the schedules and
                                            ' the transaction row untouched.
                                            If Not SaveLoanDetails() Then Exit Function

                                            ' The schedules are adjusted with the Acno, TrnDate
                                            ' and Amount of the current row.
                                            .UnMarkPaidDateInRepaySchd(drTrnDeletion("Acno"), drTrnDeletion("Amount"), .InstalmentAmount)
                                            ' Disbursement schedule usage is reversed for the
                                            ' row's own account, date and amount.
                                            objDisbSchd.ReverseUsedAmtInSchd(drTrnDeletion("Acno"), drTrnDeletion("TrnDate"), drTrnDeletion("Amount"))
                                            objTrnLoanDetails.InsertUpdateRecord(DataUpdateEnum.InsertUpdate)
                                        End If
                                    End With
                                Else
                                    lRetVal = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0418")
                                    Exit Function
                                End If
                            End With
                        Else
                            lRetVal = False
                            ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0401")
                            Exit Function
                        End If
                    Next
                    ' Once linked rows were found, the function returns here and never reaches the
                    ' general path, even when the rows were all processed.
                    Return lRetVal
                End If
            End If

            '===================================================================
            'this part for other loan part of the journal entry and other purpose
            '                            than for loan cash part
            '===================================================================

            If Accounts.GetRecord(mvarAcNo, Nothing, 0, 0, True, True) Then

                With objTrnLoanDetails
                    ' Here the loan transaction row is looked up with this object's own TrnDate,
                    ' Auto_Renamed and BranchCode. When it is missing, only interest, charge and
                    ' penal debit vouchers have an alternative path further down.
                    If .GetRecord(TrnDate, Auto_Renamed, BranchCode) Then
                        .Status = TransactionStatusEnum.Deleted

                        With Accounts.LoanDetails
                            ' The cash-entry reversal repeats the per-row logic above, but it uses
                            ' this object's Amount, AcNo and TrnDate instead of a fetched row's
                            ' values.
                            If VoucherType = VoucherTypesEnum.CashOBLoanEntry Then
                                .RecPrinciple = .RecPrinciple - objTrnLoanDetails.RecPrinciple
                                .RecCharges = .RecCharges - objTrnLoanDetails.RecCharges
                                .RecInterest = .RecInterest - objTrnLoanDetails.RecInterest
                                .RecPenal = .RecPenal - objTrnLoanDetails.RecPenal
                                ' Int again truncates the instalment count. The value is
                                ' overwritten by the due-versus-deposit recomputation that
                                ' follows.
                                .PaidInstalment = .PaidInstalment - Int(Amount / .InstalmentAmount)

                                'Delete Transaction for Interest Applied transaction
                                'Change the Amount to be recovered in the Account Master

                                If GetBankNature() = BankNatureEnum.CommercialBank AndAlso .RecInterest > 0 Then
                                    objTrnLoanDetails.RevertIntAppAmt(mvarAcNo, .RecInterest)
                                End If

                                If Accounts.AccountMaster.InterestIndDr = InterestIndEnum.Recovery Then

                                    If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                        .DueSilentInterest = .DueSilentInterest + objTrnLoanDetails.RecInterest
                                        .DueSilentPenal = .DueSilentPenal + objTrnLoanDetails.RecPenal
                                        .DueSilentCharges = .DueSilentCharges + objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg
                                    Else
                                        .DueSilentInterest = .DueSilentInterest + objTrnLoanDetails.DueSilentInterest
                                        .DueSilentPenal = .DueSilentPenal + objTrnLoanDetails.DueSilentPenal
                                    End If
                                    If CrDr = TransactionNatureEnum.Debit OrElse CrDr = TransactionNatureEnum.CashDeposit Then
                                        If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                            .DuePenal = .DuePenal - objTrnLoanDetails.RecPenal
                                            .DueInterest = .DueInterest - objTrnLoanDetails.RecInterest
                                            .DueCharges = .DueCharges - (objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg)
                                        Else
                                            .DuePenal = .DuePenal - (objTrnLoanDetails.RecPenal + objTrnLoanDetails.DueSilentPenal)
                                            .DueInterest = .DueInterest - (objTrnLoanDetails.RecInterest + objTrnLoanDetails.DueSilentInterest)
                                            Accounts.LoanDetails.RecInterest = Accounts.LoanDetails.RecInterest - objTrnLoanDetails.DueSilentInterest
                                        End If
                                        If GetBankNature() = BankNatureEnum.Investment OrElse GetBankNature() = BankNatureEnum.Bank_Union_Cooporative OrElse GetBankNature() = BankNatureEnum.BankGroup OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "RCBL" Then
                                            Accounts.AccountMaster.InterestInd7 = Accounts.AccountMaster.InterestInd7 + objTrnLoanDetails.RecInterest
                                            Accounts.AccountMaster.PenalInterestInd7 = Accounts.AccountMaster.PenalInterestInd7 + objTrnLoanDetails.RecPenal
                                            Accounts.AccountMaster.UnrecoverCharg = Accounts.AccountMaster.UnrecoverCharg + objTrnLoanDetails.RecCharges - objTrnLoanDetails.InsuranceChg
                                            Accounts.AccountMaster.InsuranceChg = Accounts.AccountMaster.InsuranceChg + objTrnLoanDetails.InsuranceChg
                                        Else
                                            Accounts.AccountMaster.InterestInd7 = Accounts.AccountMaster.InterestInd7 + objTrnLoanDetails.DueSilentInterest
                                            Accounts.AccountMaster.PenalInterestInd7 = Accounts.AccountMaster.PenalInterestInd7 + objTrnLoanDetails.DueSilentPenal
                                        End If

                                        Accounts.AccountMaster.InsertUpdateRecord(DataUpdateEnum.InsertUpdate)
                                    End If
                                End If

                                If .InstallmentType = LoanInstallMentTypeEnum.Multiple Then
                                    lDue = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                    lDeposit = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                Else
                                    lDue = .DuePrinciple
                                    lDeposit = .RecPrinciple
                                End If
                                If lDue >= lDeposit Then
                                    .PaidInstalment = .DueInstalment - ((lDue - lDeposit) / .InstalmentAmount)
                                Else
                                    .PaidInstalment = .DueInstalment + ((lDeposit - lDue) / .InstalmentAmount)
                                End If

                                ' Schedules are changed only after the loan details are stored,
                                ' which keeps them from diverging when the save fails.
                                If Not SaveLoanDetails() Then Exit Function

                                .UnMarkPaidDateInRepaySchd(AcNo, Amount, .InstalmentAmount)
                                objDisbSchd.ReverseUsedAmtInSchd(AcNo, TrnDate, Amount)
                            End If

                        End With

                        ' A contra repayment being deleted adds the row's recovered amounts back,
                        ' rather than subtracting them as the cash case does.
                        If VoucherType = VoucherTypesEnum.ContraLoanRepayment Then
                            With Accounts.LoanDetails
                                .RecPrinciple = .RecPrinciple + objTrnLoanDetails.RecPrinciple
                                .RecCharges = .RecCharges + objTrnLoanDetails.RecCharges
                                .RecInterest = .RecInterest + objTrnLoanDetails.RecInterest
                                .RecPenal = .RecPenal + objTrnLoanDetails.RecPenal
                                .PaidInstalment = .PaidInstalment + Int(Amount / .InstalmentAmount)
                            End With


                            If Not SaveLoanDetails() Then Exit Function

                            ' Paid dates are re-marked for the amount net of penal, and only when
                            ' that is not negative. For example, an Amount of 1000 with a RecPenal
                            ' of 150 marks 850 against the repayment schedule.
                            If Amount - objTrnLoanDetails.RecPenal >= 0 Then
                                Accounts.LoanDetails.MarkPaidDateInRepaySchd(AcNo, Amount - objTrnLoanDetails.RecPenal, Accounts.LoanDetails.InstalmentAmount, mvarTrnDate, 0, False)
                            End If

                            ' Disbursement usage is re-applied with mvarTrnDate and mvarAmount,
                            ' the current values of this transaction.
                            objDisbSchd.UpdateUsedAmountInSchd(AcNo, mvarTrnDate, mvarAmount)
                        End If

                        If VoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then

                            ' Under this nature the service charge was disbursed together with the
                            ' principal, so both are removed. For example, an Amount of 10000 with
                            ' an mSerChgAmt of 200 lowers Principle by 10200 and reverses 10200 in
                            ' the schedule.
                            If GetBankNature() = BankNatureEnum.Bank_Union_Cooperative_Multiplic Then
                                With Accounts.LoanDetails
                                    .Principle = .Principle - (Amount + mSerChgAmt)
                                    ' LastDisbDate is cleared to DBNull only when principal lands
                                    ' exactly on zero; any remainder keeps the old date.
                                    If .Principle = 0 Then .LastDisbDate = DBNull.Value
                                    If Not SaveLoanDetails() Then Exit Function
                                    ReverseDisbEffectsInSchd(AcNo, Amount + mSerChgAmt)
                                End With
                            Else
                                With Accounts.LoanDetails
                                    ' Other natures reverse only the disbursed Amount.
                                    .Principle = .Principle - Amount
                                    If .Principle = 0 Then .LastDisbDate = DBNull.Value
                                    If Not SaveLoanDetails() Then Exit Function
                                    ReverseDisbEffectsInSchd(AcNo, Amount)
                                End With


                            End If
                        End If

                        If VoucherType = VoucherTypesEnum.DrMarginMoneLoanEntry Then
                            With Accounts.LoanDetails
                                ' Deleting a debit margin-money entry adds the amount back to
                                ' principal and then rebuilds the disbursement schedule.
                                .Principle = .Principle + Amount
                                If Not SaveLoanDetails() Then Exit Function
                                UpdateDisbursementSchedule()
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.LoanServiceChargesEntry Then
                            With Accounts.LoanDetails
                                ' Deleting a service-charge, interest or penal debit lowers the
                                ' matching due amount by the full Amount. Each block saves on its
                                ' own, so a failure stops the remaining steps and the transaction
                                ' row is not saved.
                                .DueCharges = .DueCharges - Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.LoanInterestDebit Then
                            With Accounts.LoanDetails
                                .DueInterest = .DueInterest - Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.LoanPenalChargesEntry Then
                            With Accounts.LoanDetails
                                .DuePenal = .DuePenal - Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.CrMarginMoneyLoanEntry Then
                            With Accounts.LoanDetails
                                ' Deleting a credit margin-money entry raises due interest, while
                                ' postage and penal-interest entries raise due charges and due
                                ' penal respectively.
                                .DueInterest = .DueInterest + Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.PostageChargesEntry Then
                            With Accounts.LoanDetails
                                .DueCharges = .DueCharges + Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        If VoucherType = VoucherTypesEnum.PenalInterestChargesEntry Then
                            With Accounts.LoanDetails
                                .DuePenal = .DuePenal + Amount
                                If Not SaveLoanDetails() Then Exit Function
                            End With
                        End If

                        ' The loan transaction row, now marked Deleted, is written only after
                        ' every voucher-specific adjustment has been saved.
                        objTrnLoanDetails.InsertUpdateRecord(DataUpdateEnum.InsertUpdate)

                    ElseIf VoucherType = VoucherTypesEnum.LoanInterestDebit Or VoucherType = VoucherTypesEnum.LoanServiceChargesEntry _
            Or VoucherType = VoucherTypesEnum.LoanPenalChargesEntry Then
                        ' Without a loan transaction row, these three voucher types update the
                        ' Ind7 figures through dDailytransactions, passing the Ind7TypeEnum that
                        ' matches the voucher. lRetVal stays True on this path.
                        objDaily = New dDailytransactions()
                        If VoucherType = VoucherTypesEnum.LoanServiceChargesEntry Then objDaily.UpdateLoanDetForInd7Int(AcNo, Amount, Ind7TypeEnum.Charges)
                        If VoucherType = VoucherTypesEnum.LoanInterestDebit Then objDaily.UpdateLoanDetForInd7Int(AcNo, Amount, Ind7TypeEnum.Interest)
                        If VoucherType = VoucherTypesEnum.LoanPenalChargesEntry Then objDaily.UpdateLoanDetForInd7Int(AcNo, Amount, Ind7TypeEnum.Penal)
                    Else
                        ' Any other voucher type without a loan transaction row fails with
                        ' Trn0418.
                        lRetVal = False
                        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0418")
                        Exit Function
                    End If

                End With

            Else
                lRetVal = False
                ' An account that cannot be loaded fails with Trn0401, and no loan data is
                ' changed.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0401")
            End If
            ' These references are released only when the method reaches its end; the early exits
            ' skip this step.
            objTrnLoanDetails = Nothing
            objDisbSchd = Nothing
        Catch ex As Exception
            ' Exceptions are rethrown wrapped with the method name and module name, so callers see
            ' a single error type from every failing step.
            Throw LANVOVEXError(ex, "DeleteLoanTransaction", g_modName)
        End Try
        Return lRetVal
    End Function

    ''' <summary>
    ''' This is the single save point for Accounts.LoanDetails. On failure it sets ErrorStr to
    ''' Trn0417 and returns False, and each caller then leaves through Exit Function.
    ''' </summary>
    Private Function SaveLoanDetails() As Boolean
        If Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.InsertUpdate) Then Return True
        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0417")
        Return False
    End Function

    ''----------------------------------------------------------------------------------------------------
    '   Deleting recurring deposit transaction
    ''----------------------------------------------------------------------------------------------------
    Private Function DeleteRDTransactions() As Boolean
        ' r_ConfRec starts True and becomes False on any check failure. When the checks pass, it
        ' is replaced by the result of the deposit master save.
        Dim r_ConfRec As Boolean
        Dim mCount, mCountConf As Integer
        Dim objDeposit As New dDailytransactions
        Dim mPrevDate = Nothing
        Try
            r_ConfRec = True

            objDeposit = New dDailytransactions
            ' Initialise Accounts and then RD Master
            If Accounts Is Nothing Then Accounts = New bAccounts

            ' The account is loaded together with its deposit number, so Accounts.DepositMaster
            ' refers to that specific RD deposit.
            If Accounts.GetRecord(AcNo, DepositNumber, 0, 0, True, True) Then
                With Accounts.DepositMaster
                    If VoucherType = VoucherTypesEnum.RDInstalmentDelete Then
                        ' Cancelling an RD is blocked while any unauthorised record for this
                        ' account and Auto_Renamed exists.
                        mCount = objDeposit.GetCountofRDRecords(BranchCode, AcNo, Auto_Renamed, AuthoriseStatusEnum.Unauthorised)

                        If mCount > 0 Then
                            r_ConfRec = False
                            ' Messages are appended to ErrorStr, so an account with both
                            ' unauthorised and confirmed records reports both Trn0419 and Trn0517.
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0419")
                        End If

                        mCountConf = objDeposit.GetCountofRDRecords(BranchCode, AcNo, Auto_Renamed, AuthoriseStatusEnum.Confirmed)

                        If mCountConf > 0 Then
                            r_ConfRec = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0517")
                        End If

                        ' The status changes to Cancelled only when both counts are zero;
                        ' otherwise r_ConfRec is False and nothing is saved.
                        If mCount = 0 And mCountConf = 0 Then
                            .Status = DepositTypeEnum.Cancelled
                        End If

                    ElseIf VoucherType = VoucherTypesEnum.RDInstallment Then
                        ' Deleting one instalment lowers the deposited total by Amount.
                        ' PaidInstallment drops by the truncated count, so an Amount of 250 with
                        ' an InstallmentAmount of 100 removes 2 instalments.
                        .DepositAmount = .DepositAmount - Amount
                        .PaidInstallment = .PaidInstallment - Int(Amount / .InstallmentAmount)
                        ' The count uses Authorised converted to AuthoriseStatusEnum. The paid
                        ' date is moved back only when that count is zero.
                        mCount = objDeposit.GetCountofRDRecords(BranchCode, AcNo, Auto_Renamed, CType(Authorised, AuthoriseStatusEnum))
                        If mCount = 0 Then
                            ' The last paid date falls back to the previous instalment date before
                            ' TrnDate, or becomes Nothing when no such date exists.
                            mPrevDate = objDeposit.GetPreviousInstPaidDate(AcNo, DepositNumber, TrnDate)

                            If Not IsDateNull(mPrevDate) Then
                                .InstallmentPaidDate = mPrevDate
                            Else
                                .InstallmentPaidDate = Nothing
                            End If
                        End If

                    End If

                    ' When the checks above pass, the return value becomes the save result.
                    If r_ConfRec Then r_ConfRec = .InsertUpdateRecord(DataUpdateEnum.InsertUpdate)
                End With
            Else
                r_ConfRec = False
                ' When the account or deposit cannot be loaded, the method fails with Trn0518 and
                ' no deposit data is changed.
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0518")
            End If
            ' objDeposit is released only when no exception occurs.
            objDeposit = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRDTransactions", g_modName)
        End Try
        ' Any exception is wrapped with this method and module name and rethrown to the caller.
        Return r_ConfRec
    End Function


End Class
