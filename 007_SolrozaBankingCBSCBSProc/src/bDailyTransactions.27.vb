' Handles the loan side of a daily transaction. It records a loan transaction detail row, adds
' repayments or disbursements to the loan master, recomputes paid instalments, and checks a
' disbursement amount against the schedule, drawing power and allotment limits.
' UpdateLoanTranasaction and isValidLoanDisbAmount read transaction state held in class members
' such as AcNo, Amount, CrDr, VoucherType, TrnProcessType and the mvarLoanRec breakup fields, so
' these must be set before either is called. isValidLoanDisbAmount reports failures by appending
' resource messages to ErrorStr instead of throwing. Two public methods fetch reversal lists
' through dDailytransactions, and every method wraps exceptions with LANVOVEXError and rethrows
' them.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon



#Region "Internal Procedures"

#End Region

#Region "Functions and procedures"
    Private Function UpdateLoanTranasaction() As Boolean
        Dim NewLoanDetail As New bTrnLoanDetails
        Dim bRetVal As Boolean
        Dim DueAmount As Decimal, RecAmount As Decimal
        Try
            bRetVal = False
            ' The function result starts as True, so the early exit below and every path that
            ' skips the master update report success; only when the loan master path runs is the
            ' result replaced by the outcome of its last step.
            UpdateLoanTranasaction = True


            ' Vouchers from the CGTMSE and CGTMSEClaim modules leave the loan tables untouched and
            ' return True.
            If VoucherTakenFrom = EnumClass.ModuleTypesEnum.CGTMSE Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.CGTMSEClaim Then
                Exit Function
            End If
            'TRANSACTION UPDATES IN LOAN TRANSACTION TABLE                        
            If (VoucherType = EnumClass.VoucherTypesEnum.ReceiptLoanRepay Or VoucherType = EnumClass.VoucherTypesEnum.Loanac Or VoucherType = EnumClass.VoucherTypesEnum.ODAc) _
                    And TrnType <> 23 Then
                'FOLLOWING CONDITION IS ADDED AS TR OF LOAN INTEREST DONE FROM LOAN A/C from Procesing fee received from batch 
                NewLoanDetail = New bTrnLoanDetails
                With NewLoanDetail
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .DailyAuto = TrnAuto
                    .TrnDate = TrnDate
                    ' A debit-side (CrDr greater than Credit) loan account voucher is booked as
                    ' principal, except for Brb bank nature with TrnType 15, where the amount goes
                    ' to due charges instead.
                    If CrDr > EnumClass.TransactionNatureEnum.Credit AndAlso VoucherType = EnumClass.VoucherTypesEnum.Loanac Then
                        If _BankNature = EnumClass.BankNatureEnum.Brb And TrnType = 15 Then
                            .DueCharges = Amount
                        Else
                            .Principle = Amount
                        End If
                    End If
                    ' Repayment receipts carry the component breakup already held in the class
                    ' fields; the same values are added to the loan master further down.
                    If VoucherType = EnumClass.VoucherTypesEnum.ReceiptLoanRepay Then
                        .RecCharges = mvarLoanRecCharges
                        .RecInterest = mvarLoanRecInterest
                        .RecPenal = mvarLoanRecPenal
                        .RecPrinciple = mvarLoanRecPrinciple
                    End If
                    ' Late interest values are copied only when some late interest was recovered;
                    ' otherwise the detail row keeps its defaults.
                    If mvarLateIntRec <> 0 Then
                        .LateIntDue = mvarLateIntDue
                        .LateIntRec = mvarLateIntRec
                    End If
                    ' The detail row is inserted only when an online transaction is authorised;
                    ' for other process types and for offline posting the insert is skipped and
                    ' counted as success, so the master update test below can still pass.
                    If TrnProcessType = EnumClass.TransProcessEnum.Authorisation And Not PostOffLine Then
                        bRetVal = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    Else
                        bRetVal = True
                    End If
                    ' Under VB precedence this reads (authorised And not a terminal replica) Or
                    ' PostOffLine, so offline postings update the master even though no detail row
                    ' was inserted for them here.
                    If bRetVal = True And (TrnProcessType = EnumClass.TransProcessEnum.Authorisation And Not mvarOffLineInd = EnumClass.OffLineIndEnum.TerminalReplica Or PostOffLine) Then
                        ' Reuses Accounts.LoanDetails if it is already loaded and creates it only
                        ' when absent; GetRecord then loads the current master totals that the
                        ' increments below build on.
                        If IsNothing(Accounts.LoanDetails) Then Accounts.LoanDetails = New bLoanDetails
                        If Accounts.LoanDetails.GetRecord(AcNo) Then
                            ' Credit side: a repayment receipt adds each received component to its
                            ' running total on the master.
                            If CrDr <= EnumClass.TransactionNatureEnum.Credit Then
                                Select Case VoucherType
                                    Case EnumClass.VoucherTypesEnum.ReceiptLoanRepay
                                        Accounts.LoanDetails.RecPrinciple = Accounts.LoanDetails.RecPrinciple + .RecPrinciple
                                        Accounts.LoanDetails.RecCharges = Accounts.LoanDetails.RecCharges + .RecCharges
                                        Accounts.LoanDetails.RecPenal = Accounts.LoanDetails.RecPenal + .RecPenal
                                        Accounts.LoanDetails.RecInterest = Accounts.LoanDetails.RecInterest + .RecInterest
                                End Select
                            ElseIf CrDr > EnumClass.TransactionNatureEnum.Credit Then

                                ' Debit side: a loan account voucher raises outstanding principal
                                ' and sets the last disbursement date, while an OD account voucher
                                ' is added to due charges.
                                Select Case VoucherType
                                    Case EnumClass.VoucherTypesEnum.Loanac
                                        Accounts.LoanDetails.Principle = Accounts.LoanDetails.Principle + Amount
                                        Accounts.LoanDetails.LastDisbDate = TrnDate
                                    Case EnumClass.VoucherTypesEnum.ODAc

                                        Accounts.LoanDetails.DueCharges = Accounts.LoanDetails.DueCharges + CDec(Amount)

                                End Select


                            End If


                            'UPDATION OF PAID AND INSTALLMENT DATE DETR. IN ACC MASTER TABLE ONLY IN CASE OF AUTHORISE OR POSTING OF          
                            'OFF LINE TRN on SCHEME CODE  and CASH CREDIT and DEMAND LOAN 
                            If Accounts.LoanDetails.InstalmentAmount <> 0 Or _BankNature = EnumClass.BankNatureEnum.IndianOverseas Then
                                ' InstallmentType 0 compares total dues and receipts across
                                ' principal, interest, charges and penal; any other type compares
                                ' principal alone.
                                If Accounts.LoanDetails.InstallmentType = 0 Then
                                    DueAmount = Accounts.LoanDetails.DuePrinciple + Accounts.LoanDetails.DueInterest + Accounts.LoanDetails.DueCharges + Accounts.LoanDetails.DuePenal
                                    RecAmount = Accounts.LoanDetails.RecPrinciple + Accounts.LoanDetails.RecInterest + Accounts.LoanDetails.RecCharges + Accounts.LoanDetails.RecPenal
                                Else
                                    DueAmount = Accounts.LoanDetails.DuePrinciple
                                    RecAmount = Accounts.LoanDetails.RecPrinciple
                                End If

                                If _BankNature = EnumClass.BankNatureEnum.IndianOverseas Then

                                    ' For IndianOverseas, paid instalments are recomputed only for
                                    ' accounts whose type is not Borrower and whose borrower
                                    ' account type is CashCredit.
                                    If Not Accounts.AccountType.IsBorrowerType = EnumClass.IsBorrowerTypeEnum.Borrower And Accounts.AccountType.BorrowerAcType = EnumClass.BorrowerAcEnum.CashCredit Then
                                        If DueAmount >= RecAmount Then
                                            Accounts.LoanDetails.PaidInstalment = Int(Accounts.LoanDetails.DueInstalment - (DueAmount - RecAmount) / Accounts.LoanDetails.InstalmentAmount)
                                        Else
                                            If Accounts.LoanDetails.InstallmentType = 0 Then
                                                ' In the surplus case for InstallmentType 0,
                                                ' received charges and penal are taken out of the
                                                ' surplus before it is turned into instalments, so
                                                ' they do not count as extra instalments paid.
                                                Accounts.LoanDetails.PaidInstalment = Int(Accounts.LoanDetails.DueInstalment + (RecAmount - DueAmount - (Accounts.LoanDetails.RecCharges + Accounts.LoanDetails.RecPenal)) / Accounts.LoanDetails.InstalmentAmount)
                                            Else
                                                Accounts.LoanDetails.PaidInstalment = Int(Accounts.LoanDetails.DueInstalment + (RecAmount - DueAmount) / Accounts.LoanDetails.InstalmentAmount)
                                            End If
                                        End If
                                    End If
                                Else

                                    ' Paid instalments are the due instalments moved by the
                                    ' shortfall or surplus measured in instalments, then floored
                                    ' by Int. With DueInstalment 10, InstalmentAmount 1000,
                                    ' DueAmount 5000 and RecAmount 3000 this gives Int(10 - 2) =
                                    ' 8; with RecAmount 7500 it gives Int(10 + 2.5) = 12.
                                    If DueAmount >= RecAmount Then
                                        Accounts.LoanDetails.PaidInstalment = Int(Accounts.LoanDetails.DueInstalment - (DueAmount - RecAmount) / Accounts.LoanDetails.InstalmentAmount)
                                    Else
                                        Accounts.LoanDetails.PaidInstalment = Int(Accounts.LoanDetails.DueInstalment + (RecAmount - DueAmount) / Accounts.LoanDetails.InstalmentAmount)
                                    End If
                                End If
                                If VoucherType = EnumClass.VoucherTypesEnum.ReceiptLoanRepay Then
                                    ' Schedule rows are marked paid only when the receipt covers
                                    ' at least one instalment, and the amount passed excludes the
                                    ' penal portion recovered.
                                    If Amount >= Accounts.LoanDetails.InstalmentAmount Then
                                        If _BankNature = EnumClass.BankNatureEnum.IndianOverseas Then
                                            ' IndianOverseas marks rows against ValueDate with
                                            ' this TrnAuto and a True flag; other banks use
                                            ' TrnDate, 0 and False, and skip the call when penal
                                            ' exceeds the amount.
                                            UpdateLoanTranasaction = Accounts.LoanDetails.MarkPaidDateInRepaySchd(AcNo, Amount - mvarLoanRecPenal, Accounts.LoanDetails.InstalmentAmount, ValueDate, TrnAuto, True)
                                        Else
                                            If Amount - mvarLoanRecPenal >= 0 Then
                                                UpdateLoanTranasaction = Accounts.LoanDetails.MarkPaidDateInRepaySchd(AcNo, Amount - mvarLoanRecPenal, Accounts.LoanDetails.InstalmentAmount, TrnDate, 0, False)
                                            End If
                                        End If
                                    End If
                                    ' Runs for every repayment receipt that reaches this block,
                                    ' whether or not schedule rows were marked.
                                    bRetVal = MarkUsedAmountInDisbSchd()
                                End If
                            End If

                            'Advance Installment Amount Recovery
                            If getBankNature() = EnumClass.BankNatureEnum.AndhraPragathiGraminaBank And Accounts.AccountType.IntOnEMIBasis = EnumClass.IntOnEMIBasisEnum.EMISlabBased And Accounts.LoanDetails.InstallmentType = EnumClass.LoanInstallmentTypeEnum.EMI Then
                                ' For AndhraPragathiGraminaBank EMI loans with slab-based EMI
                                ' interest, OverDue2 is refreshed from the schedule with the
                                ' advance instalment amount recovered up to TrnDate, before the
                                ' master is saved.
                                Accounts.LoanDetails.OverDue2 = Accounts.LoanDetails.GetAdvanceInstRecAmtFromSchForEMI(Accounts.AcNo, TrnDate)
                            End If

                            ' All the master changes above are saved in one update; for loan
                            ' account vouchers UpdateDisbursementSchedule then runs and its result
                            ' becomes the return value.
                            bRetVal = Accounts.LoanDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            If mvarVoucherType = EnumClass.VoucherTypesEnum.Loanac Then
                                bRetVal = UpdateDisbursementSchedule()
                            End If
                            UpdateLoanTranasaction = bRetVal

                        End If
                    End If
                End With
            End If
        Catch e As Exception
            ' Wraps any failure with the method and module names and rethrows it, so an exception
            ' never comes back to the caller as a False result.
            Throw LANVOVEXError(e, "UpdateLoanTranasaction", g_modName)
        End Try
    End Function

	''' <summary>
	''' Checks the proposed Amount against several limits and returns False if any limit is
	''' exceeded. Every check runs, so one call can append several messages to ErrorStr, each ending
	''' in a pipe character.
	''' </summary>
	Private Function isValidLoanDisbAmount() As Boolean
		Dim SchdAmount As Decimal
		Dim LoanDetails As bLoanDetails
		Dim i As Int16, InstalmentType As Int16
		Dim bRetVal As Boolean
		Dim ClearBalance As Decimal
		Try
			LoanDetails = New bLoanDetails
            bRetVal = True
			ClearBalance = 0
            ' myAccount is a class member that is loaded here only when absent and then reused;
            ' the drawing power check below depends on it.
            If myAccount Is Nothing Then
                myAccount = New bAccounts
                myAccount.GetRecord(AcNo)
            End If

            ' Only a positive clear balance widens the limits; a zero or negative balance adds
            ' nothing.
            If myAccount.AccountMaster.ClearBalance > 0 Then
                ClearBalance = myAccount.AccountMaster.ClearBalance
            End If
			If LoanDetails.GetRecord(AcNo) Then
				InstalmentType = LoanDetails.InstallmentType
				LoanDetails.MyLoanRepaymentSchColl.GetRecords(AcNo)
				If LoanDetails.MyLoanRepaymentSchColl.Count > 0 Then
					' The schedule collection is indexed from 1. EMI loans sum each row's
					' principal breakup, and other instalment types sum each row's full amount.
					For i = 1 To LoanDetails.MyLoanRepaymentSchColl.Count
						If InstalmentType = EnumClass.LoanInstallmentTypeEnum.EMI Then
							SchdAmount = SchdAmount + LoanDetails.MyLoanRepaymentSchColl.Item(i).PrincipleBreakUp
						Else
							SchdAmount = SchdAmount + LoanDetails.MyLoanRepaymentSchColl.Item(i).Amount
						End If
					Next
                    ' With Principle 50000, Amount 20000, a scheduled total of 60000 and a clear
                    ' balance of 5000, 70000 exceeds 65000, so Trn0380 is added. An account with
                    ' no loan record or an empty schedule skips this check.
                    If LoanDetails.Principle + Amount > SchdAmount + ClearBalance Then
                        bRetVal = False
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0380") & "|"
					End If
				End If
			End If
            ' Drawing Power Is added  
            If Amount > myAccount.AccountMaster.DrawingPower + ClearBalance Then
                ' The drawing power check runs whether or not a loan record exists, and the
                ' message is formatted with the drawing power.
                bRetVal = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0381"), myAccount.AccountMaster.DrawingPower) & "|"
            End If
			' For allotment and reallotment the available amount is kept in the class member
			' MaxLoanDisbAmtAvailable; reallotment raises it by OldTrnAmount before the
			' comparison.
			If TrnProcessType = EnumClass.TransProcessEnum.Allotment Or TrnProcessType = EnumClass.TransProcessEnum.Reallotment Then
				MaxLoanDisbAmtAvailable = GetMaxLoanDisbAmtForAllotment(AcNo, TrnDate)
				If TrnProcessType = EnumClass.TransProcessEnum.Reallotment Then
					MaxLoanDisbAmtAvailable = MaxLoanDisbAmtAvailable + OldTrnAmount
				End If
				If Amount > MaxLoanDisbAmtAvailable Then
					bRetVal = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0382"), MaxLoanDisbAmtAvailable) & "|"
				End If
			End If
			Return bRetVal
		Catch e As Exception
			Throw LANVOVEXError(e, "isValidLoanDisbAmount", g_modName)
		End Try
	End Function

    ''' <summary>
    ''' To get the loan disbursement list for reversal
    ''' </summary>
    ''' <param name="lgBranchId">Branch for search</param>
    ''' <param name="dblOrgAcno">Loan Account A/c No.</param>
    ''' <param name="vrOrgTrnDate">Date of Original Transaction</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetLoanDisbursementListForReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal vrOrgTrnDate As Object) As DataTable
        Dim mobjData As dDailytransactions
        Dim mRs As New DataTable

        Try
            mobjData = New dDailytransactions
            ' vrOrgTrnDate goes through CDate, so a value that cannot be read as a date raises an
            ' exception, which the handler wraps and rethrows.
            mRs = mobjData.GetLoanDisbursementListForReversal(lgBranchId, dblOrgAcno, CDate(vrOrgTrnDate))
            ' A missing table and an empty one both come back as Nothing, so callers need only a
            ' Nothing check.
            If mRs Is Nothing Then
                Return Nothing
            Else
                If mRs.Rows.Count <> 0 Then
                    Return mRs
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanDisbursementListForReversal", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' To get the loan installment list for reversal
    ''' </summary>
    ''' <param name="lgBranchId">Branch for search</param>
    ''' <param name="dblOrgAcno">Loan Account A/c No.</param>
    ''' <param name="vrOrgTrnDate">Date of Original Transaction</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Function GetLoanInstallmentReversalList(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal vrOrgTrnDate As Object) As DataTable
        Dim mobjData As dDailytransactions
        Dim mRs As New DataTable

        Try
            mobjData = New dDailytransactions
            ' Follows the same contract as the disbursement list: the date is converted with
            ' CDate, and a missing or empty result is returned as Nothing.
            mRs = mobjData.GetLoanInstallmentReversalList(lgBranchId, dblOrgAcno, CDate(vrOrgTrnDate))
            If mRs Is Nothing Then
                Return Nothing
            Else
                If mRs.Rows.Count <> 0 Then
                    Return mRs
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInstallmentReversalList", g_modName)
        End Try
    End Function

#End Region

End Class
