' Loads, saves and applies teller cash transactions. GetRecord and GetRecordByDailyAuto fill the
' shared rsMain table and member fields through the data layer. InsertUpdateRecord writes the row,
' then, depending on the option, adjusts the teller's drawer through UpdateCashier and posts the
' daily transaction. For teller-to-teller transfers it calls itself again for the receiving
' teller. UpdateCashier picks a sign of +1 or -1 and adds the signed denomination deltas and
' amount to the drawer totals. All of this works through class fields, so callers must set
' OptionId, CrDr, Amount, the dnUpdate values and the pass/reject flags first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bCashierTransactions
	Inherits BusinessCommon
	Implements IDisposable
#Region "Local Variables Declarations"
	Private disposed As Boolean = False

	'local variable(s) to hold property value(s)




#End Region

	''' <summary>
	''' Drawer record that UpdateCashier loads and saves; callers set Code and BranchCode, but
	''' UpdateCashier looks it up by mvarBranchCode, mvarCurrencyCode and mvarCashierNumber.
	''' </summary>
	Private MyCashierObj As New bCashier 'CashierClass

	''' <summary>
	''' Supplies the VoucherType that routes inserts, and the ScrollID and TDBatchNumber that are
	''' carried into the receiving teller's leg.
	''' </summary>
	Public WithEvents MyDailyTrn As New bDailyTransactions
	Public MyMultipleCash As New bMultipleCashColl

#Region "Over-ridden/hidden Methods"
	Public Function GetRecord(ByVal lAutoNo As Integer, ByVal vTrnDate As Object, ByVal iBranchId As Integer) As Boolean

		Dim objDCash As Solroza.Banking.CBS.CBSData.dCashierTransactions
		Dim objAcMstr As bAccounts
		Try
			objDCash = New Solroza.Banking.CBS.CBSData.dCashierTransactions
			' CDate is applied to vTrnDate, so a value that cannot convert throws and is rethrown
			' wrapped by LANVOVEXError.
			rsMain = objDCash.GetRecord(lAutoNo, CDate(vTrnDate), iBranchId, "")
			' With zero rows the function returns False and leaves the fields from any earlier
			' load untouched, including mvarblnValidForTrn.
			If rsMain.Rows.Count <> 0 Then
				' The record starts as valid for transaction, then loses that for dormant or
				' deleted status or when it is not authorised.
				mvarblnValidForTrn = True
				FillProperties()
				FillDenominationValues()

				' Runs after FillProperties because CashierNumber comes from the loaded row.
				CashierType = GetCashierType(iBranchId, CashierNumber)

				' Snapshot of the loaded option, kept so later code can compare against it.
				mvarOldOptionId = mvarOptionID
				GetRecord = True
				If mvarStatus = AccountStatusEnum.dormantAccounts Or mvarStatus = AccountStatusEnum.Deleted Then
					mvarblnValidForTrn = False
				End If
				If mvarAuthorised = 0 Then
					mvarblnValidForTrn = False
				End If
				objAcMstr = New bAccounts
				' Party details are looked up only for a positive account number.
				If mvarAcNo > 0 Then
					With objAcMstr
						If .GetRecord(mvarAcNo, Nothing, 0, 0, True, True) Then
							PartyAcCurrency = .CurrencyCode
							If Not .AccountType Is Nothing Then PartyAcType = .AccountType.AlphaCode
							' Non-customer, non-GLPL accounts take withdrawable and clear balances
							' from AccountMaster; GLPL uses its clear balance for both; customer
							' accounts leave the party balances as they were.
							If Not .BaseType = BaseTypes.Customer And Not .BaseType = BaseTypes.GLPL Then
								PartyWithDrawalFund = .AccountMaster.WithdrawableFund
								PartyClearBalance = .AccountMaster.ClearBalance
							End If
							If .BaseType = BaseTypes.GLPL Then
								PartyWithDrawalFund = .GLPL.ClearBalance
								PartyClearBalance = .GLPL.ClearBalance
							End If
						End If
					End With
				End If
			End If
			' Returns the value set above, which stays False when no row was found.
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		Finally
			objAcMstr = Nothing
			objDCash = Nothing
		End Try
	End Function

	Public Function GetRecordByDailyAuto(ByVal dlyAutoNo As Integer, ByVal vTrnDate As Object, ByVal iBranchId As Integer) As Boolean
		Dim objDCash As Solroza.Banking.CBS.CBSData.dCashierTransactions
		Try
			objDCash = New Solroza.Banking.CBS.CBSData.dCashierTransactions
			' Same load keyed by daily auto number; unlike GetRecord it sets no validity flag and
			' fills no denominations.
			rsMain = objDCash.GetRecordByDailyAuto(dlyAutoNo, CDate(vTrnDate), iBranchId, "")
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				GetRecordByDailyAuto = True

				If mvarAcNo > 0 Then
					mvarAcName = GetAcName(mvarAcNo)
				End If
				' The deposit number goes through an Object and is copied back afterwards, so any
				' change IsValidAccount makes through the argument is kept.
				Dim DepNo As Object
				If mvarDepositNumber > 0 Then
					DepNo = mvarDepositNumber
					Call IsValidAccount(mvarAcNo, mvarOptionID, DepNo, False)
					mvarDepositNumber = DepNo
				Else
					Call IsValidAccount(mvarAcNo, mvarOptionID, Nothing, False)
				End If
			End If
			Return GetRecordByDailyAuto
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
		Finally
			objDCash = Nothing
		End Try
	End Function
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, Optional ByVal pIsWithToken As Boolean = False, Optional ByVal pScrollid As Integer = 0) As Boolean
		Dim lAcno As Double
		Dim blnCanUpdate As Boolean
		Dim lScrollID As Long
		Dim lBatchNumber As Long
		Dim lToAcno As Double
		Dim strCurrCode As String
		Dim blnIsHoCash As Boolean

		Try
			' Captured before anything changes, because the receiving teller's leg overwrites
			' mvarAcNo; used at the end when marking the cash deposit scroll paid.
			lAcno = AcNo
			objDCashier = New Solroza.Banking.CBS.CBSData.dCashierTransactions
			' Shortcut for new account-to-account and intra-teller entries that are not diverted
			' for authorisation; the rate is forced to 1 so currency amount equals amount.
			If UpdateMode = DataUpdateEnum.Insert And (OptionId = eReceiptPayment.AcToAcReceipt Or OptionId = eReceiptPayment.AcToAcPayment Or OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt) And Not DivertForAutho Then
				mvarCurrencyAmount = mvarAmount
				mvarCurrencyRate = 1
				If mvarCurrencyCode = "" Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0135") & "|"
					Return False
				End If
				' The shortcut applies only when the entry currency matches the account's
				' currency; otherwise control falls to TranEntry.
				If UCase(mvarCurrencyCode) = UCase(gAcCurrency(mvarAcNo)) Then
					If blnPass = False And blnReject = False Then
						If OptionId = eReceiptPayment.AckReceipt Or OptionId = eReceiptPayment.AcToAcPayment Or OptionId = eReceiptPayment.LoanDisbur Or (OptionId = eReceiptPayment.IntraTellerPayment And IsReversed = 0) Then
							If New Solroza.Banking.CBS.CBSData.dBankParameters().IsTellerGlEntryReq Then
								Dim objCashAcc As Solroza.Banking.CBS.CBSData.dCashierAccounts
								Dim objAcMStr As Solroza.Banking.CBS.CBSData.dAccountMaster
								objCashAcc = New Solroza.Banking.CBS.CBSData.dCashierAccounts
								objAcMStr = New Solroza.Banking.CBS.CBSData.dAccountMaster
								' If the teller has no GL account for the currency, the clear
								' balance stays 0 and only the amount is tested.
								Dim tellerGlAcNo As Double = objCashAcc.GetTellerGlAcno(CashierID, CurrencyCode)
								Dim CurClrBalOfTeller As Decimal
								If tellerGlAcNo > 0 Then
									CurClrBalOfTeller = objAcMStr.GetOnlyClearBalance(tellerGlAcNo)
								End If
								' Example: clear balance -5000 and amount 6000 give 1000, so the
								' entry is refused and jumps with blnCanUpdate still False; an
								' amount of 3000 gives -2000 and continues.
								If CurClrBalOfTeller + Amount > 0 Then
									ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0457") & "|"



									GoTo CashDepoEntry
								End If
							End If
						End If
					End If

					' Intra-teller entries are posted by stored procedure and marked authorised;
					' its result is what the function returns, and the row write below is skipped.
					If OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt Then
						Authorised = AuthorisedEnum.Authorised
						blnCanUpdate = GenerateTellerToTellerThru_SP()
						objDCashSP = Nothing
						GoTo CashDepoEntry
					End If


					' A token ID other than blank or "0" bypasses the voucher-type stored
					' procedure and goes to the generic row write.
					If IsNothing(TokenID) = False Then
						If TokenID.Trim = "" Then

						ElseIf TokenID.Trim = "0" Then

						Else
							GoTo TranEntry
						End If
					End If

					' Cash debit vouchers, and MOF, MOF clearing and chest deposit vouchers on
					' AcToAcReceipt, are posted by stored procedure; DailyAuto is then handed to
					' MyDailyTrn before the MOF special update.
					If MyDailyTrn.VoucherType = VoucherTypesEnum.Cash_Debit_Voucher Or (MyDailyTrn.VoucherType = VoucherTypesEnum.MOF_Debit_Voucher And OptionId = eReceiptPayment.AcToAcReceipt) Or (MyDailyTrn.VoucherType = VoucherTypesEnum.MOF_Clg_Debit_Voucher And OptionId = eReceiptPayment.AcToAcReceipt) Or (MyDailyTrn.VoucherType = VoucherTypesEnum.Chest_Clearing_Deposit_Voucher And OptionId = eReceiptPayment.AcToAcReceipt) Then
						Authorised = AuthorisedEnum.Authorised
						blnCanUpdate = GenerateTransEntries_SP()
						objDCashSP = Nothing
						MyDailyTrn.TrnAuto = DailyAuto
						MyDailyTrn.UpdateTrnSplForMOF(DataUpdateEnum.Insert)
						GoTo CashDepoEntry
					End If
				End If
			End If
TranEntry:
			' For inserts, rsMain is refilled from the data layer with auto number 0, and TrnDate
			' is replaced by the branch working date.
			If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
				rsMain = New DataTable
				Call GetRecord(0, TrnDate, BranchCode)
				Dim tmpDate As Object = FetchWorkingDate(BranchCode)
				TrnDate = tmpDate
			End If

			If UpdateMode = DataUpdateEnum.Insert Then
				mvarCurrencyAmount = mvarAmount
				mvarCurrencyRate = 1
				If mvarCurrencyCode = "" Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0135") & "|"
					Return False
				End If
				'-----------------------------------
				Dim drow As DataRow
				' The new row is filled from the fields by FillRs further down.
				drow = rsMain.NewRow
				rsMain.Rows.Add(drow)

				' -----------------------------------
				If (OptionId = eReceiptPayment.AckPayment AndAlso New Solroza.Banking.CBS.CBSData.dBankParameters().IsTellerGlEntryReq = False) And TellerToTellerAckReq() Then
					Authorised = AuthorisedEnum.Authorised       ' Autho at the time of trn entry
				ElseIf (GetBankNature() = BankNatureEnum.Non_Scheduled_UCB OrElse GetBankNature() = BankNatureEnum.Multi_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO_Cooperative OrElse TellerToTellerAckReq()) And (OptionId = eReceiptPayment.AckPayment Or OptionId = eReceiptPayment.AckReceipt Or (OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt) And blnFromTellerToHC) Then
				ElseIf GetBankNature() = BankNatureEnum.Multi_State_HO_Cooperative AndAlso ((OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt) And blnFromTellerToHC) Then
				Else
					If OptionId = eReceiptPayment.MivinixCashCharges Or OptionId = eReceiptPayment.AckPayment Or OptionId = eReceiptPayment.AckReceipt Or OptionId = eReceiptPayment.DiscAddDDReceipt Or OptionId = eReceiptPayment.SalaryPayment Or (OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt) Or OptionId = eReceiptPayment.ClgOthBranchPayment Or OptionId = eReceiptPayment.ClgOthBranchReturn Or OptionId = eReceiptPayment.FalseReceipt Then
						Authorised = AuthorisedEnum.Authorised       ' Autho at the time of trn entry
					End If
				End If
				' Overrides the choice above: these options are authorised unless diverted for
				' authorisation or on a clearing debit return voucher.
				If MyDailyTrn.VoucherType <> VoucherTypesEnum.Clg_Debit_Voucher_Return AndAlso (OptionId = eReceiptPayment.AcToAcReceipt Or OptionId = eReceiptPayment.AcToAcPayment Or OptionId = eReceiptPayment.AckPayment Or OptionId = eReceiptPayment.AckReceipt Or OptionId = eReceiptPayment.IntraTellerReversalTeller1 Or OptionId = eReceiptPayment.IntraTellerReversalTeller2 Or OptionId = eReceiptPayment.ClgReceiptNew Or OptionId = eReceiptPayment.ClgOthBranchReceiptNew) AndAlso Not DivertForAutho Then
					Authorised = AuthorisedEnum.Authorised
				End If
			End If
			' MivinixCashCharges is saved under the matching account-to-account option.
			' FillProperties reloads that mapped option from the row, so the original is restored
			' straight after, before the drawer update reads it.
			Dim objDior As Short
			objDior = OptionId
			If objDior = eReceiptPayment.MivinixCashCharges Then
				If mvarCrDr = TransactionNatureEnum.ClearingCredit Then
					OptionId = eReceiptPayment.AcToAcReceipt
				ElseIf mvarCrDr = TransactionNatureEnum.CashDebit Then
					OptionId = eReceiptPayment.AcToAcPayment
				End If
			End If

			FillRs()
			' On failure the drawer and daily updates are skipped and the function returns False
			' through CashDepoEntry.
			blnCanUpdate = objDCashier.InsertUpdateRecord(rsMain)

			If blnCanUpdate Then
				' Reloads denominations and fields from the saved row before the drawer and daily
				' postings use them.
				FillDenominationValues()
				FillProperties()
				OptionId = objDior

				If UpdateMode = DataUpdateEnum.Insert Then
					'~~~ Update Cashier Denominations 
					If OnlyDenominationEntry = True Then
						MyCashierObj.Code = CashierNumber
						MyCashierObj.BranchCode = BranchCode
						blnCanUpdate = UpdateCashier()
						GoTo CashDepoEntry
					End If
					If OptionId = eReceiptPayment.AcToAcReceipt Or OptionId = eReceiptPayment.AcToAcPayment Or OptionId = eReceiptPayment.LoanRecovery Or OptionId = eReceiptPayment.LoanDisbur Or OptionId = eReceiptPayment.LoanPayment Or OptionId = eReceiptPayment.ClgReceiptOld Or OptionId = eReceiptPayment.DiscAddAcReceipt Then
						' A diverted AcToAcPayment posts the daily transaction with no token and
						' scroll 0, then updates the drawer; the drawer result replaces the
						' posting result.
						If OptionId = eReceiptPayment.AcToAcPayment And DivertForAutho = True Then
							blnCanUpdate = UpdateDailyTransactions(UpdateMode, False, 0)
							MyCashierObj.Code = CashierNumber
							MyCashierObj.BranchCode = BranchCode
							blnCanUpdate = UpdateCashier()
							GoTo CashDepoEntry
						Else
							MyCashierObj.Code = CashierNumber
							MyCashierObj.BranchCode = BranchCode
							blnCanUpdate = UpdateCashier()
						End If
					End If

					If OptionId = eReceiptPayment.AckPayment Or OptionId = eReceiptPayment.DiscAddDDReceipt Or OptionId = eReceiptPayment.AckReceipt Or OptionId = eReceiptPayment.SalaryPayment Or OptionId = eReceiptPayment.IntraTellerPayment Or OptionId = eReceiptPayment.IntraTellerReceipt Or OptionId = eReceiptPayment.FalseReceipt Then
						MyCashierObj.Code = CashierNumber
						MyCashierObj.BranchCode = BranchCode
						' Mirrors the authorisation branches above: for head-office natures on
						' AckPayment or teller-to-head-cashier receipts the drawer is left
						' unchanged and the step counts as done.
						If (OptionId = eReceiptPayment.AckPayment AndAlso New Solroza.Banking.CBS.CBSData.dBankParameters().IsTellerGlEntryReq = False) And TellerToTellerAckReq() Then
							blnCanUpdate = UpdateCashier()
						ElseIf (GetBankNature() = BankNatureEnum.Non_Scheduled_UCB OrElse GetBankNature() = BankNatureEnum.Multi_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO_Cooperative OrElse TellerToTellerAckReq()) And (OptionId = eReceiptPayment.AckPayment Or ((OptionId = eReceiptPayment.IntraTellerReceipt) And blnFromTellerToHC)) Then
							blnCanUpdate = True
						ElseIf GetBankNature() = BankNatureEnum.Multi_State_HO_Cooperative And (OptionId = eReceiptPayment.IntraTellerReceipt) And blnFromTellerToHC Then
							blnCanUpdate = True
						Else
							blnCanUpdate = UpdateCashier()
						End If
					End If

					' Matches because OptionId was restored from objDior after FillProperties.
					If OptionId = eReceiptPayment.MivinixCashCharges Then
						blnCanUpdate = UpdateCashier()
					End If


					' Reversal legs update the drawer of mvarCashierNumber.
					If OptionId = eReceiptPayment.IntraTellerReversalTeller1 Or OptionId = eReceiptPayment.IntraTellerReversalTeller2 Then
						With MyCashierObj
							.Code = mvarCashierNumber
							.BranchCode = mvarBranchCode
							blnCanUpdate = UpdateCashier()
						End With
					End If
				Else
					If UpdateMode = DataUpdateEnum.Update Then
						MyCashierObj.Code = CashierNumber
						MyCashierObj.BranchCode = BranchCode

						' A rejected AckPayment under head-office natures reverses the vault entry
						' found by scroll ID instead of the drawer; blnCanUpdate keeps the
						' row-write result.
						If OptionId = eReceiptPayment.AckPayment And (GetBankNature() = BankNatureEnum.Non_Scheduled_UCB OrElse GetBankNature() = BankNatureEnum.Multi_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO_Cooperative) And blnReject Then

							Dim objVault As New bVaultTransactions
							If objVault.GetRecordByScrollID(ScrollID, CDate(TrnDate)) Then
								objVault.FillDenominationValues()
								objVault.OptionId = eVaultReceiptPayment.Cash_Debit_Reversal
								objVault.blnReject = True
								objVault.UpdateVaultBalances()

							End If
						Else
							blnCanUpdate = UpdateCashier()
						End If
						' Denomination-only updates on a posted entry skip the daily posting.
						If OnlyDenominationEntry = True And DailyAuto > 0 Then GoTo CashDepoEntry
					End If
				End If


				If blnCanUpdate Then
					' Daily posting happens only for normal entry, not for passing or rejecting;
					' the scroll and batch numbers are kept for the receiving teller's leg.
					If blnPass = False And blnReject = False Then
						blnCanUpdate = UpdateDailyTransactions(UpdateMode, pIsWithToken, pScrollid)
						FillProperties()

						If Not (MyDailyTrn Is Nothing) Then
							lScrollID = MyDailyTrn.ScrollID
							lBatchNumber = MyDailyTrn.TDBatchNumber
						End If
					End If
				End If

				If UpdateMode = DataUpdateEnum.Insert Then
					' Second leg of a teller transfer. Example: teller A pays B with
					' IntraTellerPayment and CashDebit; the fields switch to B's GL account,
					' cashier B, IntraTellerReceipt and ClearingCredit, with OrgOptionId
					' IntraTellerPayment. mvarToCashierNo is cleared so the recursive call stops
					' after one leg.
					If mvarToCashierNo > 0 Then
						If (OptionId = eReceiptPayment.IntraTellerPayment And CrDr = TransactionNatureEnum.CashDebit) Or (OptionId = eReceiptPayment.IntraTellerReceipt And CrDr = TransactionNatureEnum.ClearingCredit) Then
							If GetTellerGLAcno(mvarToCashierNo, lToAcno, strCurrCode, blnIsHoCash) Then
								' No GL account for the receiving teller means no second leg.
								If lToAcno = 0 Then
									GoTo CashDepoEntry
								End If
								mvarAcNo = lToAcno
								TempToCashierNo = mvarCashierNumber
								mvarCashierNumber = mvarToCashierNo
								mvarToCashierNo = 0
								If OptionId = eReceiptPayment.IntraTellerPayment And CrDr = TransactionNatureEnum.CashDebit Then
									CrDr = TransactionNatureEnum.ClearingCredit
									OptionId = eReceiptPayment.IntraTellerReceipt
									OrgOptionId = eReceiptPayment.IntraTellerPayment
								ElseIf OptionId = eReceiptPayment.IntraTellerReceipt And CrDr = TransactionNatureEnum.ClearingCredit Then
									OptionId = eReceiptPayment.IntraTellerPayment
									CrDr = TransactionNatureEnum.CashDebit
								End If
								If MyDailyTrn Is Nothing Then MyDailyTrn = New bDailyTransactions
								MyDailyTrn.ScrollID = lScrollID
								MyDailyTrn.TDBatchNumber = lBatchNumber

								' The first leg's Auto is stored in CashHandlingChgAmount before
								' the second insert; the recursive call's result is not used.
								CashHandlingChgAmount = Auto

								InsertUpdateRecord(DataUpdateEnum.Insert, False, 0)
							End If
							TempToCashierNo = Nothing
						End If
					End If
				End If
			End If
CashDepoEntry:
			' A positive cash deposit scroll is marked paid only after a successful insert, using
			' the account number captured on entry, converted with CLng.
			If blnCanUpdate And UpdateMode = DataUpdateEnum.Insert Then
				If CashDepoScrollNo > 0 Then
					Dim objCash As New Solroza.Banking.CBS.CBSData.dCashDepoScrollMst
					objCash.MarkAsPaid(CashDepoScrollNo, TrnDate, BranchCode, DailyAuto, Auto, CLng(lAcno))
				End If
			End If
			Return blnCanUpdate
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
			' The recursive second leg clears these too; the outer call no longer uses them by
			' then.
			objDCashier = Nothing
			objDCashSP = Nothing
		End Try
	End Function

	Public Function UpdateCashier() As Boolean

		Dim nMulti As Short
		Dim blnRecFound As Boolean
		UpdateCashier = False
		Dim objTerm As bTerminals

		Try

			' When passing, only head-office natures with AckPayment reach the drawer; every other
			' pass returns True without changes.
			If blnPass Then
				If (GetBankNature() = BankNatureEnum.Non_Scheduled_UCB OrElse GetBankNature() = BankNatureEnum.Multi_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO_Cooperative) And (OptionId = eReceiptPayment.AckPayment) Then
				Else
					UpdateCashier = True
					Exit Function
				End If
			End If

			If MyCashierObj Is Nothing Then MyCashierObj = New bCashier
			With MyCashierObj
				blnRecFound = .GetRecordByCurrCode(mvarBranchCode, mvarCurrencyCode, mvarCashierNumber)

				' Intra-teller and AckPayment entries create a missing drawer row for the
				' currency, then read it again.
				If mvarOptionID = eReceiptPayment.IntraTellerPayment Or mvarOptionID = eReceiptPayment.IntraTellerReceipt Or mvarOptionID = eReceiptPayment.AckPayment Then
					If blnRecFound = False Then
						InitCashierObj(MyCashierObj)
						.Code = mvarCashierNumber
						.BranchCode = mvarBranchCode
						.CurrencyCode = mvarCurrencyCode
						.InsertUpdateRecord(DataUpdateEnum.Insert)
						blnRecFound = .GetRecordByCurrCode(mvarBranchCode, mvarCurrencyCode, mvarCashierNumber)
					End If
				End If

				' With no drawer row the function returns False.
				If blnRecFound Then
					' nMulti is +1 for cash coming in and -1 for cash going out; if no case
					' matches it stays 0, so the denominations stay unchanged.
					If mvarCrDr = TransactionNatureEnum.ClearingCredit Or ((mvarOptionID = eReceiptPayment.AcToAcReceipt Or mvarOptionID = eReceiptPayment.LoanRecovery) And mvarCrDr = TransactionNatureEnum.NotDefined) _
					Or mvarOptionID = eReceiptPayment.AckPayment Or mvarOptionID = eReceiptPayment.DiscAddDDReceipt Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller1 Or mvarOptionID = eReceiptPayment.ClgReceiptOld Or mvarOptionID = eReceiptPayment.DiscAddAcReceipt Then

						nMulti = 1

					ElseIf mvarCrDr = TransactionNatureEnum.CashDebit Or ((mvarOptionID = eReceiptPayment.AcToAcPayment Or mvarOptionID = eReceiptPayment.LoanDisbur) And mvarCrDr = TransactionNatureEnum.NotDefined) _
					 Or mvarOptionID = eReceiptPayment.AckReceipt Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller2 Then

						nMulti = -1

					End If

					' Rejection reverses the sign for the listed receipt and payment options.
					If blnReject Then
						If mvarOptionID = eReceiptPayment.LoanRecovery Or mvarOptionID = eReceiptPayment.AcToAcReceipt Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller1 Or mvarOptionID = eReceiptPayment.ClgReceiptOld Or mvarOptionID = eReceiptPayment.DiscAddAcReceipt Then
							nMulti = -1
						ElseIf mvarOptionID = eReceiptPayment.AcToAcPayment Or mvarOptionID = eReceiptPayment.LoanDisbur Or mvarOptionID = eReceiptPayment.AckReceipt Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller2 Then
							nMulti = 1
						End If
					End If

					' Example: a credit of 1000 gives nMulti -1 and takes 1 off Receipt and 1000
					' off Credit; the general count block below skips this option.
					If mvarOptionID = eReceiptPayment.DiscAddCashReceipt And blnReject = False And blnPass = False Then
						If mvarCrDr = TransactionNatureEnum.ClearingCredit Then
							nMulti = -1
							.Receipt = .Receipt - 1
							.Credit = .Credit - Amount
						Else
							nMulti = 1
							.Payment = .Payment - 1
							.Debit = .Debit - Amount
						End If
					End If

					' Lien credits and debits are signed like clearing credits and cash debits for
					' this option.
					If mvarOptionID = eReceiptPayment.MivinixCashCharges And blnReject = False And blnPass = False Then
						If mvarCrDr = TransactionNatureEnum.ClearingCredit Or mvarCrDr = TransactionNatureEnum.Lien_Credit Then
							nMulti = 1

						ElseIf mvarCrDr = TransactionNatureEnum.CashDebit Or mvarCrDr = TransactionNatureEnum.Lien_Debit Then
							nMulti = -1

						End If
					End If

					If mvarOptionID = eReceiptPayment.FalseReceipt Then
						nMulti = 1
					End If
					' Each field gets its dnUpdate value times nMulti; for example dnUpdateC500 of
					' 4 with nMulti -1 lowers C500 by 4.
					.C1 = .C1 + (dnUpdateC1 * nMulti)
					.C10 = .C10 + (dnUpdateC10 * nMulti)
					.C100 = .C100 + (dnUpdateC100 * nMulti)
					.C1000 = .C1000 + (dnUpdateC1000 * nMulti)
					.C10000 = .C10000 + (dnUpdateC10000 * nMulti)
					.C2 = .C2 + (dnUpdateC2 * nMulti)
					.C20 = .C20 + (dnUpdateC20 * nMulti)
					.C25 = .C25 + (dnUpdateC25 * nMulti)
					.C200 = .C200 + (dnUpdateC200 * nMulti)
					.C2000 = .C2000 + (dnUpdateC2000 * nMulti)
					.C5 = .C5 + (dnUpdateC5 * nMulti)
					.C50 = .C50 + (dnUpdateC50 * nMulti)
					.C500 = .C500 + (dnUpdateC500 * nMulti)
					.C5000 = .C5000 + (dnUpdateC5000 * nMulti)
					.Coins = .Coins + (dnUpdateCoins * nMulti)
					.C250 = .C250 + (dnUpdateC250 * nMulti)


					.Coin1 = .Coin1 + (dnUpdateCoin1 * nMulti)
					.Coin2 = .Coin2 + (dnUpdateCoin2 * nMulti)
					.Coin5 = .Coin5 + (dnUpdateCoin5 * nMulti)
					.Coin10 = .Coin10 + (dnUpdateCoin10 * nMulti)
					' A rejected teller-to-teller acknowledgement takes back one payment and its
					' amount.
					If blnFromTellerToTellerAckReject Then
						.Debit = .Debit - Amount
						.Payment = .Payment - 1
					End If
					' ------------------------------------
					If blnFromTellerToTellerAckReject = False And mvarOptionID <> eReceiptPayment.DiscAddCashReceipt And mvarOptionID <> eReceiptPayment.DiscAddDDReceipt Then
						' Normal entries, and passing of AcToAcPayment, add the amount to credit
						' or debit by nature or sign and count one receipt or payment.
						If blnReject = False And (blnPass = False Or (blnPass And mvarOptionID = eReceiptPayment.AcToAcPayment)) Then
							If mvarCrDr = TransactionNatureEnum.ClearingCredit Or nMulti = 1 Then
								.Credit = .Credit + Amount
								.Receipt = .Receipt + 1
							ElseIf mvarCrDr = TransactionNatureEnum.CashDebit Or nMulti = -1 Then
								.Debit = .Debit + Amount
								.Payment = .Payment + 1
							End If
						End If

						If blnReject Then
							If mvarOptionID = eReceiptPayment.AcToAcReceipt Or mvarOptionID = eReceiptPayment.LoanRecovery Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller1 Or mvarOptionID = eReceiptPayment.ClgReceiptOld Or mvarOptionID = eReceiptPayment.DiscAddAcReceipt Then
								.Credit = .Credit - Amount
								.Receipt = .Receipt - 1
							ElseIf mvarOptionID = eReceiptPayment.AcToAcPayment Or mvarOptionID = eReceiptPayment.LoanDisbur Or mvarOptionID = eReceiptPayment.AckReceipt Or mvarOptionID = eReceiptPayment.IntraTellerReversalTeller2 Then
								.Debit = .Debit - Amount
								.Payment = .Payment - 1
							End If
						End If
					End If

					' if its a Set
					If mvarOptionID = eReceiptPayment.DiscAddDDReceipt Then
						' This option counts one payment and one receipt with no amounts, and its
						' closing balance is left unchanged.
						.Payment = .Payment + 1
						.Receipt = .Receipt + 1

					End If

					' For head-office natures, passing an AckPayment adds its amount as a receipt;
					' rejection and passing AckReceipt change nothing here.
					If (blnPass = True Or blnReject = True) And (OptionId = eReceiptPayment.AckPayment Or OptionId = eReceiptPayment.AckReceipt) And (GetBankNature() = BankNatureEnum.Non_Scheduled_UCB OrElse GetBankNature() = BankNatureEnum.Multi_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO OrElse GetBankNature() = BankNatureEnum.Single_State_HO_Cooperative) Then
						If (OptionId = eReceiptPayment.AckPayment And blnPass = True) Then
							.Credit = .Credit + Amount
							.Receipt = .Receipt + 1
						Else
							' now doing nothing also if required -- either auth rej or auth pass
						End If
					End If
					If mvarOptionID <> eReceiptPayment.DiscAddDDReceipt Then
						' Example: opening 10000, credit 2500, debit 1200 give a closing balance
						' of 11300.
						.ClosingBalance = .OpeningBalance + .Credit - .Debit
					End If
					' not updated in the case of Set Disc.
					If .InsertUpdateRecord(DataUpdateEnum.Update) Then
						UpdateCashier = True
					End If
				End If
			End With
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateCashier", gModuleName)
		Finally
			objTerm = Nothing
		End Try
	End Function
#End Region

End Class
