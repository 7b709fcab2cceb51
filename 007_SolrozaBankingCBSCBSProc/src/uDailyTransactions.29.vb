' Applies an authorised loan transaction to the loan's master record and its related schedules.
' UpdateLoanTrnFromAutho reads the loan row for the account and records a transaction line through
' objTrans. It then changes that row according to the voucher type (disbursement, debit advice or
' receipt) and updates the repayment or disbursement schedules. Finally it writes the row back.
' Every step reads the class's mvar transaction fields, so these must be filled before the call.
#Region "Imports"

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions
#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon
#Region "Transaction - Attributes and Properties"

#End Region

#Region "Methods for internal task preceded by verification"


    ''' <summary>
    ''' Returns True only when every sub-step reports success. The result is assigned at the end, so
    ''' an early exit, or an exception passed to LANVOVEXError, leaves it False.
    ''' </summary>
    Public Function UpdateLoanTrnFromAutho() As Boolean
        Dim servicechgAmount, CumulatedDisbAmountForSchd, CumulatedRecoveryAmount, InstalmentAmount As Decimal
        Dim InstallmentType As Short
        Dim DueInstalment As Integer
        Dim objAccDetails As bAccountType
        Dim rsLoanDetails As New DataTable
        Dim objLoanDetails As New dLoanDetails
        Dim objLoanRepaymentSch As New bLoanRepaymentsSchedule
        Dim objLoanDisb As New bDisbursementSchedule
        Dim strBankType As Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum
        Dim blnReturnedValue As Boolean
        Try
            ' The bank nature is read once and then picks the branches for service charge,
            ' paid-instalment rounding and OverDue2 further down.
            strBankType = GetBankNature()
            blnReturnedValue = True

            objLoanDetails = New dLoanDetails
            ' Only the first row of the returned table is read or changed; every edit stays in
            ' memory until InsertUpdateRecord writes it back.
            rsLoanDetails = objLoanDetails.GetRecord(mvarAcNo, Nothing)
            If IsNothing(rsLoanDetails) OrElse rsLoanDetails.Rows.Count = 0 Then
                Return False
            End If
            If rsLoanDetails.Rows.Count <> 0 Then
                ' objTrans is a shared field, created here only if an earlier caller has not set
                ' it.
                If objTrans Is Nothing Then
                    objTrans = New dDailytransactions
                End If
                If mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                    ' For other voucher types servicechgAmount keeps its Decimal default of zero.
                    If strBankType = BankNatureEnum.StateCooperative And mvarServicechgAmt <> 0 Then
                        servicechgAmount = mvarAmount + mvarServicechgAmt
                    Else
                        servicechgAmount = mvarAmount
                    End If
                End If
                ' Both amounts passed here are net of mvarClearBalanceForLoanDisb. The entry is
                ' tagged as an authorisation, and its success flag starts the running result.
                blnReturnedValue = objTrans.MakeEntryInTrnLoanDetails(mvarBranchCode, mvarAcNo, mvarAmount - mvarClearBalanceForLoanDisb, servicechgAmount - mvarClearBalanceForLoanDisb, mvarLoanRecPrinciple, mvarLoanRecCharges, mvarLoanRecInterest, mvarLoanRecPenal, mvarLoanDuePrinciple, mvarLoanDueInterest, mvarLoanDueCharges, mvarLoanDuePenal, 0, mvarTrnDate, mvarAuto, TransProcessEnum.Authorisation, Me.LoanDueSilentInterest, Me.LoanDueSilentPenal, 0, Me.InsuranceChg)


                InstalmentAmount = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("InstalmentAmount")), 0, rsLoanDetails.Rows(0).Item("InstalmentAmount"))
                InstallmentType = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("InstallmentType")), 0, rsLoanDetails.Rows(0).Item("InstallmentType"))
                DueInstalment = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DueInstalment")), 0, rsLoanDetails.Rows(0).Item("DueInstalment"))
                'Update Loan Master
                If mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher And mvarCrDr > TransactionNatureEnum.Debit Then

                    ' If Principle is empty or zero and the account type's BankingMethod is
                    ' nonzero, Principle is first seeded from DuePrinciple. For example, with
                    ' DuePrinciple 20000 and a net disbursement of 5000, Principle becomes 25000.
                    If IsDBNull(rsLoanDetails.Rows(0).Item("Principle")) OrElse CDec(rsLoanDetails.Rows(0).Item("Principle")) = 0 Then
                        objAccDetails = New bAccountType
                        objAccDetails.GetRecord(mvarAcType, mvarCurrencyCode)
                        If objAccDetails.BankingMethod <> 0 Then
                            rsLoanDetails.Rows(0).Item("Principle") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DuePrinciple")), 0, rsLoanDetails.Rows(0).Item("DuePrinciple"))
                        End If
                    End If
                    rsLoanDetails.Rows(0).Item("Principle") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("Principle")), 0, rsLoanDetails.Rows(0).Item("Principle")) + mvarAmount - mvarClearBalanceForLoanDisb
                    rsLoanDetails.Rows(0).Item("LastDisbDate") = mvarTrnDate
                End If


                ' A debit advice adds to the loan's charges. Under receivable accounting it goes
                ' to duesilentcharges instead of DueCharges.
                If mvarVoucherType = VoucherTypesEnum.cDebitAdvice And mvarCrDr > TransactionNatureEnum.Debit Then
                    If blnIsReceivableAccounting = True Then
                        rsLoanDetails.Rows(0).Item("duesilentcharges") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("duesilentcharges")), 0, rsLoanDetails.Rows(0).Item("duesilentcharges")) + mvarAmount
                    Else
                        rsLoanDetails.Rows(0).Item("DueCharges") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DueCharges")), 0, rsLoanDetails.Rows(0).Item("DueCharges")) + mvarAmount
                    End If
                End If

                ' A loan receipt adds each recovered part (principal, charges, interest, penal) to
                ' its running total.
                If mvarVoucherType = VoucherTypesEnum.cLoanReceipt And mvarCrDr < TransactionNatureEnum.Credit Then

                    rsLoanDetails.Rows(0).Item("RecPrinciple") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPrinciple")), 0, rsLoanDetails.Rows(0).Item("RecPrinciple")) + mvarLoanRecPrinciple
                    rsLoanDetails.Rows(0).Item("RecCharges") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecCharges")), 0, rsLoanDetails.Rows(0).Item("RecCharges")) + mvarLoanRecCharges
                    rsLoanDetails.Rows(0).Item("RecInterest") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecInterest")), 0, rsLoanDetails.Rows(0).Item("RecInterest")) + mvarLoanRecInterest
                    rsLoanDetails.Rows(0).Item("RecPenal") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPenal")), 0, rsLoanDetails.Rows(0).Item("RecPenal")) + mvarLoanRecPenal

                    ' Late interest received is added to both DueInterest and RecInterest. Raising
                    ' both by the same amount leaves their difference unchanged while the LateInt
                    ' columns record it separately.
                    If mvarLateIntRec > 0 Then
                        rsLoanDetails.Rows(0).Item("LateIntDue") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("LateIntDue")), 0, rsLoanDetails.Rows(0).Item("LateIntDue")) + mvarLateIntDue
                        rsLoanDetails.Rows(0).Item("LateIntRec") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("LateIntRec")), 0, rsLoanDetails.Rows(0).Item("LateIntRec")) + mvarLateIntRec
                        rsLoanDetails.Rows(0).Item("DueInterest") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DueInterest")), 0, rsLoanDetails.Rows(0).Item("DueInterest")) + mvarLateIntRec
                        rsLoanDetails.Rows(0).Item("RecInterest") = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecInterest")), 0, rsLoanDetails.Rows(0).Item("RecInterest")) + mvarLateIntRec
                    End If

                    If mvarAmount >= 0 Then
                        'UPDATE DATAPAID IN LOANREPAYMENTS SCHEDULE FOR SUCCESSFULLY RECOVERED INSTALMENT
                        objLoanRepaymentSch = New bLoanRepaymentsSchedule
                        ' For InstallmentType 0, due and recovered totals include interest, penal
                        ' and charges; for any other type only principal is compared.
                        If InstallmentType = 0 Then
                            CumulatedDisbAmountForSchd = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DuePrinciple")), 0, rsLoanDetails.Rows(0).Item("DuePrinciple")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DueInterest")), 0, rsLoanDetails.Rows(0).Item("DueInterest")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DuePenal")), 0, rsLoanDetails.Rows(0).Item("DuePenal")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DueCharges")), 0, rsLoanDetails.Rows(0).Item("DueCharges"))
                            CumulatedRecoveryAmount = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPrinciple")), 0, rsLoanDetails.Rows(0).Item("RecPrinciple")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecCharges")), 0, rsLoanDetails.Rows(0).Item("RecCharges")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPenal")), 0, rsLoanDetails.Rows(0).Item("RecPenal")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecInterest")), 0, rsLoanDetails.Rows(0).Item("RecInterest"))
                        Else
                            CumulatedDisbAmountForSchd = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("DuePrinciple")), 0, rsLoanDetails.Rows(0).Item("DuePrinciple"))
                            CumulatedRecoveryAmount = IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPrinciple")), 0, rsLoanDetails.Rows(0).Item("RecPrinciple"))
                        End If
                        ' For these two bank natures, paid instalments are recovered principal
                        ' plus interest divided by the instalment and truncated. For example,
                        ' (2500 + 700) / 1000 gives 3.
                        If strBankType = BankNatureEnum.ObvoVia Or strBankType = BankNatureEnum.ELRABEX Then
                            rsLoanDetails.Rows(0).Item("PaidInstalment") = Int((IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPrinciple")), 0, rsLoanDetails.Rows(0).Item("RecPrinciple")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecInterest")), 0, rsLoanDetails.Rows(0).Item("RecInterest"))) / InstalmentAmount)
                        Else
                            ' While recovery has not passed the amount due, the shortfall is
                            ' converted into instalments and subtracted from DueInstalment. Take
                            ' DueInstalment 10, due 5000, recovered 3500 and instalment 1000: the
                            ' shortfall is 1.5 instalments.
                            If CumulatedDisbAmountForSchd >= CumulatedRecoveryAmount Then
                                If strBankType = BankNatureEnum.EVRIREN Then
                                    ' Subtracting before truncating gives Int(8.5) = 8.
                                    rsLoanDetails.Rows(0).Item("PaidInstalment") = Int(DueInstalment - (CumulatedDisbAmountForSchd - CumulatedRecoveryAmount) / InstalmentAmount)
                                ElseIf (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then
                                    ' Rounding the shortfall up gives 10 - 2 = 8.
                                    rsLoanDetails.Rows(0).Item("PaidInstalment") = DueInstalment - Math.Ceiling((CumulatedDisbAmountForSchd - CumulatedRecoveryAmount) / InstalmentAmount)
                                Else
                                    ' Truncating the shortfall gives 10 - 1 = 9.
                                    rsLoanDetails.Rows(0).Item("PaidInstalment") = DueInstalment - Int((CumulatedDisbAmountForSchd - CumulatedRecoveryAmount) / InstalmentAmount)
                                End If
                            ElseIf InstallmentType = 0 Then
                                rsLoanDetails.Rows(0).Item("PaidInstalment") = Int((IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecPrinciple")), 0, rsLoanDetails.Rows(0).Item("RecPrinciple")) + IIf(IsDBNull(rsLoanDetails.Rows(0).Item("RecInterest")), 0, rsLoanDetails.Rows(0).Item("RecInterest"))) / InstalmentAmount)
                            Else
                                ' When recovery runs ahead, the extra is counted as instalments
                                ' beyond DueInstalment. For example, 10 + Int((6500 - 5000) /
                                ' 1000) = 11 when WaivedCommAmount is zero.
                                rsLoanDetails.Rows(0).Item("PaidInstalment") = DueInstalment + Int((CumulatedRecoveryAmount - CumulatedDisbAmountForSchd) / (InstalmentAmount - WaivedCommAmount))
                            End If
                        End If
                        ' The schedule is marked with the receipt net of penal. For Varying
                        ' instalments interest and charges are also removed, and a negative
                        ' remainder marks nothing. For example, 1200 with interest 150, penal 30
                        ' and charges 20 passes 1000 for Varying and 1170 otherwise.
                        If mvarAmount - mvarLoanRecPenal >= 0 Then
                            If Val(rsLoanDetails.Rows(0).Item("InstallmentType") & "") = InstallmentTypeEnum.Varying Then
                                If mvarAmount - (mvarLoanRecInterest + mvarLoanRecPenal + mvarLoanRecCharges) >= 0 Then
                                    objLoanRepaymentSch.MarkPaidDateByTrn(mvarAcNo, mvarAmount - (mvarLoanRecInterest + mvarLoanRecPenal + mvarLoanRecCharges), InstalmentAmount, mvarTrnDate, 0, False)
                                End If
                            Else
                                objLoanRepaymentSch.MarkPaidDateByTrn(mvarAcNo, mvarAmount - mvarLoanRecPenal, InstalmentAmount, mvarTrnDate, 0, False)
                            End If
                        End If
                        'Update OverDue2 every day received
                        If strBankType = BankNatureEnum.EVRIREN Then
                            ' For EVRIREN, OverDue2 is recomputed from the schedule on each
                            ' receipt rather than accumulated.
                            rsLoanDetails.Rows(0).Item("OverDue2") = objLoanDetails.GetAdvanceInstRecAmtFromSchForEMI(mvarAcNo, mvarTrnDate)
                        End If
                    End If
                    'Loan Disbursment
                End If
                ' UpdateDisbursementSchedule runs for every disbursement voucher, whatever the
                ' transaction nature. Because "And" does not short-circuit, it runs even when an
                ' earlier step has already failed.
                If mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                    blnReturnedValue = UpdateDisbursementSchedule() And blnReturnedValue
                End If

                'Update paid amount in loan disbursement schedule table
                If mvarVoucherType = VoucherTypesEnum.cLoanReceipt Then
                    objLoanDisb = New bDisbursementSchedule
                    ' The receipt amount is recorded as used against the disbursement schedule.
                    ' Its result joins the running flag in the same non-short-circuit way.
                    blnReturnedValue = objLoanDisb.UpdateUsedAmountInSchd(mvarAcNo, mvarTrnDate, mvarAmount) And blnReturnedValue
                End If
                ' This single write saves every column change made above, so nothing reaches the
                ' loan record unless this step runs.
                blnReturnedValue = objLoanDetails.InsertUpdateRecord(rsLoanDetails) And blnReturnedValue
                UpdateLoanTrnFromAutho = blnReturnedValue
            End If
            rsLoanDetails = Nothing
            objLoanRepaymentSch = Nothing
            objLoanDetails = Nothing
            objLoanDisb = Nothing

        Catch ex As Exception
            ' Errors are logged rather than rethrown, so the caller sees only the False result.
            LANVOVEXError(ex, "UpdateLoanTrnFromAutho", g_modName)
        End Try
    End Function


#End Region


End Class
