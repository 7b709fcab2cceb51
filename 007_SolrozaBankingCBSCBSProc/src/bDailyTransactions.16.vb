' Handles the account side of a daily transaction: opening, renewing or converting fixed deposits,
' moving balances through the data layer, and checking a deposit before it is paid. UpdateAccounts
' loads the account into myAccount and then branches on UpdateMode. Insert goes to an authorised
' or unauthorised handler, chosen by process type and entry status. Update goes to authorisation,
' rejection, deletion or a deposit-master refresh. AddNewDeposit is called from the insert
' handlers and writes the deposit master, a daily-transaction row, and the joint names, nominees
' and remarks keyed by the new deposit number. These methods share state through class fields such
' as Accounts, myAccount, objTrans, rsMain, DepositNumber and ErrorStr, which gathers
' pipe-terminated messages.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	Implements IDisposable

	''' <summary>
	''' Writes a new deposit master from Accounts.DepositMaster, for a fresh opening, a renewal or a
	''' conversion. It returns False at once if the master insert fails, or if a non-renewal opening
	''' finds no daily-transaction row. Otherwise it returns the result of the last write it
	''' checked.
	''' </summary>
	Private Function AddNewDeposit(Optional ByVal pIsFDRenewal As Boolean = False _
								, Optional ByVal pIsFDConversion As Boolean = False _
								, Optional ByVal pOldDepNo As Short = 0) As Boolean
		Dim Str As String = ""
		Dim DepNo As Short
		Dim ReturnValue As Boolean
		Try
			' objTrans is a class field, so one data object is created here and reused by later
			' calls on this instance.
			If objTrans Is Nothing Then objTrans = New dDailytransactions

			With Accounts.DepositMaster

				.BranchCode = Accounts.BranchCode
				.Acno = Accounts.AcNo
				If VoucherType <> VoucherTypesEnum.FixedDepositConversion Then
					' The amounts differ only when the entry is in another currency. The deposit
					' then takes the local amount, and maturity and instalment are scaled by the
					' rate. Example: currency amount 100 at rate 80 gives mvarAmount 8000, and a
					' maturity of 110 becomes 8800.
					If mvarAmount <> mvarCurrencyAmount Then
						.DepositAmount = mvarAmount
						.MaturityAmount = .MaturityAmount * mvarCurrencyRate
						.InstallmentAmount = .InstallmentAmount * mvarCurrencyRate
					End If
				End If
				
				If pIsFDRenewal = True Or mvarRenewToOtherScheme = True Then
					.Status = AccountStatusEnum.RenewedAccount
				Else
					.Status = AccountStatusEnum.OpenAccount
				End If

				.ClosingAmount = 0
				.ClosingDate = DBNull.Value
				' Renewals and conversions keep the stored distribution strings; a renewal copies
				' the old deposit's distribution details at the end instead.
				If pIsFDRenewal = False And pIsFDConversion = False Then
					.TDIntDistributionStr = [TDIntDistributionStr]
					.TDMatDistributionStr = [TDMatDistributionStr]
				End If

				' DepositNumber still holds the source deposit's number here, because it is
				' replaced with the new one only after the insert.
				If pIsFDConversion = True Then
					.ExtConvRenInd = ExtConvRenIndEnum.FDConversion
					.OldAcNo = ConvFromAcNo
					.OldDepositNumber = DepositNumber
					.ReceiptNumber = NewReceiptNumber
					Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0240"), CStr(ConvFromAcNo))
				End If

				If pIsFDRenewal = True Then
					If Accounts.AccountType.RenewFDReceiptPrint = YesNoEnum.Yes Then
						.FDRprinted = PrintInstrumentEnum.NotPrinted
					End If
				End If

				' If this insert fails, nothing else below is written and both messages are added
				' to ErrorStr.
				ReturnValue = .InsertUpdateRecord(DataUpdateEnum.Insert)
				If ReturnValue = False Then
					ErrorStr = ErrorStr & " Cannot create new deposit Record|"
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0241") & "|"
					Return False
				End If


				If pIsFDConversion = False Then
					' Conversions and unauthorised modifications are not queued for receipt
					' printing; renewals are queued as renewed and fresh openings as opened
					' without receipt print.
					If TrnProcessType = TransProcessEnum.Modification And mvarAuthorised = 0 Then
						'' Do NOT break OK
					Else
						.AddFDInPrintQ(OperatorID, IIf(pIsFDRenewal = True, TrnFDOptionEnum.AccountRenewed, TrnFDOptionEnum.OpenWithoutReceiptPrint), mvarTransactionCode)
					End If
				End If
				
				' DepNo keeps the previous deposit number, or pOldDepNo when non-zero, before
				' DepositNumber takes the master's number after the insert. DepNo is later used to
				' close the source deposit and to copy distribution details.
				If pOldDepNo = 0 Then DepNo = DepositNumber Else DepNo = pOldDepNo
				DepositNumber = .DepositNumber

				If pIsFDConversion = False Then
					If pIsFDRenewal = True Then
						' A renewal has no existing row, so an empty table is fetched with auto
						' number 0 and a blank row is added for FillRs to populate.
						rsMain = Nothing
						rsMain = objTrans.GetRecord(BranchCode, CDate(TrnDate), 0, "", Nothing)
						Dim NewRow As DataRow
						NewRow = rsMain.NewRow
						rsMain.Rows.Add(NewRow)
					Else
						' A fresh opening reuses the transaction's own row, located by mvarAuto.
						rsMain = objTrans.GetRecord(mvarBranchCode, CDate(mvarTrnDate), mvarAuto, "", Nothing)
						If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0242") & "|"
							Return False
						End If
					End If

					' After this, mvarCurrencyAmount equals mvarAmount, so the currency scaling
					' above does not run again on a later call in the same instance.
					mvarCurrencyAmount = mvarAmount
					' The account type comes from the class's default indexer, keyed by the
					' account number.
					mvarAcType = CShort(Me(mvarAcNo))
					DepositNumber = .DepositNumber
					FillRs()
					ReturnValue = objTrans.InsertUpdateRecord(rsMain)
				End If

				' For a conversion, ReturnValue still holds the master insert result here, so this
				' message reports only a failed daily-transaction write.
				If ReturnValue = False Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0243") & "|"
				End If

				If pIsFDConversion = True Then
					' If the source deposit is not found, it is left open and no message is added.
					If .GetRecord(ConvFromAcNo, DepNo, 0, Nothing, 0, 0) Then
						.Status = AccountStatusEnum.AccountClosed
						ReturnValue = .InsertUpdateRecord(DataUpdateEnum.Update)
						If ReturnValue = False Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0243") & "|"
						End If
					End If
				End If
			End With

			' Only a fresh opening calls RemoveContents on the joint names; renewals and
			' conversions leave them as loaded.
			If pIsFDConversion = False And pIsFDRenewal = False Then
				If Not Accounts.JointNames Is Nothing Then
					Accounts.JointNames.RemoveContents()
				End If
			End If

			' Conversions skip the related records. Every other case stamps each joint name,
			' nominee and remark with the new deposit number and saves it in add mode. Save
			' results do not affect the return value.
			If pIsFDConversion = False Then

				If Not Accounts.JointNames Is Nothing Then
					With Accounts.JointNames
						If .Count > 0 Then
							' The collections are indexed from 1 to Count. The collection-level
							' fields get the same values on every pass.
							For SerialNumber As Short = 1 To .Count
								.Item(SerialNumber).DepositNumber = DepositNumber
								.intSrNo = DepositNumber
								.lngUserID = OperatorID
								.dblAcNo = AcNo
							Next
							.Save(AcAddEditEnum.Add)
						End If
					End With
				End If

				If Not Accounts.Nominees Is Nothing Then
					With Accounts.Nominees
						If .Count > 0 Then
							For SerialNumber As Short = 1 To .Count
								.Item(SerialNumber).DepositNumber = DepositNumber
								.intSrNo = DepositNumber
								.lngUserID = OperatorID
								.dblAcNo = AcNo
							Next
							.Save(AcAddEditEnum.Add)
						End If
					End With
				End If

				If Not Accounts.Remarks Is Nothing Then
					With Accounts.Remarks
						If .Count > 0 Then
							For SerialNumber As Short = 1 To .Count
								.Item(SerialNumber).DepositNumber = DepositNumber
								.intSrNo = DepositNumber
								.lngUserID = OperatorID
								.dblAcNo = AcNo
							Next
							.Save(AcAddEditEnum.Add, False)
						End If
					End With
				End If
			End If
			If pIsFDRenewal Then
				If Not Accounts.DepositMaster Is Nothing Then
					With Accounts.DepositMaster
						' The renewal's distribution rows are copied from the old deposit DepNo to
						' the new DepositNumber on the same account.
						.CopyDistributionDetails(AcNo, DepNo, AcNo, DepositNumber, 1, 1)
					End With
				End If
			End If
			Return ReturnValue

		Catch ex As Exception
			Throw LANVOVEXError(ex, "AddNewDeposit", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Loads the account for the current entry, applies a charge credit when one applies, then
	''' posts the insert or update effects. Accounts is always replaced by myAccount at the end.
	''' </summary>
	Private Function UpdateAccounts(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Dim Status As Boolean
		Try
			Status = True

			If UpdateMode = DataUpdateEnum.Update Then
				' Recurring and during-day fixed-deposit vouchers keep the existing Accounts, so
				' UpdateAccountsUpdateMode can still use its DepositMaster.
				If (mvarVoucherType = VoucherTypesEnum.FixedDepositRecurring) Or (mvarVoucherType = VoucherTypesEnum.FixedDepositDuringDay) Then
					'' No new account will be created if not exists
				Else
					Accounts = Nothing
				End If
			End If

			' myAccount is created only once and reloaded on each call.
			If myAccount Is Nothing Then
				myAccount = New bAccounts
			End If
			With myAccount
				Status = .GetRecord(AcNo, mvarDepositNumber, mvarPrematureIntRate, mvarPreMatRate, False, False)
			End With

			If mvarVoucherType = VoucherTypesEnum.CreditVoucher Then
				' A credit voucher taken from source 1039 is added to the account master's charges
				' in memory, with the transaction date as the last charge date. Deposit and
				' other-account base types are excluded.
				If mvarVoucherTakenFrom = 1039 Then
					If myAccount.BaseType <> BaseTypeEnum.OtherAccount Then
						If myAccount.BaseType <> BaseTypeEnum.Deposit Then
							myAccount.AccountMaster.Charges = myAccount.AccountMaster.Charges + mvarAmount
							myAccount.AccountMaster.LastChgApplDate = mvarTrnDate
						End If
					End If
				End If
			End If

			If Status Then
				' Entries marked offline during the day skip all posting, and the GetRecord result
				' is returned.
				If mvarOffLineInd <> OffLineIndEnum.DuringDayOffLine Then
					If UpdateMode = DataUpdateEnum.Insert Then
						Status = UpdateAccountsInsertMode()
					ElseIf UpdateMode = DataUpdateEnum.Update Then
						Status = UpdateAccountsUpdateMode()
					End If
				End If
			End If

			Accounts = myAccount
			Return Status

		Catch ex As Exception
			Throw LANVOVEXError(ex, "Accounts", g_modName)
		End Try
	End Function
	Private Function UpdateAccountsInsertMode() As Boolean
		Dim Status As Boolean
		Try
			Status = True

			' Only status 0 entries are posted. UpdateAutho and ImmediateAuthorise take the
			' authorised path, as do the entries an account closing's pass inserts already
			' authorised (AccountClosing), those a standing instruction's execution (SI) and the FD
			' interest provision (ForFDInterestProvision) insert already authorised, the system
			' vouchers bFriTrans inserts already authorised (ReverseCreditAfterMaturity), the two legs
			' of an account type transfer (PouchedTransaction) and, when inserted authorised, the
			' interest application's (TDIntApplication), a transfer's contra leg (TransferVoucher),
			' the system's other entries (OtherTransactions: the year end's PL init legs) and the bills'
			' legs (SystemProcess: bBillsCommon.PostDailyTrans, the OBC realisation), a vault
			' transfer's GL leg (BackOffice: bVaultTransactions.UpdateDailyTransactions), an IBIT
			' entry's originating legs (CBSClearing: bIBITTransactions.GenerateVoucher), an inward
			' RTGS file's batch pair (ExceptionalTransfer: the web service's PostInwardFile), a teller's
			' counter entries not diverted for passing (BATCHSETTLEMENT: bCashierTransactions.
			' UpdateDailyTransactions), the teller GL leg (Slave: GenerateTellerAcEntry) and a CMS cash
			' batch's credits (CashierMovement: bCMSCollectionTrans.GenerateCashTransactions, at the
			' batch's pass); Modify takes the unauthorised path. Any other case returns True unchanged.
			If (TrnProcessType = TransProcessEnum.Authorisation _
				Or TrnProcessType = TransProcessEnum.ImmediateAuthorise _
				Or TrnProcessType = TransProcessEnum.AccountClosing _
				Or TrnProcessType = TransProcessEnum.SI _
				Or TrnProcessType = TransProcessEnum.ForFDInterestProvision _
				Or TrnProcessType = TransProcessEnum.ReverseCreditAfterMaturity _
				Or TrnProcessType = TransProcessEnum.PouchedTransaction _
				Or ((TrnProcessType = TransProcessEnum.TDIntApplication Or TrnProcessType = TransProcessEnum.TransferVoucher _
					Or TrnProcessType = TransProcessEnum.OtherTransactions Or TrnProcessType = TransProcessEnum.SystemProcess _
					Or TrnProcessType = TransProcessEnum.BackOffice Or TrnProcessType = TransProcessEnum.CBSClearing _
					Or TrnProcessType = TransProcessEnum.ExceptionalTransfer Or TrnProcessType = TransProcessEnum.BATCHSETTLEMENT _
					Or TrnProcessType = TransProcessEnum.Slave Or TrnProcessType = TransProcessEnum.CashierMovement) And mvarAuthorised = 1)) And mvarStatus = 0 Then
				Status = UpdateAccountsInsertModeAuthorised()
			ElseIf TrnProcessType = TransProcessEnum.Modification And mvarStatus = 0 Then
				Status = UpdateAccountsInsertModeUnAuthorised()
			End If
			' Status stays True when no branch applies, for example when mvarStatus is not 0.
			Return Status
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAccountsInsertMode", g_modName)
		End Try
	End Function
	''' <summary>
	''' Posts an authorised insert by updating the balance, and for deposits it may also open or
	''' renew the fixed deposit. The early return below leaves stop-payment style entries and
	''' vouchers 1011 and 1012 without any balance change.
	''' </summary>
	Private Function UpdateAccountsInsertModeAuthorised() As Boolean
		Dim Status As Boolean
		Dim GLAcNo As Double
		Dim daoBranchGLPl As New dBranchGLPL
		Dim daoGLPL As New dGLPL
		Try
			Status = True
			If objTrans Is Nothing Then objTrans = New dDailytransactions
			If mvarTrnType = ChequeBookStatusEnum.ChequeLost _
			Or mvarTrnType = ChequeBookStatusEnum.Cancelled _
			Or mvarTrnType = ChequeBookStatusEnum.Found _
			Or mvarVoucherType = 1011 Or mvarVoucherType = 1012 Then
				''for stop payment / depmain.fnSetStatus 
				Return True
			End If
			' The balance update is passed the current process type, so the same call serves every
			' authorised path listed in UpdateAccountsInsertMode.
			Status = objTrans.UpdateBalance(mvarAcNo, mvarCrDr, _
											mvarAmount, TrnProcessType, myAccount.BaseType, mvarBranchCode)
			With myAccount
				If .AccountType IsNot Nothing Then
					GLAcNo = .AccountType.GLAccountNumber
				End If

				Select Case .BaseType
				Case BaseTypeEnum.Deposit

					Select Case VoucherType
						Case VoucherTypesEnum.FixedDepositDuringDay, VoucherTypesEnum.FixedDepositRecurring

							' Entries from the GL module or from source 1055 post only the
							' balance; no new deposit record is created.
							If (VoucherTakenFrom <> ModuleTypesEnum.MODULE_GL) _
								And (VoucherTakenFrom <> 1055) Then 'VoucherTakenFrom = 1055 (Transfer from SB)

								' A deposit is created only when the branch equals the transaction
								' code.
								If mvarBranchCode = mvarTransactionCode Then
									Status = AddNewDeposit(False, False, 0)
									If Status = False Then
										ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0244") & "|"
										Return False
									End If
								End If
							End If
						' A renewal saves the deposit transaction only when the branch equals the
						' transaction code, and returns True whatever that save does.
						Case VoucherTypesEnum.FixedDepositRenewal
							If Me.BranchCode = Me.TransactionCode Then
								Me.SaveDepositTransaction(0, False, 0)
							End If
							Return True
					End Select
				Case Else
					Status = True
				End Select
			End With
			Return Status
		Catch ex As Exception
		Throw LANVOVEXError(ex, "UpdateAccountsInsertModeAuthorised", g_modName)
		End Try
	End Function
	''' <summary>
	''' Handles an unauthorised insert (modification with status 0). No balance is posted; only a
	''' fixed-deposit opening creates its deposit record. Unlike the authorised path, source 1055 is
	''' not excluded here.
	''' </summary>
	Private Function UpdateAccountsInsertModeUnAuthorised() As Boolean
		
		 
		Try
			Dim Status As Boolean =True

			With myAccount
				Select Case .BaseType
					Case BaseTypeEnum.SavingAccounts, BaseTypeEnum.CurrentAccount _
						, BaseTypeEnum.Cash, BaseTypeEnum.CashCredit
					Case BaseTypeEnum.Deposit
						Select Case VoucherType
							Case VoucherTypesEnum.FixedDepositDuringDay, VoucherTypesEnum.FixedDepositRecurring
								If VoucherTakenFrom <> ModuleTypesEnum.MODULE_GL Then 'Transfer from SB
									If mvarBranchCode = mvarTransactionCode Then
										Status = AddNewDeposit(False, False, 0)
										If Status = False Then
											Return False
										End If
									End If

								End If
							Case Else
						End Select
					Case Else
						Status = True
				End Select
			End With

			Return Status
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAccountsInsertModeUnAuthorised", g_modName)

		End Try
	End Function
	''' <summary>
	''' Chooses the update-mode handler. Authorisation, or posting offline, updates the balance. A
	''' rejection undoes a fixed-deposit opening. A deletion reverses the balance. Any other process
	''' type only refreshes or closes deposit-master data. A rejection that is offline during the
	''' day returns the Boolean default, False.
	''' </summary>
	Private Function UpdateAccountsUpdateMode() As Boolean
		Dim Status As Boolean
		Try
			If (((TrnProcessType = TransProcessEnum.Authorisation) And (mvarOffLineInd <> OffLineIndEnum.DuringDayOffLine)) _
			Or PostOffLine = True) Then
				Status = UpdateAccountsUpdateModeAutho()
			ElseIf TrnProcessType = TransProcessEnum.Rejected Then
				If mvarOffLineInd <> OffLineIndEnum.DuringDayOffLine Then
					Status = UpdateAccountsUpdateModeReject()
				End If
			ElseIf TrnProcessType = TransProcessEnum.Deletion Then
				Status = UpdateAccountsUpdateModeDelete()
			Else
				Status = True
				With myAccount
					Select Case .BaseType
						Case BaseTypeEnum.SavingAccounts, BaseTypeEnum.CurrentAccount _
							, BaseTypeEnum.Cash, BaseTypeEnum.CashCredit
						Case BaseTypeEnum.Deposit
							' Offline entries, including those being posted offline, leave the
							' deposit master untouched here.
							If (mvarOffLineInd <> OffLineIndEnum.DuringDayOffLine) And (PostOffLine = False) Then
								Select Case CrDr
									Case TransactionNatureEnum.Cheque, TransactionNatureEnum.Cash, _
										TransactionNatureEnum.Transfer
										Select Case VoucherType
											Case VoucherTypesEnum.FixedDepositDuringDay, VoucherTypesEnum.FixedDepositRecurring
												' If the deposit master is missing, it is reloaded
												' for the current deposit number before the update.
												' A failed update raises an error, which the Catch
												' wraps.
												If IsNothing(Accounts.DepositMaster) Then
													Accounts.GetRecord(AcNo, DepositNumber, mvarPrematureIntRate, mvarPreMatRate, False, False)
												End If
												Status = Accounts.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
												If Status = False Then
													Err.Raise(vbObjectError, g_modName, GetBusinessMessage(BusinessResource.TransResource, "Trn0245"))
												End If

												Return Status
											Case VoucherTypesEnum.FixedDepositClosure
												Return True
										End Select

									Case TransactionNatureEnum.DebitCheque, TransactionNatureEnum.CashDebit, _
										TransactionNatureEnum.TransferDebit
										Select Case VoucherType
											Case VoucherTypesEnum.FixedDepositConversion
												If TrnProcessType = TransProcessEnum.Authorisation Then
													Accounts.DepositMaster.Status = AccountStatusEnum.AccountClosed
													Status = Accounts.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
												End If
										End Select

									' Other transaction natures return True. Voucher types not
									' matched in the nested selections fall through and return
									' True as well.
									Case Else
										Return True

								End Select
							End If
						Case Else
							''OK Break
					End Select
				End With

			End If
			Return Status

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAccountsUpdateMode", g_modName)
		End Try
	End Function
	''' <summary>
	''' Reverses the entry's balance effect by passing the Deletion process type to the data layer,
	''' using a local data object rather than the shared field.
	''' </summary>
	Private Function UpdateAccountsUpdateModeDelete() As Boolean
		Dim Status As Boolean
		Dim daoBranchGLPl As New dBranchGLPL
		Dim daoGLPL As New dGLPL
		Dim objTrans As dDailytransactions
		Try
			Status = True
			objTrans = New dDailytransactions
			Status = objTrans.UpdateBalance(mvarAcNo, mvarCrDr, _
											mvarAmount, TransProcessEnum.Deletion, myAccount.BaseType, mvarBranchCode)
			objTrans = Nothing

			Return Status
		Catch ex As Exception
		Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeDelete", g_modName)
		Finally
			objTrans = Nothing
		End Try
	End Function
	''' <summary>
	''' Applies the entry's balance effect at authorisation, with a local data object.
	''' </summary>
	Private Function UpdateAccountsUpdateModeAutho() As Boolean
		Dim Status As Boolean
		Dim daoBranchGLPl As New dBranchGLPL
		Dim daoGLPL As New dGLPL
		Try
			Status = True

			Dim objTrans As New dDailytransactions
			Status = objTrans.UpdateBalance(mvarAcNo, mvarCrDr, _
										   mvarAmount, TransProcessEnum.Authorisation, myAccount.BaseType, mvarBranchCode)
			objTrans = Nothing
			Return Status

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeAutho", g_modName)
		End Try
	End Function
	''' <summary>
	''' For a rejected credit-nature fixed-deposit opening, marks the deposit master closed and
	''' saves it. A failed save raises an error. Every other account type returns True with no
	''' change.
	''' </summary>
	Private Function UpdateAccountsUpdateModeReject() As Boolean
		Dim Status As Boolean
		Try
			Status = True

			With myAccount
				Select Case .BaseType
					Case BaseTypeEnum.SavingAccounts, BaseTypeEnum.CurrentAccount _
						, BaseTypeEnum.Cash, BaseTypeEnum.CashCredit
					Case BaseTypeEnum.Deposit
						Select Case CrDr
							Case TransactionNatureEnum.Cheque, TransactionNatureEnum.Cash, _
								TransactionNatureEnum.Transfer
								Select Case VoucherType
									Case VoucherTypesEnum.FixedDepositDuringDay, VoucherTypesEnum.FixedDepositRecurring

										.DepositMaster.Status = AccountStatusEnum.AccountClosed
										Status = .DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
										If Status = False Then
											Err.Raise(vbObjectError, g_modName, GetBusinessMessage(BusinessResource.TransResource, "Trn0245"))
										End If
								End Select
							Case Else
								''OK break
						End Select
					Case Else
						''OK break
				End Select
			End With
			Return Status

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeReject", g_modName)
		End Try
	End Function


	''' <summary>
	''' Asks the data layer whether the cheque already appears in a transaction, scoped by the
	''' current auto number and branch. The account number is converted with CLng, which rounds any
	''' fraction.
	''' </summary>
	Public Function IsChequeInTransaction(ByVal AcNo As Double, ByVal ChequeNo As Integer) As Boolean
		Dim objTrans As New dDailytransactions
		Try
			objTrans = New dDailytransactions
			IsChequeInTransaction = objTrans.IsChequeInTransaction(CLng(AcNo), ChequeNo, mvarAuto, mvarBranchCode)
			objTrans = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsChequeInTransaction", g_modName)
		End Try
	End Function
	''' <summary>
	''' Acts only on transfer debits. Cheque details are updated on authorisation or offline
	''' posting, or on a modification of an authorised status-0 entry that is not posted offline.
	''' The two conditions cannot both hold, so the update runs at most once.
	''' </summary>
	Public Sub UpdateDebitTransfer(ByRef UpdateMode As DataUpdateEnum)
		Const strProcedureName As String = g_modName & "." & "UpdateDebitTransfer"
		Dim ErrorString As String = ""
		Try
			If CrDr = TransactionNatureEnum.TransferDebit Then

				If (TrnProcessType = TransProcessEnum.Authorisation) Or (PostOffLine = True) Then
					UpdateChequeDetails(UpdateMode)
				End If

				If (TrnProcessType = TransProcessEnum.Modification) And (PostOffLine = False) AndAlso (Authorised = AuthorisedEnum.Authorised) _
				And (Status = 0) Then
					UpdateChequeDetails(UpdateMode)
				End If

				' The DBNull check comes first because CBool would fail on a DBNull value.
				If Not IsDBNull(IsChqOfConstituentBank) Then
					If CBool(IsChqOfConstituentBank) = True Then
						''Updation For TB
						UpdateTrnSplForConstBankDDChq()
					End If
				End If
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateDebitTransfer", g_modName)
		End Try
	End Sub
	''' <summary>
	''' Passes the unauthorised-entry query to the data layer, with the account number converted by
	''' CLng.
	''' </summary>
	Public Function GetUnAuthorisedList(ByVal AcNo As Double, _
	Optional ByVal balEnq As Short = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
		Dim objTrans As New dDailytransactions
			Try
			objTrans = New dDailytransactions
			GetUnAuthorisedList = objTrans.GetUnAuthorisedList(CLng(AcNo), balEnq, pBranchCode)
			objTrans = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
		End Try
	End Function
	''' <summary>
	''' Validates a deposit before payment. It resets ErrorStr and returns False with a message for
	''' a zero account or serial number, a record not found, a closed account, a non-deposit base
	''' type or a closed deposit. Otherwise it returns True from GetRecord.
	''' </summary>
	Public Function DepositPayment(ByRef iAcno As Double, ByRef SerialNumber As Short) As Boolean
		Try
			ErrorStr = ""
			If iAcno = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0004") & "|"
				Return False
			End If
			If SerialNumber = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0246") & "|"
				Return False
			End If
			With Accounts
				DepositPayment = .GetRecord(iAcno, SerialNumber, 0, 0, True, True)
				' When the record is not found, the function value is already False, so the jump
				' exits with False.
				If DepositPayment = False Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
					GoTo ExitFunction
				End If

				If Accounts.Status = AccountStatusEnum.AccountClosed Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
					Return False
				End If

				If .BaseType <> BaseTypeEnum.Deposit Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0247") & "|"
					Return False
				End If

				If Accounts.DepositMaster.Status = AccountStatusEnum.AccountClosed Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0081") & "|"
					Return False
				End If
			End With
	ExitFunction:
		Catch ex As Exception
			Throw LANVOVEXError(ex, "DepositPayment", g_modName)
		End Try
	End Function
	
End Class
