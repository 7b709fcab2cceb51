' Runs batch postings on the shared transaction object objDaily, driven by rows that the
' data-layer classes return for WorkingDate. PendingChargesAtCredit collects pending charges from
' customer accounts and pairs each collection with a posting to the row's PL account, then writes
' the updated rows back. GenerateIBITEntries posts a chain of four inter-branch legs for each row
' and marks the row done. GenerateCancelPointerSQROFFEntries posts two opposite-side legs for each
' pointer or cash-in-transit row. TrnFieldINI must run after objDaily is created, because it
' resets the fields that DailyTransaction reads.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFriTrans : Inherits BusinessCommon


	''' <summary>
	''' Returns True once every row has been tried; any exception is rethrown through LANVOVEXError.
	''' blnMarkToGL decides whether a partial collection is allowed for an account whose balance is
	''' short.
	''' </summary>
	Public Function PendingChargesAtCredit() As Boolean

		Dim blnMarkToGL As Boolean
		Dim objBankParameters As New bBankParameters
		Try
			Dim BaseTable As DataTable
			Dim rsPendingCharges As DataRow
			Dim AvlBal As Decimal
			Dim dtNewDate As dNewDate
			Dim lngChargesNo As Short
			Dim objAcc As bAccounts
			BaseTable = New DataTable
			dtNewDate = New dNewDate
			AvlBal = 0
			dtNewDate = New dNewDate
			' objDaily must exist before TrnFieldINI, which calls objDaily.InitTrn.
			objDaily = New bDailyTransactions
			TrnFieldINI()
			FriTransTable = False
			FriTrnID = 99
			blnMarkToGL = objBankParameters.CheckBalanceForPendingCharges
			dtNewDate.InitialisePendingCharges()
			' The loop edits the rows of rsMain in memory, and UpdateRecord later saves those
			' edits.
			rsMain = dtNewDate.GetRecordPendingChargesAtCredit(blnMarkToGL)
			For Each rsPendingCharges In rsMain.Rows
				objAcc = objDaily.Accounts
				' Both lookups fill the same objDaily.Accounts object, so after the second
				' GetRecord, objAcc holds the customer account. The PL lookup only checks that the
				' PL account exists.
				If objAcc.GetRecord(rsPendingCharges!PLAcNo) Then
					objAcc = objDaily.Accounts
					If objAcc.GetRecord(rsPendingCharges!AcNo) Then
						AvlBal = objAcc.AccountMaster.NetBalance
						Try
							' For BaseType 4 the withdrawable fund is used instead. If reading it
							' throws, the error is swallowed and the NetBalance read just above
							' stays in force.
							If objAcc.BaseType = 4 Then
								AvlBal = objAcc.AccountMaster.WithdrawableFund
							Else
								AvlBal = objAcc.AccountMaster.NetBalance
							End If
						Catch ex As Exception

						End Try
						lngChargesNo = IIf(IsDBNull(rsPendingCharges!ChargesNo), 0, rsPendingCharges!ChargesNo)
						' The comparison is strict, so a balance equal to the pending amount takes
						' the Else branch. Example: pending 500 and balance 300 gives Amount 300
						' when blnMarkToGL is False, and the row is skipped when it is True. With
						' a balance of 800, Amount is 500.
						If rsPendingCharges!PendingAmount > 0 And AvlBal > 0 Then
							Amount = 0
							If AvlBal > rsPendingCharges!PendingAmount Then
								Amount = rsPendingCharges!PendingAmount
							Else
								If blnMarkToGL Then
									GoTo NextData
								End If
								Amount = AvlBal
							End If
							FritransBatch = 0
							ScrollId = 0
							' A null or zero TrnType on the row falls back to 15.
							If IIf(IsDBNull(rsPendingCharges!TrnType), 0, rsPendingCharges!TrnType) = 0 Then
								TrnType = 15
							Else
								TrnType = rsPendingCharges!TrnType
							End If
							' This is the customer leg. The PL leg below reuses Amount, BranchCode
							' and LedgerNumber and changes only Acno, CreditDebit, TrnType and
							' Particulars.
							CreditDebit = 6
							Acno = objAcc.AcNo
							BranchCode = objAcc.BranchCode
							Particulars = SetChargesParticulars(IIf(IsDBNull(rsPendingCharges!ChargesNo), 0, rsPendingCharges!ChargesNo))
							If Not IsDateNull(rsPendingCharges!ChargesDate) Then
								Particulars = Particulars & " For Date :" & rsPendingCharges!ChargesDate.ToString("dd-MM-yyyy")
							End If
							LedgerNumber = objAcc.Ledger
							DailyTransaction()
							Acno = rsPendingCharges!PLAcNo
							CreditDebit = 3
							TrnType = 3
							Particulars = "Pending charges from " & objAcc.AccountMaster.Acno
							DailyTransaction()
							' Example: pending 500, collected null, Amount 300 leaves
							' PendingAmount 200 and CollectedAmount 300.
							rsPendingCharges!CollectionDate = WorkingDate
							rsPendingCharges!CollectOperator = UserId
							rsPendingCharges!CollectSupervisor = UserId
							rsPendingCharges!CollectedAmount = IIf(IsDBNull(rsPendingCharges!CollectedAmount), 0, rsPendingCharges!CollectedAmount) + Amount
							rsPendingCharges!PendingAmount = rsPendingCharges!PendingAmount - Amount
						End If
					End If
				End If
' Skipped rows jump here and keep their in-memory values unchanged.
NextData:

			Next
			' UpdateRecord receives the table under this name.
			rsMain.TableName = "pendingcharges"
			dtNewDate.UpdateRecord(rsMain)
			dtNewDate.UpdatePendingCharges()
			PendingChargesAtCredit = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PendingChargesAtCredit", g_modName)
		Finally
			objBankParameters = Nothing
		End Try


	End Function

	''' <summary>
	''' Clears every transaction field before the first posting, so no value from an earlier call
	''' carries into it. ValueDate becomes DBNull, not a date.
	''' </summary>
	Private Sub TrnFieldINI()

		Try

			objDaily.InitTrn()
			Acno = 0
			CreditDebit = 0
			FritransBatch = 0
			ScrollId = 0
			TrnType = 0
			Amount = 0
			Particulars = ""
			BranchCode = 0
			LedgerNumber = 0
			ValueDate = DBNull.Value
			BCRemarks = ""
			Favouring = ""
			RemiterName = ""
			SUBTRCODE = ""
		Catch ex As Exception
			Throw LANVOVEXError(ex, "TrnFieldINI", g_modName)
		End Try

	End Sub

	''' <summary>
	''' Rows missing either account are skipped without posting or marking. For each other row, a
	''' fresh bDailyTransactions posts up to four legs, and each leg runs only if the previous
	''' insert succeeded. The day-end indicator is set only when the last leg succeeds.
	''' </summary>
	Public Function GenerateIBITEntries() As Boolean
		Dim dtIBIT As New dIBITTransactions
		Dim rsPointer As DataTable
		Dim rsData As DataRow
		Dim AcHO As Double, AcResp As Double
		Dim Flag As Boolean
		Try
			rsPointer = dtIBIT.GetDayEndListForEntryGenAndMarking(WorkingDate)
			If rsPointer Is Nothing Then Return True
			If rsPointer.Rows.Count = 0 Then Return True
			For Each rsData In rsPointer.Rows
				AcHO = IIf(IsDBNull(rsData.Item("HOAcno")) = True, 0, rsData.Item("HOAcno"))
				AcResp = IIf(IsDBNull(rsData.Item("RespAcno")) = True, 0, rsData.Item("RespAcno"))
				' Setting Flag to True here means a skipped row still reports success if it is the
				' last row.
				If AcHO = 0 Or AcResp = 0 Then
					Flag = True
				Else
					Flag = False
					objDaily = New bDailyTransactions
					With objDaily
						.AcNo = AcHO
						.BranchCode = rsData.Item("BranchCode")
						.TrnDate = WorkingDate
						.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
						.Amount = rsData.Item("Amount")
						.TrnType = 3
						.VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
						.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Transfer
						.EntryNode = mvarNodeID
						.AuthorisationNode = mvarNodeID
						.EntryTime = Now
						.AuthorisationTime = Now
						.OperatorID = UserId
						.Supervisor = UserId
						.SystemGenerated = 1
						.Authorised = 1
						.TrnProcessType = Enums.EnumClass.TransProcessEnum.InterBranch
						.Particulars = "IBIT Dr HO Entry For Originating Branch"
						.ScrollID = 0
						.TDBatchNumber = 0
						' CRDR below 4 reverses every leg. Example: CRDR 2 gives HO credit,
						' originating debit, responding credit and HO debit. CRDR 5 gives debit,
						' credit, debit, credit.
						If rsData.Item("CRDR") < 4 Then
							.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
							.Particulars = "IBIT Cr HO Entry For Originating Branch"
						End If
						If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate) Then
							.AcNo = rsData.Item("OAcno")
							.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
							.Particulars = "IBIT Originating Branch Entry"
							If rsData.Item("CRDR") < 4 Then
								.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
							End If
							If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate) Then
								.AcNo = AcResp
								.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
								' The third and fourth legs are booked at the responding branch.
								' The first two are booked at the row's BranchCode.
								.BranchCode = rsData.Item("RespBrCode")
								.Particulars = "IBIT Responding Branch Entry"
								If rsData.Item("CRDR") < 4 Then
									.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
								End If
								If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate) Then
									.AcNo = AcHO
									.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
									.BranchCode = rsData.Item("RespBrCode")
									.Particulars = "IBIT Cr HO Entry For Responding Branch"
									If rsData.Item("CRDR") < 4 Then
										.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
										.Particulars = "IBIT Dr HO Entry For Responding Branch"
									End If
									Flag = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate)
								End If
							End If
						End If
					End With
					If Flag Then
						dtIBIT.UpdateDayEndIndicator(rsData.Item("Auto"), CDate(rsData.Item("TrnDate")), rsData.Item("BranchCode"))
					End If
				End If
			Next
			' Returns only the Flag of the last row. A failed row earlier in the loop is not
			' reflected if a later row succeeds.
			Return Flag
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateIBITEntries", g_modName)
		Finally
			rsPointer = Nothing
			dtIBIT = Nothing
		End Try
	End Function
	''' <summary>
	''' pInd 1 reads pointer transactions and pInd 2 reads cash-in-transit rows. Any other value
	''' leaves rsPointer as Nothing, so the function returns True with nothing posted.
	''' </summary>
	Public Function GenerateCancelPointerSQROFFEntries(ByVal pInd As Integer) As Boolean
		Dim dtSquareOff As dPointerTransactions
		Dim dtCashTrans As dTrnCashInTransit
		Dim rsPointer As DataTable
		Dim rsData As DataRow
		Dim AcHO As Double, AcResp As Double
		Dim Flag As Boolean
		Try

			If pInd = 1 Then
				dtSquareOff = New dPointerTransactions
				rsPointer = dtSquareOff.GetDayEndListForCancelSQUAREOFF(0, WorkingDate)
			ElseIf pInd = 2 Then
				dtCashTrans = New dTrnCashInTransit
				rsPointer = dtCashTrans.GetDayEndListForCancelSQUAREOFF(0, WorkingDate)
			End If
			If rsPointer Is Nothing Then Return True
			If rsPointer.Rows.Count = 0 Then Return True
			' One objDaily is reused for every row, so fields set for one row stay until they are
			' overwritten.
			objDaily = New bDailyTransactions()
			With objDaily
				For Each rsData In rsPointer.Rows
					AcHO = IIf(IsDBNull(rsData.Item("AcNo")) = True, 0, rsData.Item("AcNo"))
					AcResp = IIf(IsDBNull(rsData.Item("RemBrGateWayAcno")) = True, 0, rsData.Item("RemBrGateWayAcno"))
					' Only rows with both a positive AcNo and a positive gateway account are
					' posted. Other rows are skipped silently.
					If AcHO > 0 And AcResp > 0 Then
						.TransactionCode = rsData.Item("RemBrCode")
						.BranchCode = rsData.Item("RemBrCode")
						.AcNo = AcHO
						.TrnDate = WorkingDate
						' Example: CRDR 2 debits AcNo and credits the gateway account. CRDR 5 does
						' the reverse.
						If rsData.Item("CRDR") < 4 Then
							.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
						Else
							.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
						End If
						.Amount = rsData.Item("Amount")
						.VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
						.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Transfer
						.TrnType = 3
						.EntryNode = mvarNodeID
						.AuthorisationNode = mvarNodeID
						.EntryTime = Now
						.AuthorisationTime = Now
						.OperatorID = UserId
						.Supervisor = UserId
						.SystemGenerated = 1
						.Authorised = 1
						.TrnProcessType = Enums.EnumClass.TransProcessEnum.InterBranch
						.Particulars = "Cancel Square OFF Entry"
						If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate) Then
							.BranchCode = rsData.Item("RemBrCode")
							.AcNo = AcResp
							.TrnType = 3
							' The second leg always takes the opposite side of the first leg.
							If .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit Then
								.CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
							Else
								.CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
							End If
							' The voucher type depends on the source: CancelSqrOffBrGWC for
							' pointer rows and CancelNewCashFromHO for cash-in-transit rows.
							.VoucherType = Enums.EnumClass.VoucherTypesEnum.CancelSqrOffBrGWC
							If pInd = 2 Then
								.VoucherType = Enums.EnumClass.VoucherTypesEnum.CancelNewCashFromHO
							End If
							.VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Transfer
							.Authorised = 1
							.TrnProcessType = Enums.EnumClass.TransProcessEnum.InterBranch
							.SystemGenerated = 1
							.Amount = rsData.Item("Amount")
							If pInd = 1 Then
								.PointerTrans = New bPointerTransactions
								With .PointerTrans
									.OrgAutoNo = rsData.Item("Auto")
									.OrgCancelAutoNo = IIf(IsDBNull(rsData.Item("CancelRefAuto")) = True, 0, rsData.Item("CancelRefAuto"))
									' CDate throws on a DBNull CancelRefDate, which sends control
									' to the Catch block and stops the whole batch.
									.OrgCancelRefDate = CDate(rsData.Item("CancelRefDate"))
									.OrgTrnDate = CDate(rsData.Item("TrnDate"))
								End With
							ElseIf pInd = 2 Then
								.TrnCashInTransit = New bTrnCashInTransit
								With .TrnCashInTransit
									.OrgTrnAuto = rsData.Item("Auto")
									.OrgCancelAutoNo = IIf(IsDBNull(rsData.Item("CancelRefAuto")) = True, 0, rsData.Item("CancelRefAuto"))
									.OrgCancelRefDate = CDate(rsData.Item("CancelRefDate"))
									.OrgBranchCode = rsData.Item("RemBrCode")
									.OrgTrnDate = rsData.Item("TrnDate")
								End With
							End If
							' The result of the second insert is ignored, and the function still
							' returns True.
							.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate)
							' Clearing both references stops the next row's first leg from
							' carrying this row's source details.
							.PointerTrans = Nothing
							.TrnCashInTransit = Nothing
						End If
					End If

				Next
			End With
			Return True
		Catch ex As Exception
			dtSquareOff = Nothing
			rsPointer = Nothing
			Throw LANVOVEXError(ex, "GenerateCancelPointerSQROFFEntries", g_modName)
		Finally
			rsPointer = Nothing
			dtSquareOff = Nothing
		End Try
	End Function
End Class
