' Validates a pending transaction against account and scheme rules. Failures append message text,
' usually ending in "|", to ErrorStr and make the method return False rather than throw.
' IsValidIntMatDistributionPct checks an account-and-percent distribution string.
' IsValidForPartWithdrawal checks mvarAmount against deposit and branch account-type limits.
' IsValidDebits runs account-wide debit checks, then passes control to a cash, clearing or
' transfer validator chosen by CrDr. All three read state kept on the class (myAccount,
' mvarAmount, mvarAcNo, mvarTrnDate, ErrorStr, WarningMessages), so myAccount must be loaded
' first. Unexpected exceptions are wrapped by LANVOVEXError with the method name and rethrown.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Components
Imports Solroza.Banking.CBS.Interfaces
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData.dEmployeeSalAccount
Imports Solroza.Banking.CBS.CBSBusiness
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	
	
	''' <summary>
	''' pStr holds "acno^pct" entries separated by "|". Each failed check sets the result False and
	''' moves on, so one call can gather every message. The loops stop at UBound minus one, so the
	''' last piece is never read and the final entry must end with "|". For example,
	''' "101^60|102^40|" splits into three pieces and only indices 0 and 1 are checked.
	''' </summary>
	Private Function IsValidIntMatDistributionPct(ByVal pStr As String, ByVal ChkForInt As Byte) As Boolean
		
		Dim ValSplit As Object
		Dim ValSplitAmount As Object
		Dim iCntr As Short
		Dim iCntr2 As Short
		Dim TotalPct As Short
		Dim dblAcNo As Double
		' 1 -> Interest Distribution Mode
		' 2 -> Maturity Distribution Mode
		
		Dim AcDetails As New bAccounts
		
		Try
			IsValidIntMatDistributionPct = True
			' An empty string adds the mode-specific message but does not exit. Split then yields
			' one piece, so both loops run zero times.
			If Trim(pStr) = "" Then
				If ChkForInt = 1 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0084") & "|"
				ElseIf ChkForInt = 2 Then 
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0085") & "|"
				End If
				IsValidIntMatDistributionPct = False
			End If
			
			AcDetails = New bAccounts
			ValSplit = Split(pStr, "|")
			For iCntr = CShort(0) To CShort(UBound(ValSplit)) - CShort(1)
				'UPGRADE_WARNING: Couldn't resolve default property of object ValSplit(iCntr). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ValSplitAmount = Split(ValSplit(iCntr), "^")
				'UPGRADE_WARNING: Couldn't resolve default property of object ValSplitAmount(0). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				dblAcNo = Val(ValSplitAmount(0))
				' Entries whose account part is zero or non-numeric (Val gives 0) are skipped, and
				' their percentage is not added to TotalPct.
				If dblAcNo = 0 Then Continue For
				'UPGRADE_WARNING: Couldn't resolve default property of object ValSplitAmount(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				TotalPct = TotalPct + Val(ValSplitAmount(1))
				
				' GetRecord loads the account into AcDetails. In interest mode, a base type 6
				' account whose scheme nature is not "R" is rejected, and the message carries the
				' 1-based entry position (iCntr + 1).
				If AcDetails.GetRecord(dblAcNo, Nothing, 0, 0, True, True) Then
					If ChkForInt = 1 Then
						If AcDetails.BaseType = 6 And (AcDetails.AccountType.SchemeNature <> "R") Then
							ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0086"), iCntr + 1) & "|"
							IsValidIntMatDistributionPct = False
						End If
					End If
				Else
					' When the lookup fails, the message carries the account number and the
					' lookup's own ErrorStr, using a different key for each mode.
					If ChkForInt = 1 Then
						ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0087"), dblAcNo, (AcDetails.ErrorStr)) & "|"
					Else
						ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0088"), dblAcNo, (AcDetails.ErrorStr)) & "|"
					End If
					IsValidIntMatDistributionPct = False
				End If
			Next iCntr
			' The second pass compares each entry only with later entries, so every pair is
			' checked once. An account listed three times produces three duplicate messages:
			' (0,1), (0,2) and (1,2).
			For iCntr = CShort(0) To CShort(UBound(ValSplit)) - CShort(1)
				'UPGRADE_WARNING: Couldn't resolve default property of object ValSplit(iCntr). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				ValSplitAmount = Split(ValSplit(iCntr), "^")
				'UPGRADE_WARNING: Couldn't resolve default property of object ValSplitAmount(0). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				dblAcNo = Val(ValSplitAmount(0))
				' Zero and negative account numbers are left out of the duplicate check.
				If (dblAcNo = 0) Or (Val(ValSplitAmount(0)) <= 0) Then Continue For
				
				For iCntr2 = iCntr + 1 To CShort(UBound(ValSplit)) - CShort(1)
					'UPGRADE_WARNING: Couldn't resolve default property of object ValSplit(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					ValSplitAmount = Split(ValSplit(iCntr2), "^")
					If iCntr2 <> iCntr Then
						'UPGRADE_WARNING: Couldn't resolve default property of object ValSplitAmount(0). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
						If dblAcNo = Val(ValSplitAmount(0)) Then
							IsValidIntMatDistributionPct = False
							ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0089"), CStr(dblAcNo)) & "|"
						End If
					End If
				Next iCntr2
			Next iCntr
			' Only a total above 100 is rejected; totals of 100 or less pass. For example, 60 + 50
			' = 110 appends the header, mode and footer messages plus the total "110".
			If TotalPct > 100 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0090") & "|"
				If ChkForInt = 1 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0091") & "|"
				ElseIf ChkForInt = 2 Then 
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0092") & "|"
				End If
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0093") & "|"
				ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0094"), CStr(TotalPct)) & "|"
				IsValidIntMatDistributionPct = False
				Exit Function
			End If
			
			Exit Function
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValidIntMatDistributionPct", g_modName)
		Finally
			'UPGRADE_NOTE: Object AcDetails may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			AcDetails = Nothing
		End Try
	End Function
	
	''' <summary>
	''' The deposit master's own check runs first. If it fails, its ErrorStr is appended and the
	''' account-type limits are not examined. If no branch account-type record exists, the amount
	''' passes.
	''' </summary>
	Private Function IsValidForPartWithdrawal() As Boolean
		
		Dim AccountClassInstance As New bAccountTypeBr
		Dim IsRecordExists As Boolean
		Dim ThisPartWithAllowAmount As Decimal
		Dim result As Boolean
		
		Try
			result = True
			If myAccount.DepositMaster.IsValidForPartWithdrawal(myAccount.CurrencyCode) = False Then
				ErrorStr = ErrorStr & myAccount.DepositMaster.ErrorStr
				result = False
			Else
				AccountClassInstance = New bAccountTypeBr
				
				With AccountClassInstance
					IsRecordExists = .GetRecord(mvarAcNo, gBranchCode(mvarAcNo), myAccount.CurrencyCode, True)
					If IsRecordExists Then
						' Each limit below is checked separately, so one call can report several
						' failures.
						If mvarAmount < .MinAmountWithdrawal Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0095") & "|"
							result = False
						End If
						If .MaxAmountPartWithdrawal <> 0 Then
							' The allowance is the percentage of the deposit, truncated by Int,
							' minus what has already been withdrawn. With deposit 10000, 25% and
							' 1000 withdrawn, the allowance is 2500 - 1000 = 1500, so 1600 fails.
							ThisPartWithAllowAmount = Int(myAccount.DepositMaster.DepositAmount * .MaxAmountPartWithdrawal / 100) - myAccount.DepositMaster.PartWithdrawal
							If mvarAmount > ThisPartWithAllowAmount Then
								ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0096"), Trim(VB6.Format(ThisPartWithAllowAmount, "##########0.00"))) & "|"
								result = False
							End If
						End If
						If .InMultipleOfAmount <> 0 Then
							' The amount above the minimum must be a whole number of multiples. A
							' fractional multiple is scaled by 100 on both sides. With minimum
							' 100, multiple 0.25 and amount 100.50, the result is 50 / 25 = 2,
							' which passes. With minimum 100, multiple 50 and amount 275, the
							' result is 175 / 50 = 3.5, which fails.
							If .InMultipleOfAmount < 1 Then
								ThisPartWithAllowAmount = (mvarAmount - .MinAmountWithdrawal) * 100 / (.InMultipleOfAmount * 100)
							Else
								ThisPartWithAllowAmount = (mvarAmount - .MinAmountWithdrawal) / .InMultipleOfAmount
							End If
							If ThisPartWithAllowAmount - System.Math.Round(CDec(Int(ThisPartWithAllowAmount))) <> 0 Then
								'this error message is complete messagekey
								ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0097"), Trim(VB6.Format(.InMultipleOfAmount, "##########0.00"))) & "|"
								result = False
							End If
						End If
						If .MinDueInstalmentPartWithdrawal > 0 Then
							' After the withdrawal, the remaining deposit must still cover the
							' required number of instalments. With deposit 12000, 2000 withdrawn
							' and amount 4000, 6000 remains, which covers 3 instalments of 1000.
							ThisPartWithAllowAmount = myAccount.DepositMaster.DepositAmount - myAccount.DepositMaster.PartWithdrawal - mvarAmount
							If ThisPartWithAllowAmount < (.MinDueInstalmentPartWithdrawal * myAccount.DepositMaster.InstallmentAmount) Then
								ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0643"), .MinDueInstalmentPartWithdrawal) & "|"
								result = False
							End If
						End If
					End If
					
				End With
				'UPGRADE_NOTE: Object AccountClassInstance may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				AccountClassInstance = Nothing
			End If
			IsValidForPartWithdrawal = result
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValidForPartWithdrawal", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Hard failures return at once. Some findings only add warning text. Checks run in the order
	''' written, and the nature-specific validator runs only if every earlier check passes.
	''' </summary>
	Private Function IsValidDebits() As Boolean
		Dim TodaysDebitRecord As dDailytransactions
		
		Try
			Dim secInstance As bInspectionTransaction
			Dim TransDate As Object
			Dim HB As Decimal
			
			' For base type 4 with expired insurance, the method returns False without appending
			' text itself when debits after expiry are not allowed.
			If myAccount.BaseType = 4 Then
				If isInsuranceExpired(Me.AcNo, Me.BranchCode) = True Then
					If isDrTrnAllowedAfterInsExp(myAccount.AcType, myAccount.CurrencyCode) = False Then
						Return False
					End If
				End If
			End If
			
			' Base type 11 accounts are never debited here.
			If myAccount.BaseType = 11 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1021") & "|"
				Return False
			End If
			
			' Under CBS, a negative inspection status or an expired valuation writes text to both
			' ErrorStr and WarningMessages but does not by itself make the method return False.
			If _BankNature = BankNatureEnum.CBS Then
				'Getting the branch daate to check the valuation Expiry date for Adv Sec...
				TransDate = FetchWorkingDate(myAccount.BranchCode)
				'getting Inspection status from loder table...
				secInstance = New bInspectionTransaction
				If secInstance.GetInspectionStatus(TransDate, myAccount.CustomerNumber) Then
					ErrorStr = ErrorStr & "Inspection Status is Negative in Some of the A/c for Customer " & myAccount.CustomerNumber
					WarningMessages = WarningMessages & "Inspection Status is Negative in Some of the A/c for Customer " & myAccount.CustomerNumber
				End If
				'Checking the Valuation is Expired or Not...
				If secInstance.CheckValuationDateExpire(TransDate, myAccount.AcNo) Then
					ErrorStr = ErrorStr & " Security Valuation is Due for Some Security "
					WarningMessages = WarningMessages & " Security Valuation is Due for Some Security "
				End If
				secInstance = Nothing
			End If
			 
			'Check if user has not given this A/c No in queue...
			If myAccount.AccountType.IsUnAuthoTrnAmtchecknotReqInBal = 0 AndAlso (_BankNature = BankNatureEnum.ILA Or _BankNature = BankNatureEnum.Er_De_CBS Or _BankNature = BankNatureEnum.GEN) AndAlso (TrnProcessType = TransProcessEnum.Entry And (myAccount.BaseType = 2 Or myAccount.BaseType = 3 Or myAccount.BaseType = 4)) Then
				If _BankNature <> BankNatureEnum.ILA Then
					HB = GetMarginAmountForRefAcno(myAccount.AcNo)
				End If
				' The balance check runs only when queued debits or margin exist.
				If myAccount.AccountMaster.ShadowDr + HB > 0 Then
					Dim AvlBalAftOutTrn As Decimal
					AvlBalAftOutTrn = (myAccount.AccountMaster.ClearBalance - myAccount.AccountMaster.ShadowDr) - myAccount.AccountMaster.FreezingAmount + myAccount.AccountMaster.DrawingPower + myAccount.AccountMaster.FlexiBalance - HB
					If AvlBalAftOutTrn - mvarAmount < 0 Then
						ErrorStr = ErrorStr & "There are un-authorised debit entries in the queue for this account, Further debits are not allowed until unauthorised entries are cleared" & "|".ToString
						Return False
					End If
				End If
			End If
			
			' For base type 1, when TrnAllow is neither 0 nor 2, the operator needs access right 2
			' on the account. Any exception from that check counts as a denial and is not
			' rethrown.
			If myAccount.BaseType = 1 Then
				If _BankNature = BankNatureEnum.CBS OrElse _BankNature = BankNatureEnum.ILA OrElse _BankNature = BankNatureEnum.Er_De_CBS OrElse _BankNature = BankNatureEnum.ERP OrElse _BankNature = BankNatureEnum.Er_De_DBI Then
					If myAccount.GLPL.TrnAllow <> 0 AndAlso myAccount.GLPL.TrnAllow <> 2 Then
						Dim clsAcRights As dAcAccessRights
						clsAcRights = New dAcAccessRights
						Try
							If clsAcRights.IsValidAcForAccess(OperatorID, AcNo, 2) = False Then
								ErrorStr = ErrorStr & "Debit entry not allowed in this account" & "|"
								Return False
							End If
						Catch ex As Exception
							ErrorStr = ErrorStr & "Debit entry not allowed in this account" & "|"
							Return False
						Finally
							'UPGRADE_NOTE: Object clsAcRights may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
							clsAcRights = Nothing
						End Try
					End If
				End If
			End If
			
			'Check If Thanks Letter Acknowledgement Received for TDS...
			If myAccount.AccountType.ThanksLetterAckReq = 1 AndAlso myAccount.AccountMaster.LetterReceived = 0 Then
				ErrorStr = ErrorStr & "Thanks, Letter Acknowledgement not Received.|"
				Return False
			End If
			
			' The withdrawal-limit and monthly-count rules apply only to base types 2 and 3, and
			' only when CrDr is above 3.
			If CrDr > 3 Then
				If myAccount.BaseType = 2 OrElse myAccount.BaseType = 3 Then
					'Checking the Daily Withdrawal Limit...
					If myAccount.AccountMaster.DailyWithLimit > 0 Then
						If mvarAmount < myAccount.AccountMaster.DailyWithLimit Then
							ErrorStr = ErrorStr & "Transaction amount less than party's daily withdrawal limit."
							TodaysDebitRecord = Nothing
							Return False
						End If
					End If
					'Checking the Weekly Withdrawal Limit...
					If myAccount.AccountMaster.WeeklyWithLimit > 0 Then
						TodaysDebitRecord = New dDailytransactions
						' The weekly limit is compared with this amount plus the total returned by
						' GetTodaysDebit.
						If (mvarAmount + TodaysDebitRecord.GetTodaysDebit(myAccount.AcNo)) > myAccount.AccountMaster.WeeklyWithLimit Then
							ErrorStr = ErrorStr & "Transaction amount more than party's max withdrawal limit."
							TodaysDebitRecord = Nothing
							Return False
						End If
					End If
					'For Saving
					Dim ChkVal As Integer
					' The monthly debit count starts warning two below the limit. With a limit of
					' 5, counts of 3 or 4 only warn. At 5 or more the debit is rejected when
					' BankingMethod is 1 or AcOpenWithoutKYC is above 0; otherwise it is still
					' only a warning.
					If (myAccount.AccountType.BaseType = 2 AndAlso myAccount.AccountType.NoOfWithPerMonth > 0) Then
						If IsNothing(TodaysDebitRecord) Then
							TodaysDebitRecord = New dDailytransactions
						End If
						
						' CDate throws if mvarTrnDate does not hold a date, and the error is
						' rethrown through LANVOVEXError. On the first of a month the count is taken
						' for the transaction date, otherwise for the day before.
						If CDate(mvarTrnDate).Day = 1 Then
							ChkVal = TodaysDebitRecord.GetTotalDebitRecInMonth(myAccount.AcNo, mvarTrnDate)
						Else
							ChkVal = TodaysDebitRecord.GetTotalDebitRecInMonth(myAccount.AcNo, CDate(mvarTrnDate).AddDays(-1))
						End If
						If ChkVal >= (myAccount.AccountType.NoOfWithPerMonth - 2) Then
							WarningMessages = WarningMessages & " Total No. of Debit Transactions Exceeds."
							If ChkVal >= myAccount.AccountType.NoOfWithPerMonth Then
								If myAccount.AccountType.BankingMethod = 1 Then
									ErrorStr = ErrorStr & "Total No. of Debit Transactions Exceeds." & "|"
									TodaysDebitRecord = Nothing
									Return False
								ElseIf ChkVal >= myAccount.AccountType.NoOfWithPerMonth Then 
									
									If Val(CStr(myAccount.AccountType.AcOpenWithoutKYC) & "") > 0 Then
										ErrorStr = ErrorStr & "Total No. of Debit Transactions Exceeds." & "|"
										TodaysDebitRecord = Nothing
										Return False
									End If
								End If
							End If
							TodaysDebitRecord = Nothing
						End If
					End If
				End If
			End If
			
			
			' CrDr picks the nature-specific validator, and that validator's result becomes this
			' method's result. Any other value passes.
			Select Case CrDr
				
				Case TransactionNatureEnum.Cash
					Return IsValidDebitsCash
					
				Case TransactionNatureEnum.Clearing
					Return IsValidDebitsClearing
					
				Case TransactionNatureEnum.Transfer
					Return IsValidDebitsTransfer
					
				Case Else
					Return True
			End Select
			
			
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValidDebits", g_modName)
		Finally
			'UPGRADE_NOTE: Object TodaysDebitRecord may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			TodaysDebitRecord = Nothing
		End Try
	End Function

End Class
