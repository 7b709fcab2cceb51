' Checks a daily transaction in stages and collects error text in ErrorStr. IsValid runs the
' stages in order: isValidGeneral, IsValidFunction, IsValidAccount, then savings/current rules,
' then IsValidCredits or IsValidDebits chosen by CrDr. A failing stage jumps to a shared exit
' label, which folds WarningMessages into ErrorStr. isValidGeneral also fills state read
' elsewhere: MaxPANAmtForCashDeposit, IsPANNoReqd, BranchMaster, BranchInCoreBank and
' BranchCityCode. Exceptions are rethrown through LANVOVEXError with the method name and
' g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports iCBSData.DAL

Partial Public Class uDailyTransactions
	Inherits BusinessCommon

	Public Function IsValid() As Boolean
		Try
			' Both message buffers are cleared so text from an earlier call does not carry into
			' this result.
			ErrorStr = ""
			WarningMessages = ""
			IsValid = True
			' A failed stage skips every later stage, so ErrorStr holds messages only up to the
			' first failing stage.
			If Not isValidGeneral Then
				IsValid = False
				GoTo IsValidErr
			End If
			If Not IsValidFunction Then
				IsValid = False
				GoTo IsValidErr
			End If
			If Not IsValidAccount Then
				IsValid = False
				GoTo IsValidErr
			End If
			' Only savings and current base types get the first-entry and new-account-period
			' checks; other base types go straight to the nature check.
			If Accounts.BaseType = Enums.EnumClass.BaseTypeEnum.SavingAccounts Or Accounts.BaseType = Enums.EnumClass.BaseTypeEnum.CurrentAccount Then
				'SB/Current Account
				If IsFirstTrnEntryofTheAc(AcNo) Then
					' This check runs only when IsFirstTrnEntryofTheAc returns True for AcNo.
					If Not isTrnValidForFirstEntry(Accounts.AcType, CrDr, BranchCode, Amount, Accounts.CurrencyCode) Then
						IsValid = False
						GoTo IsValidErr
					End If
				End If
				If blnNewAcPeriod = True Then
					If Not isTrnValidDuringNewAcPeriod((Accounts.AcType), (CrDr), Amount, BranchCode, Accounts.CurrencyCode) Then
						IsValid = False
						GoTo IsValidErr
					End If
				End If
			End If
			' The credit or debit result replaces IsValid. A nature outside these six leaves it
			' True from the earlier stages.
			Select Case CrDr
				Case Enums.EnumClass.TransactionNatureEnum.Cash, Enums.EnumClass.TransactionNatureEnum.Clearing, Enums.EnumClass.TransactionNatureEnum.Transfer
					IsValid = IsValidCredits
				Case Enums.EnumClass.TransactionNatureEnum.enmReverseCash, Enums.EnumClass.TransactionNatureEnum.enmReverseTransfer, Enums.EnumClass.TransactionNatureEnum.enmReverseClearing
					IsValid = IsValidDebits
				Case Else
			End Select
IsValidErr: 
			' On failure, warnings are moved into ErrorStr. On success they stay in
			' WarningMessages for the caller.
			If IsValid = False Then
				ErrorStr = ErrorStr & WarningMessages
				WarningMessages = ""
			End If
			Exit Function
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValid", g_modName)
		End Try
	End Function

	Private Function IsValidFunction() As Boolean
		Dim objUser As New bUsers
		Try
			IsValidFunction = True
			' A module code of 0 skips the permission lookup, and the function returns True.
			If mvarModuleCode <> 0 Then
				objUser = New bUsers
				' When TrnProcessType is 5, the supervisor and authorisation node are checked.
				' Otherwise the operator and entry node are checked.
				IsValidFunction = objUser.IsFunctionValid(mvarModuleCode, IIf(TrnProcessType = 5, mvarSupervisor, mvarOperator), IIf(TrnProcessType = 5, mvarAuthorisationNode, mvarEntryNode), mvarBranchCode, mvarAcNo)
				If IsValidFunction = False Then
					IsValidFunction = False
					ErrorStr = ErrorStr & objUser.ErrorStr & "|"
				End If
				objUser = Nothing
			End If
			IsValidFunction = IsValidFunction
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValidFunction", g_modName)
		End Try
	End Function

	Private Function isValidGeneral() As Boolean
		Dim objBankParameters As New bBankParameters
		Dim blnMasterRecord As Boolean

		Try
			isValidGeneral = True
			' Unlike IsValid, every check here runs. One call can therefore report several
			' problems, each ending with "|".
			If TrnProcessType = Enums.EnumClass.TransProcessEnum.NotSet Then
				isValidGeneral = False
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0002") & "|"
			End If
			If BranchCode <= 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0003") & "|"
				isValidGeneral = False
			End If
			If AcNo <= 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0004") & "|"
				isValidGeneral = False
			End If
			' Amounts below one paisa-sized unit are rejected. For example, 0.005, 0 and negatives
			' all fail.
			If Amount < 0.01 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0005") & "|"
				isValidGeneral = False
			End If
			' This relies on the enum's numeric order: CrDr must lie between Cash and
			' enmReverseCash, inclusive.
			If CrDr < Enums.EnumClass.TransactionNatureEnum.Cash Or CrDr > Enums.EnumClass.TransactionNatureEnum.enmReverseCash Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0006") & "|"
				isValidGeneral = False
			End If
			If Not TrnType <> 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0007") & "|"
				isValidGeneral = False
			End If
			If VoucherTakenFrom = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0008") & "|"
				isValidGeneral = False
			End If
			If VoucherType = Enums.EnumClass.VoucherTypesEnum.NotSet Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0009") & "|"
				isValidGeneral = False
			End If
			' Either an operator or a channel ID is enough. The check fails only when both are 0.
			If Operator_Renamed = 0 And ChannelID = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0010") & "|"
				isValidGeneral = False
			End If

			objBankParameters = New bBankParameters
			blnMasterRecord = objBankParameters.GetRecord
			MaxPANAmtForCashDeposit = objBankParameters.PANCashAmount

			' A PAN number is flagged only for cash credit vouchers at entry, and only when the
			' bank parameter is Yes. IsPANNoReqd is only ever set to True here.
			If CrDr = Enums.EnumClass.TransactionNatureEnum.Cash And VoucherType = Enums.EnumClass.VoucherTypesEnum.CreditVoucher Then
				If TrnProcessType = Enums.EnumClass.TransProcessEnum.Entry Then
					If objBankParameters.PANNoRequired = Enums.EnumClass.YesNoEnum.Yes Then
						IsPANNoReqd = True
					End If
				End If
			End If
			' While the bank-wide system lock equals 1, reversals are refused.
			If TrnProcessType = Enums.EnumClass.TransProcessEnum.Reversal Then
				If objBankParameters.SystemLock = 1 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0013") & "|"
					isValidGeneral = False
				End If
			End If
			objBankParameters = Nothing

			'Check for Branch validity and Maintenance Lock etc
			BranchMaster = New bBranchMaster
			With BranchMaster
				blnMasterRecord = .GetRecord(BranchCode)
				' Any core banking status other than dSwitchOff counts as in core banking.
				BranchInCoreBank = Not (.CoreBankingStatus = Enums.EnumClass.CoreBankingEnum.dSwitchOff)
				If blnMasterRecord = False Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0014") & "|"
					isValidGeneral = False
				Else
					BranchCityCode = .CityCode
					' These branch checks are exclusive, so at most one message is added. System
					' lock comes first, and registrar vouchers pass it. Maintenance mode comes
					' next, then the working date must equal TrnDate.
					If .SystemLock <> 0 Then
						If VoucherTakenFrom <> Enums.EnumClass.ModuleTypesEnum.ModuleRegistrar Then
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0015") & "|"
							isValidGeneral = False
						End If
					ElseIf .MaintainanceMode <> 0 Then
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0016") & "|"
						isValidGeneral = False
					ElseIf CDate(.WorkingDate) <> CDate(TrnDate) Then
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0017") & "|"
						isValidGeneral = False
					End If
				End If
			End With

			objBankParameters = Nothing
			Exit Function
		Catch excep As Exception
			Throw LANVOVEXError(excep, "IsValidGeneral", g_modName)
		End Try
	End Function


End Class
