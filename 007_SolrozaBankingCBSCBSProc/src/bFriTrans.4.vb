Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient


Partial Public Class bFriTrans
	Inherits BusinessCommon
	
	'Local variable(s) to hold property value(s)
	
	'-DT Table Columns
	'-
	'-
	
	
	
	''' <summary>
	''' Charges TOD interest for each account the day's query returns, split into base, penal and
	''' against-clearing parts. The part the net balance covers is posted as debit/credit pairs.
	''' Every non-zero part is also written to pending charges with its uncollected remainder.
	''' </summary>
	Public Function TodInterestAtCredit() As Boolean
		
		Try
			Dim rsTemp As DataRow
			Dim dTemp As dNewDate
			Dim objPendingCharges As bPendingCharges
			Dim objInterestCalc As bIntCalc
			
			Dim Interest, PenalInterest, CalculatedInterest, AgainstClgInterest As Decimal
			Dim Totinterest, TotPenalInterest, TotAgainstClgInterest As Decimal
			Dim BalanceAmount, BalanceMonths, InterestAmount As Decimal
			Dim BaseAmount, PenalAmount, OpInterestAmount As Decimal
			Dim BaseAmountAgClg, PenalAmountAgClg, OpInterestAmountAgClg As Decimal
			Dim lTransactionNature, lTransactionNatureAgClg As TransactionNatureEnum
			
			dTemp = New dNewDate
			objPendingCharges = New bPendingCharges
			objInterestCalc = New bIntCalc
			dTemp = New dNewDate
			objPendingCharges = New bPendingCharges
			objInterestCalc = New bIntCalc
			
			objDaily = New bDailyTransactions
			TrnFieldINI() 'ini statics
			
			FriTransTable = False
			FriTrnID = 99
			rsMain = dTemp.GetRecordsForTODInterestAtCredit(WorkingDate)
						
			For Each rsTemp In rsMain.Rows
				If objDaily.Accounts.GetRecord(rsTemp("Acno")) Then
					With objDaily.Accounts.AccountMaster
						
						
						Acno = rsTemp("Acno")
						
						Interest = 0
						Totinterest = 0
						CalculatedInterest = 0
						InterestAmount = 0
						PenalInterest = 0
						AgainstClgInterest = 0
						
						With objInterestCalc
							.FindIntForAcClosing(Acno, gBaseType(Acno), WorkingDate, lTransactionNature, BaseAmount, PenalAmount, OpInterestAmount)
							
							' Only the magnitude of BaseAmount is charged.
							BaseAmount = Math.Abs(BaseAmount)
							
							' Interest is set only for natures at or above
							' PenalBaseInterestForBackDatedInt. Otherwise it stays at the zero set
							' above.
							If lTransactionNature >= TransactionNatureEnum.PenalBaseInterestForBackDatedInt Then
								Interest = BaseAmount
							Else
								
							End If
							
							' Totinterest takes the penal amount and CalculatedInterest the
							' opening interest amount. Below, CalculatedInterest goes to
							' PenalInterestAccount and Totinterest goes to
							' AgainstClgInterestAccount.
							Totinterest = PenalAmount
							CalculatedInterest = OpInterestAmount
						End With
						
						If Interest = 0 And CalculatedInterest = 0 And Totinterest = 0 Then GoTo NextRec
						
						' The balance covers base interest first, then CalculatedInterest, then
						' Totinterest. With NetBalance 150, Interest 100, CalculatedInterest 80
						' and Totinterest 30, that gives InterestAmount 100, PenalInterest 50 and
						' AgainstClgInterest 0. A zero or negative balance collects nothing.
						If .NetBalance > Interest + CalculatedInterest + Totinterest Then
							InterestAmount = Interest
							PenalInterest = CalculatedInterest
							AgainstClgInterest = Totinterest
						ElseIf .NetBalance > Interest + CalculatedInterest Then
							InterestAmount = Interest
							PenalInterest = CalculatedInterest
							AgainstClgInterest = .NetBalance - Interest - CalculatedInterest
						ElseIf .NetBalance > Interest Then
							InterestAmount = Interest
							PenalInterest = .NetBalance - Interest
							
						Else
							If .NetBalance > 0 Then
								InterestAmount = .NetBalance
								
							End If
						End If
						
						' If the P&L account can't be loaded, the collected part is zeroed. The
						' whole charge then stays pending and no posting is made for it.
						If InterestAmount <> 0 Then
							If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.InterestReceivedAccount) Then
								
							Else
								InterestAmount = 0
							End If
						End If
						
						If PenalInterest <> 0 Then
							If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.PenalInterestAccount) Then
								
							Else
								PenalInterest = 0
							End If
						End If
						
						If AgainstClgInterest <> 0 Then
							If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.AgainstClgInterestAccount) Then
								
							Else
								AgainstClgInterest = 0
							End If
						End If
						
						
						' The P&L lookups above loaded other accounts into objDaily.Accounts.
						' Reload the customer so the AcNo, BranchCode and Ledger read below belong
						' to it.
						objDaily.Accounts.GetRecord(rsTemp("Acno"))
						objPendingCharges.Acno = objDaily.Accounts.AcNo
						objPendingCharges.Auto_Renamed = 0
						objPendingCharges.TrnType = TransactionCodeEnum.ChargesCreditTOD
						objPendingCharges.BranchCode = objDaily.Accounts.BranchCode
						objPendingCharges.ChargesDate = WorkingDate
						objPendingCharges.EntryNode = NodeID
						objPendingCharges.OperatorID = UserId
						objPendingCharges.Supervisor = UserId
						
						' One objPendingCharges object serves all three charges, so each block
						' resets every collection field. Otherwise the previous charge's values
						' would carry into this row. ChargesNo tells the three apart.
						If Interest <> 0 Then
							
							objPendingCharges.Amount = Interest
							objPendingCharges.ChargesNo = 2
							objPendingCharges.PendingAmount = Interest
							objPendingCharges.PLAcNo = objDaily.Accounts.AccountType.InterestReceivedAccount
							objPendingCharges.CollectedAmount = 0
							
							objPendingCharges.CollectionDate = DBNull.Value
							objPendingCharges.CollectOperator = 0
							objPendingCharges.CollectSupervisor = 0
							objPendingCharges.IsCollected = 0
							
							If InterestAmount <> 0 Then
								objPendingCharges.CollectedAmount = InterestAmount
								
								objPendingCharges.CollectionDate = WorkingDate
								objPendingCharges.CollectOperator = UserId
								objPendingCharges.CollectSupervisor = UserId
								objPendingCharges.IsCollected = 1
								
								' Interest 100 with 60 collected leaves 40 pending.
								objPendingCharges.PendingAmount = Interest - InterestAmount
							End If
							
							objPendingCharges.InsertUpdateRecord(1)
						End If
						
						If CalculatedInterest <> 0 Then
							
							objPendingCharges.Amount = CalculatedInterest
							objPendingCharges.ChargesNo = 3
							objPendingCharges.PendingAmount = CalculatedInterest
							objPendingCharges.PLAcNo = objDaily.Accounts.AccountType.PenalInterestAccount
							objPendingCharges.CollectedAmount = 0
							
							objPendingCharges.CollectionDate = DBNull.Value
							objPendingCharges.CollectOperator = 0
							objPendingCharges.CollectSupervisor = 0
							objPendingCharges.IsCollected = 0
							
							If PenalInterest <> 0 Then
								objPendingCharges.CollectedAmount = PenalInterest
								
								objPendingCharges.CollectionDate = WorkingDate
								objPendingCharges.CollectOperator = UserId
								objPendingCharges.CollectSupervisor = UserId
								objPendingCharges.IsCollected = 1
								
								objPendingCharges.PendingAmount = CalculatedInterest - PenalInterest
							End If
							
							objPendingCharges.InsertUpdateRecord(1)
						End If
						
						If Totinterest <> 0 Then
							
							objPendingCharges.Amount = Totinterest
							objPendingCharges.ChargesNo = 4
							objPendingCharges.PendingAmount = Totinterest
							objPendingCharges.PLAcNo = objDaily.Accounts.AccountType.AgainstClgInterestAccount
							objPendingCharges.CollectedAmount = 0
							
							objPendingCharges.CollectionDate = DBNull.Value
							objPendingCharges.CollectOperator = 0
							objPendingCharges.CollectSupervisor = 0
							objPendingCharges.IsCollected = 0
							
							If AgainstClgInterest <> 0 Then
								objPendingCharges.CollectedAmount = AgainstClgInterest
								
								objPendingCharges.CollectionDate = WorkingDate
								objPendingCharges.CollectOperator = UserId
								objPendingCharges.CollectSupervisor = UserId
								objPendingCharges.IsCollected = 1
								
								objPendingCharges.PendingAmount = Totinterest - AgainstClgInterest
							End If
							
							objPendingCharges.InsertUpdateRecord(1)
						End If
						
						FritransBatch = 0
						ScrollId = 0
						BranchCode = .BranchCode
						LedgerNumber = objDaily.Accounts.Ledger
						
						TrnType = TransactionCodeEnum.ChargesCreditTOD
						
						''DT Insertion  -----------------------------------------------------------------------------------------------------
						If InterestAmount <> 0 And objDaily.Accounts.AccountType.InterestReceivedAccount <> 0 Then
							CreditDebit = TransactionTypeEnum.Debit
							Amount = InterestAmount
							Particulars = "TOD Interest"
							
							DailyTransaction()
							
							' DrInterestApplDate is stamped only when base interest is posted.
							' BackDatedInterest starts from the latest of the application dates.
							dTemp.OpenDataTable("update accountmaster set DrInterestApplDate = '" & WorkingDate.ToString(SQLDATEFORMAT()) & "' where acno = " & .Acno, Nothing, , True)
							
							'DT Insertion  -----------------------------------------------------------------------------------------------------
							Acno = objDaily.Accounts.AccountType.InterestReceivedAccount
							' Amount is kept from the debit leg, so both sides of the pair match.
							CreditDebit = TransactionTypeEnum.Credit
							Particulars = "TOD Interest of " & rsTemp("Acno")
							
							DailyTransaction()
						End If
						
						''DT Insertion  -----------------------------------------------------------------------------------------------------
						If PenalInterest <> 0 And objDaily.Accounts.AccountType.PenalInterestAccount <> 0 Then
							' Acno still holds the P&L account from the previous pair, so it is
							' set back to the customer.
							Acno = rsTemp("Acno")
							CreditDebit = TransactionTypeEnum.Debit
							Amount = PenalInterest
							Particulars = "TOD Penal Interest"
							
							DailyTransaction()
							
							'DT Insertion  -----------------------------------------------------------------------------------------------------
							Acno = objDaily.Accounts.AccountType.PenalInterestAccount
							CreditDebit = TransactionTypeEnum.Credit
							Particulars = "TOD Penal Interest of " & rsTemp("Acno")
							
							DailyTransaction()
						End If
						
						''DT Insertion  -----------------------------------------------------------------------------------------------------
						If AgainstClgInterest <> 0 And objDaily.Accounts.AccountType.AgainstClgInterestAccount <> 0 Then
							Acno = rsTemp("Acno")
							CreditDebit = TransactionTypeEnum.Debit
							Amount = AgainstClgInterest
							Particulars = "TOD AgClg Interest"
							
							DailyTransaction()
							
							'DT Insertion  -----------------------------------------------------------------------------------------------------
							Acno = objDaily.Accounts.AccountType.AgainstClgInterestAccount
							CreditDebit = TransactionTypeEnum.Credit
							Particulars = "TOD AgClg Interest of " & rsTemp("Acno")
							
							DailyTransaction()
						End If
						
					End With
				End If
' Accounts with nothing due jump here and post nothing.
NextRec: 
			Next rsTemp
			
			TodInterestAtCredit = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "TodInterestAtCredit", g_modName)
		End Try
	End Function
	
	''' <summary>
	''' Recovers minimum-balance charges and logs service tax on what is recovered. Whatever the
	''' balance cannot cover is recorded as a pending charge.
	''' </summary>
	Public Function MinBalanceCharges() As Boolean
		
		Dim dblAcNo As Double
		Dim objRs As DataRow
		
		Dim minBalAmount, PendingCharges As Decimal
		
		Dim lngCtr As Byte
		
		Try
			
			Dim objBParam As bBankParameters
			Dim objZeroBal As bChargeCalc
			Dim objSTaxMst As bChargesSubPatternSTaxMst
			Dim objTemp As dNewDate
			Dim objPendingCharges As bPendingCharges
			
			Dim servicetaxamt As Decimal
			Dim servicetax As Object
			
			objBParam = New bBankParameters
			objTemp = New dNewDate
			objPendingCharges = New bPendingCharges
			objZeroBal = New bChargeCalc
			
			objDaily = New bDailyTransactions
			
			' If the parameters can't be read, or minimum balance is applied at day begin, the
			' method jumps past End Try and returns False.
			If objBParam.GetRecord = False Then GoTo BalCharges
			If objBParam.MinBalOnDayBegin = MinBalAppOnDayBegBatchMode.BalAppOnDayBegin Then GoTo BalCharges
			
			objBParam = Nothing
			
			TrnFieldINI() 'ini statics
			
			FriTransTable = False
			FriTrnID = 99
			rsMain = objTemp.GetRecordMinBalanceCharges
			
			For Each objRs In rsMain.Rows
				
				minBalAmount = 0
				minBalAmount = objZeroBal.FindMinBalCharges(objRs("Acno"), WorkingDate)
				
				PendingCharges = 0
				Amount = 0
				' Lets Windows Forms process pending messages during the batch.
				For lngCtr = 1 To 2
					System.Windows.Forms.Application.DoEvents()
				Next lngCtr
				
				If minBalAmount = 0 Then GoTo GetNextRecord
				
				With objDaily.Accounts
					If .GetOnlyAccountsRecord(objRs("chgplac")) Then
						' The customer is loaded after the charge P&L account, so the .AcNo,
						' .BranchCode and .Ledger used below refer to the customer.
						If .GetRecord(objRs("Acno")) Then
							' With "O" the full charge is posted whatever the balance. With "B" it
							' is limited to a positive balance: a charge of 50 on a balance of 30
							' posts 30 and leaves 20 pending. With any other value, nothing is
							' posted or recorded.
							If .AccountTypeBranch.ChargeMinBalance = "O" Then
								Amount = minBalAmount
								PendingCharges = 0
							ElseIf .AccountTypeBranch.ChargeMinBalance = "B" Then
								If .AccountMaster.NetBalance > minBalAmount Then
									Amount = minBalAmount
								ElseIf .AccountMaster.NetBalance > 0 Then
									Amount = .AccountMaster.NetBalance
									PendingCharges = minBalAmount - Amount
								Else
									PendingCharges = minBalAmount
								End If
							End If
							
							''To insert in PendingChares for no enough balance to recover charges  ----------------------------------------------
							If PendingCharges <> 0 Then
								With objPendingCharges
									.Acno = objDaily.Accounts.AcNo
									.Amount = PendingCharges
									.Auto_Renamed = 0
									.TrnType = TransactionCodeEnum.ChargesMinBal
									.BranchCode = objDaily.Accounts.BranchCode
									.ChargesDate = WorkingDate
									.ChargesNo = 158
									.CollectedAmount = 0
									.CollectionDate = DBNull.Value
									.CollectOperator = 0
									.CollectSupervisor = 0
									.EntryNode = NodeID
									.IsCollected = 0
									.OperatorID = UserId
									.PendingAmount = PendingCharges
									.PLAcNo = objRs("chgplac")
									.Supervisor = UserId
									
									.InsertUpdateRecord(1)
								End With
							End If
							''------------------------------------------------------------------------------------------------------------------------
							
							If Amount <> 0 Then '-----------when amt is <> 0 then dt entries
								FritransBatch = 0
								ScrollId = 0
								TrnType = TransactionCodeEnum.ChargesMinBal 'here enter legal tracnction type code
								CreditDebit = TransactionTypeEnum.Debit
								Acno = .AcNo
								BranchCode = .BranchCode
								Particulars = "Min Bal Charges"
								LedgerNumber = .Ledger
								' Keeps the customer's number for the income record below, because
								' Acno switches to the P&L account for the credit leg.
								dblAcNo = .AcNo
								
								DailyTransaction()
								
								Acno = objRs("chgplac")
								CreditDebit = TransactionTypeEnum.Credit
								TrnType = TransactionCodeEnum.Credit
								Particulars = "Min Bal charges from " & .AcNo
								
								DailyTransaction()
								
								objSTaxMst = New bChargesSubPatternSTaxMst
								' Service tax is logged only when a sub-pattern tax master record
								' exists for the pattern. Otherwise the charge stands without a
								' tax log.
								If objSTaxMst.GetRecord(objZeroBal.Pattern, objZeroBal.SubPattern) Then
									' At this point Acno holds the charge P&L account set for the
									' credit leg.
									servicetaxamt = objZeroBal.GetServicetaxNew(objSTaxMst.STaxCode, objSTaxMst.STaxPatCode, Acno, WorkingDate, Amount, servicetax)
									
									Call ApplyServiceTaxLog(BranchCode, WorkingDate, objDaily.TrnAuto, Amount, .AcNo, NodeID, objDaily.EntryTime, UserId, servicetax)
								End If
								
								AddRecToIncomeLekage(TransactionCodeEnum.LedgerChargesRecoverNoClBal, BranchCode, WorkingDate, objDaily.TrnAuto, CLng(dblAcNo), objRs("chgplac"), TransactionNatureEnum.CreditBalanceChargeRecoverNoClBal, Particulars, TransactionCodeEnum.LedgerChargesRecoverNoClBal, "0", "0", Amount, Amount, 0, 0)
								
								dblAcNo = 0
							End If
							
						End If
					End If
				End With
GetNextRecord: 
			Next objRs
			
			MinBalanceCharges = True
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "MinBalanceCharges", g_modName)
		End Try
' Reached only through the early exits. The return value is never set on this path, so it stays
' False.
BalCharges: 
	End Function
	
	''' <summary>
	''' For each back-dated transaction dated before the account's last interest application,
	''' interest is recomputed with and without that transaction. Each non-zero difference is posted
	''' as a correcting debit/credit pair.
	''' </summary>
	Public Function BackDatedInterest() As Boolean
		Try
			Dim rsTemp As DataRow
			Dim dTemp As dNewDate
			Dim objInterestCalc As bIntCalc
			
			Dim intFrom As Object
			
			Dim CleBalCrOld, OpBalCrOld As Decimal
			Dim CleBalDrOld, OpBalDrOld As Decimal
			Dim CleBalCrNew, OpBalCrNew As Decimal
			Dim CleBalDrNew, OpBalDrNew As Decimal
			Dim IntOldCr, IntNewCr, TotIntCr As Decimal
			Dim IntOldDr, IntNewDr, TotIntDr As Decimal
			Dim IntOldAg, IntNewAg, TotIntAg As Decimal
			Dim tTransactionNature As TransactionNatureEnum
			
			dTemp = New dNewDate
			objInterestCalc = New bIntCalc
			
			dTemp = New dNewDate
			objInterestCalc = New bIntCalc
			objDaily = New bDailyTransactions
			
			TrnFieldINI() 'ini statics
			
			FriTransTable = False
			FriTrnID = 99
			rsMain = dTemp.GetRecordsForBackDatedInterest
			
			
			For Each rsTemp In rsMain.Rows
				If objDaily.Accounts.GetRecord(rsTemp("Acno")) Then
					With objDaily.Accounts.AccountMaster
						
						' intFrom becomes the latest of the Dr, Cr and AgClg application dates. If
						' Dr is day 10, Cr day 31 and AgClg day 15, it is day 31.
						intFrom = .DrInterestApplDate
						If .CrInterestApplDate > .DrInterestApplDate Then intFrom = .CrInterestApplDate
						If intFrom < .AgClgInterestApplDate Then intFrom = .AgClgInterestApplDate
						' Interest applied up to intFrom already covered the value date, so only
						' such rows need correcting.
						If intFrom > rsTemp("ValueDate") Then
							Acno = rsTemp("Acno")
							
							IntOldCr = 0
							IntOldDr = 0
							IntOldAg = 0
							IntNewCr = 0
							IntNewDr = 0
							IntNewAg = 0
							TotIntCr = 0
							TotIntDr = 0
							
							With objInterestCalc
								''Logic for Intt after backdated correction
								.FindIntForAcClosing(Acno, gBaseType(Acno), intFrom, tTransactionNature, OpBalDrOld, CleBalDrOld, CleBalCrOld, rsTemp("ValueDate")) 'for calculating interest as on date of correctional transaction
								OpBalDrOld = Math.Abs(OpBalDrOld)
								' Natures below PenalBaseInterestForBackDatedInt count as credit
								' interest, and the rest as debit interest. This is the same
								' threshold used in TodInterestAtCredit.
								If tTransactionNature < TransactionNatureEnum.PenalBaseInterestForBackDatedInt Then
									IntOldCr = OpBalDrOld
								Else
									IntOldDr = OpBalDrOld
								End If
								IntOldAg = CleBalDrOld
								TotIntCr = CleBalCrOld
								
								' The second call includes Amount and CrDr.
								.FindIntForAcClosing(Acno, gBaseType(Acno), intFrom, tTransactionNature, OpBalDrOld, CleBalDrOld, CleBalCrOld, rsTemp("ValueDate"), rsTemp("Amount"), rsTemp("CrDr"))
								OpBalDrOld = Math.Abs(OpBalDrOld)
								If tTransactionNature < TransactionNatureEnum.PenalBaseInterestForBackDatedInt Then
									IntNewCr = OpBalDrOld
								Else
									IntNewDr = OpBalDrOld
								End If
								IntNewAg = CleBalDrOld
								TotIntDr = CleBalCrOld
								
								' Each value becomes new minus old: old debit interest 40 and new
								' 55 gives 15 more to charge. TotIntCr holds the old penal amount
								' and TotIntDr the new one, then the difference.
								IntNewCr = IntNewCr - IntOldCr
								IntNewDr = IntNewDr - IntOldDr
								TotIntDr = TotIntDr - TotIntCr
								IntNewAg = IntNewAg - IntOldAg
								
								' Nothing changed, so nothing is posted for this row.
								If IntNewCr = 0 And IntNewDr = 0 And TotIntDr = 0 And IntNewAg = 0 Then GoTo NextRec
							End With
							
							''Logic for Intt after backdated correction
							
							If IntNewCr <> 0 Then
								If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.InterestPaidAccount) Then
									
								Else
									IntNewCr = 0
								End If
							End If
							
							If IntNewDr <> 0 Then
								If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.InterestReceivedAccount) Then
									
								Else
									IntNewDr = 0
								End If
							End If
							
							If TotIntDr <> 0 Then
								If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.PenalInterestAccount) Then
									
								Else
									TotIntDr = 0
								End If
							End If
							
							If IntNewAg <> 0 Then
								If objDaily.Accounts.GetRecord(objDaily.Accounts.AccountType.AgainstClgInterestAccount) Then
									
								Else
									IntNewAg = 0
								End If
							End If
							
							' Reloads the customer after the P&L lookups, for the Ledger read
							' below.
							objDaily.Accounts.GetRecord(rsTemp("Acno"))
							FritransBatch = 0
							ScrollId = 0
							' The branch comes from the transaction row, not from the account.
							BranchCode = rsTemp("BranchCode")
							LedgerNumber = objDaily.Accounts.Ledger
							TrnType = TransactionCodeEnum.ChargesCreditTOD
							' Correcting postings are value-dated to intFrom.
							ValueDate = intFrom
							
							If IntNewCr <> 0 And objDaily.Accounts.AccountType.InterestPaidAccount <> 0 Then
								''debit the working account below with the transaction in credit interest of Bdc to compensate the cr interest which are wrongly calculated
								Acno = rsTemp("Acno")
								' A positive credit-interest difference credits the customer. A
								' negative one debits the customer by its magnitude.
								CreditDebit = TransactionTypeEnum.Credit
								Amount = IntNewCr
								If IntNewCr < 0 Then CreditDebit = TransactionTypeEnum.Debit : Amount = Math.Abs(Amount)
								Particulars = "CreditInterest of Back dated corr."
								
								DailyTransaction()
								
								''debit in credit interest of Bdc to debit the wrongly paid cr interest which is wrongly calculated
								Acno = objDaily.Accounts.AccountType.InterestPaidAccount
								' The P&L leg always takes the opposite side with the same Amount,
								' so each pair balances.
								If CreditDebit = TransactionTypeEnum.Credit Then
									CreditDebit = TransactionTypeEnum.Debit
								Else
									CreditDebit = TransactionTypeEnum.Credit
								End If
								Particulars = "CreditInterest of Back dated corr. " & rsTemp("Acno")
								
								DailyTransaction()
							End If
							
							If IntNewDr <> 0 And objDaily.Accounts.AccountType.InterestReceivedAccount <> 0 Then
								''credit the working account below with the transaction in debit interest of Bdc to compensate the Dr interest which are wrongly calculated
								Acno = rsTemp("Acno")
								' For debit, penal and AgClg interest, a positive difference
								' debits the customer and a negative one credits them.
								CreditDebit = TransactionTypeEnum.Debit
								Amount = IntNewDr
								If IntNewDr < 0 Then CreditDebit = TransactionTypeEnum.Credit : Amount = Math.Abs(Amount)
								Particulars = "DebitInterest of Back dated corr. "
								
								DailyTransaction()
								
								''credit the debit interest of Bdc to credit the wrongly debited dr interest
								Acno = objDaily.Accounts.AccountType.InterestReceivedAccount
								If CreditDebit = TransactionTypeEnum.Credit Then
									CreditDebit = TransactionTypeEnum.Debit
								Else
									CreditDebit = TransactionTypeEnum.Credit
								End If
								Particulars = "DebitInterest of Back dated corr. " & rsTemp("Acno")
								
								DailyTransaction()
							End If
							
							If TotIntDr <> 0 And objDaily.Accounts.AccountType.PenalInterestAccount <> 0 Then
								''credit the working account below with the transaction in debit interest of Bdc to compensate the Dr interest which are wrongly calculated
								Acno = rsTemp("Acno")
								CreditDebit = TransactionTypeEnum.Debit
								Amount = TotIntDr
								If TotIntDr < 0 Then CreditDebit = TransactionTypeEnum.Credit : Amount = Math.Abs(Amount)
								Particulars = "PenalInterest of Back dated corr. "
								
								DailyTransaction()
								
								''credit the debit interest of Bdc to credit the wrongly debited dr interest
								Acno = objDaily.Accounts.AccountType.PenalInterestAccount
								If CreditDebit = TransactionTypeEnum.Credit Then
									CreditDebit = TransactionTypeEnum.Debit
								Else
									CreditDebit = TransactionTypeEnum.Credit
								End If
								Particulars = "PenalInterest of Back dated corr. " & rsTemp("Acno")
								
								DailyTransaction()
							End If
							
							If IntNewAg <> 0 And objDaily.Accounts.AccountType.AgainstClgInterestAccount <> 0 Then
								''credit the working account below with the transaction in debit interest of Bdc to compensate the Dr interest which are wrongly calculated
								Acno = rsTemp("Acno")
								CreditDebit = TransactionTypeEnum.Debit
								Amount = IntNewAg
								If IntNewAg < 0 Then CreditDebit = TransactionTypeEnum.Credit : Amount = Math.Abs(Amount)
								Particulars = "AgClgInterest of Back dated corr. "
								
								DailyTransaction()
								
								''credit the debit interest of Bdc to credit the wrongly debited dr interest
								Acno = objDaily.Accounts.AccountType.AgainstClgInterestAccount
								If CreditDebit = TransactionTypeEnum.Credit Then
									CreditDebit = TransactionTypeEnum.Debit
								Else
									CreditDebit = TransactionTypeEnum.Credit
								End If
								Particulars = "AgClgInterest of Back dated corr. " & rsTemp("Acno")
								
								DailyTransaction()
							End If
						End If
					End With
				End If
NextRec: 
			Next rsTemp
			
			BackDatedInterest = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "BackDatedInterest", g_modName)
		End Try
	End Function
End Class
