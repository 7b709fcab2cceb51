' Works out the charges due when one account is closed, along with balance and transaction helpers
' used in charge calculation. fCalculateChargesForAcClose loops over the charge rows for
' StartChargeNo, each branch from StartBranch to EndBranch and each account type from StartAcType
' to EndAcType. Within that range it finds the given account, picks the account's charge
' sub-pattern and passes it to fCalculateChgForAcNo. It shares class state with the rest of the
' partial class, including mvarAcCloseTotalChg, mvarBrGrade, mvarAcName, mvarOpDt and
' mStrTmptable, and reports progress through the PrintNewChgType and InfoMsg events. The other
' functions create a data-layer object, mostly delegate one query to it, and rethrow any failure
' wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bChargeCalcARS
	Inherits BusinessCommon
	
	'**************************
	
	'Created              :02/04/2002
	
	'Purpose              :For auto charge posting
	
	'Functions/Methods   :
	'fCalculateChargesForAcClose
	'fCalculateChgForAcNo
	
	'Revision History    :19/04/2001
	
	'**************************
	
	
	
	
	
	Public Function fCalculateChargesForAcClose(ByVal pAcNo As Double, ByRef RetStr As String) As Decimal
		Dim rsChargesMaster As DataTable
		Dim rsBranchMaster As DataTable
		Dim rsAcType As DataTable
		Dim rsAcmaster As DataTable
		Dim rsBrGradeAcTypeCharges As DataTable
		Dim mChargesMaster As dChargesMaster
		Dim mBranchMaster As dBranchMaster
		Dim mAccountType As dAccountType
		Dim mAccountMaster As dAccounts
		Dim mBrGradeAcTypeCharges As dBrGradeAcTypeCharges
		Dim mChargeCalc As dChargeCalc
		
		Dim BrRow As DataRow
		Dim ChgRow As DataRow
		Dim AcTypeRow As DataRow
		Dim AcRow As DataRow
		
		' Start of the charge period for the current charge and account type: the last applied
		' date when there is a valid one, otherwise EndDate.
		Dim vcStartDate As Object
		Dim vcStrMstSubPat As String
		
		' Holds the running total from before fCalculateChgForAcNo is called, so the amount this
		' charge added can be found by subtraction.
		Dim mvarAcCloseCharge As Decimal
		Try
			
			mChargesMaster = New dChargesMaster
			mBranchMaster = New dBranchMaster
			mAccountType = New dAccountType
			mAccountMaster = New dAccounts
			mBrGradeAcTypeCharges = New dBrGradeAcTypeCharges
			mChargeCalc = New dChargeCalc
			
			rsChargesMaster = mChargesMaster.GetRecord(StartChargeNo, "")
			
			rsBranchMaster = mBranchMaster.GetRangeOfRecords(StartBranch, EndBranch)
			
			rsAcType = mAccountType.GetRangeOfRecords(StartAcType, EndAcType)
			
			For Each ChgRow In rsChargesMaster.Rows
				
				RaiseEvent PrintNewChgType(ChgRow("Description"))
				
				For Each BrRow In rsBranchMaster.Rows
					' A null branch grade is treated as grade 0. The grade is kept in a class
					' field, so other routines can read it during this branch's pass.
					mvarBrGrade = CShort(IIf(IsDBNull(BrRow("BranchGrade")), 0, BrRow("BranchGrade")))
					
					For Each AcTypeRow In rsAcType.Rows
						
						' Gets the account-master rows for this branch and account type, narrowed
						' by pAcNo. Date.MinValue, zeros, empty strings and False leave the other
						' filters unused.
						rsAcmaster = mAccountMaster.GetRangeOfRecordsForAcMst(CInt(AcTypeRow("Code")), CInt(BrRow("Code")), pAcNo, False, Date.MinValue, Date.MinValue, 0, False, False, False, "", False, Date.MinValue)
						
						rsBrGradeAcTypeCharges = mBrGradeAcTypeCharges.GetRecord(mvarBrGrade, AcTypeRow("Code"), ChgRow("ChargesNo"), "")
						
						' Falls back to EndDate when there is no grade row, the date is null, or
						' the stored value is not a date. In those cases the period starts and
						' ends on EndDate.
						If rsBrGradeAcTypeCharges.Rows.Count > 0 Then
							If IsDBNull(rsBrGradeAcTypeCharges.Rows(0)("LastApplDate")) Then
								vcStartDate = EndDate
							Else
								If IsDate(rsBrGradeAcTypeCharges.Rows(0)("LastApplDate")) Then
									vcStartDate = rsBrGradeAcTypeCharges.Rows(0)("LastApplDate")
									RaiseEvent PrintNewChgType("Last Applied Date: " & CDate(rsBrGradeAcTypeCharges.Rows(0)("LastApplDate")).ToString("dd-MMM-yyyy"))
								Else
									vcStartDate = EndDate
								End If
							End If
						Else
							vcStartDate = EndDate
						End If
						
						' Cleared here and fetched again inside the account loop, so the value
						' used for PLAcNo below belongs to the account actually being charged.
						rsBrGradeAcTypeCharges = Nothing
						
						' Group 10 charges, except charge numbers 153 and 154, need the period's
						' transaction entries first. These are loaded into a temp table named per
						' branch and account type, e.g. branch 3 and type 12 give
						' "tmpForTRNData312".
						If ChgRow("GroupCode") = 10 And ChgRow("ChargesNo") <> "153" And ChgRow("ChargesNo") <> "154" Then
							
							mStrTmptable = "tmpForTRNData" & BrRow("Code") & AcTypeRow("Code")
							
							mChargeCalc.FindAcEntriesInPeriodGlobal(BrRow("Code"), AcTypeRow("Code"), mStrTmptable, vcStartDate, Startdate, EndDate)
							
						End If
						
						For Each AcRow In rsAcmaster.Rows
							
							' The row-0 account number is compared with pAcNo, so the charge body
							' runs only when the fetched set starts with the closing account.
							If rsAcmaster.Rows(0)("Acno") = pAcNo Then
								
								'************************
								
								rsBrGradeAcTypeCharges = mBrGradeAcTypeCharges.GetRecord(mvarBrGrade, AcTypeRow("Code"), ChgRow("ChargesNo"), "")
								
								' When the charge is not periodical for this branch, the temp
								' table is dropped and the jump skips the remaining account types
								' for the branch, not just this account.
								If mBrGradeAcTypeCharges.IsPeriodical(ChgRow("ChargesNo"), BrRow("Code")) = True Then
								Else
									Call mChargeCalc.DropTableExist(mStrTmptable, True)
									GoTo NxtBranchRow
								End If
								
								'************************
								
								vcStrMstSubPat = vcDefMstSubPatNo
								' The charge's group code selects which account-master column
								' holds the account's sub-pattern for that charge. A null column
								' becomes 0 and is handled by the fallback below.
								If ChgRow("GroupCode") = 1 Then
									vcStrMstSubPat = IIf(IsDBNull(AcRow("ClosingCharges")), 0, AcRow("ClosingCharges"))
								ElseIf ChgRow("GroupCode") = 2 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("StopPaymentCharges")), 0, AcRow("StopPaymentCharges"))
								ElseIf ChgRow("GroupCode") = 3 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("DDIssueCharges")), 0, AcRow("DDIssueCharges"))
								ElseIf ChgRow("GroupCode") = 4 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("OCCCharges")), 0, AcRow("OCCCharges"))
								ElseIf ChgRow("GroupCode") = 5 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("ClgReturnCharges")), 0, AcRow("ClgReturnCharges"))
								ElseIf ChgRow("GroupCode") = 6 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("ChequeBookIssueCharges")), 0, AcRow("ChequeBookIssueCharges"))
								ElseIf ChgRow("GroupCode") = 7 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("StatementCharges")), 0, AcRow("StatementCharges"))
								ElseIf ChgRow("GroupCode") = 8 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("BCIssueCharges")), 0, AcRow("BCIssueCharges"))
								ElseIf ChgRow("GroupCode") = 9 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("OBCCharges")), 0, AcRow("OBCCharges"))
								ElseIf ChgRow("GroupCode") = 10 Then 
									vcStrMstSubPat = IIf(IsDBNull(AcRow("FolioCharges")), 0, AcRow("FolioCharges"))
								End If
								
								' A null or "0" sub-pattern falls back to "001". A null column value
								' is mapped to 0 first, so it also ends up as "001".
								If IsDBNull(vcStrMstSubPat) Or vcStrMstSubPat = "0" Then
									vcStrMstSubPat = vcDefMstSubPatNo
								End If
								
								' Stored in class fields so fCalculateChgForAcNo and related
								' routines can read the account name and opening date.
								mvarAcName = AcRow("Name")
								mvarOpDt = AcRow("OpeningDate")
								
								mvarAcCloseCharge = mvarAcCloseTotalChg
								
								RaiseEvent InfoMsg(AcRow("Acno"))
								
								' Calculates this charge for the account in account-close mode.
								' The call adds to mvarAcCloseTotalChg, and the trailing Nothing
								' and zero arguments leave its optional inputs unset.
								Call fCalculateChgForAcNo(AcRow("Acno"), BrRow("Code"), vcStrMstSubPat, ChgRow("ChargesNo"), ChgRow("Description"), True, Nothing, False, 0, 0, 0, 0D, 0D, 0D)
								
								' Without a grade row there is no PL account to report. The
								' calculation above has still run, but no entry is added to
								' RetStr.
								If rsChargesMaster.Rows.Count = 0 Or rsBrGradeAcTypeCharges.Rows.Count = 0 Then
									GoTo NxtAccount
								End If
								
								' Only a charge that changed the total is reported. For example, a
								' total of 100 before and 125 after appends "ChargesNo^PLAcNo^25|"
								' to RetStr.
								If mvarAcCloseTotalChg <> mvarAcCloseCharge Then
									RetStr = RetStr & ChgRow("ChargesNo") & "^" & rsBrGradeAcTypeCharges.Rows(0)("PLAcNo") & "^" & mvarAcCloseTotalChg - mvarAcCloseCharge & "|"
								End If
								
								'****************************************************
								
							End If
							
NxtAccount: 
						Next AcRow
						
						' Drops the temp table after each account type, so the next branch and
						' type combination builds its own table from scratch.
						Call mChargeCalc.DropTableExist(mStrTmptable, True)
						
					Next AcTypeRow
					
NxtBranchRow: 
				Next BrRow
			Next ChgRow
			
			' Posting happens only when PartyEffect is set and the calculation left rows in
			' rsFinalOutPut. Otherwise the charges are only computed and returned.
			If PartyEffect = True Then
				If rsFinalOutPut.Rows.Count <> 0 Then
					Call ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, False, False)
				End If
			End If
			
			' Returns the class-level running total, which includes every charge added during this
			' call.
			fCalculateChargesForAcClose = mvarAcCloseTotalChg
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "fCalculateChargesForAcClose", gModuleName)
		Finally
			mChargesMaster = Nothing
			mBranchMaster = Nothing
			mAccountType = Nothing
			mAccountMaster = Nothing
			mBrGradeAcTypeCharges = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Works out a day-weighted average balance over pStartDate up to, but not including, pEndDate.
	''' Each day counts the last known closing balance. Days before the first transaction use the
	''' opening balance.
	''' </summary>
	Function GetAvgBalance(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
		Dim vcSubLoopCntr As Object
		Dim mvarSumTot As Decimal
		Dim mOpeningBal As Double
		Dim mLoopCntr As Integer
		Dim mBalances As dBalances
		
		Dim rsBalance As DataTable
		Dim vcA As Object
		rsBalance = New DataTable
		
		Try
			mBalances = New dBalances
			
			rsBalance = mBalances.GetRecordsForAcNoPeriod(pAcNo, pStartDate, pEndDate)
			
			' The opening balance on pStartDate covers the days before the first balance row. It
			' is also the result when the period has no rows.
			mOpeningBal = mBalances.GetOpBalOnDate(pAcNo, pStartDate, 0)
			
			If rsBalance.Rows.Count = 0 Then
				
				GetAvgBalance = mOpeningBal
				
				Exit Function
				
			End If
			
			' If the first row falls after the start date, each day from the start until the day
			' before that row adds the opening balance once.
			If CDate(rsBalance.Rows(0)("TrnDate")) <> CDate(pStartDate) Then
				vcA = CDate(rsBalance.Rows(0)("TrnDate")).AddDays(-1)
				For vcSubLoopCntr = System.DateTime.FromOADate(CDate(pStartDate).ToOADate).ToOADate To CDate(vcA).ToOADate
					mvarSumTot += mOpeningBal
				Next vcSubLoopCntr
			End If
			
			' Each row's closing balance is counted for every day from its date until the day
			' before the next row. The last row runs until the day before pEndDate. Example: start
			' on the 1st, end on the 11th, opening 100, rows on the 4th at 200 and the 8th at 50
			' gives 300 + 800 + 150 = 1250, and 1250 / 10 = 125.
			For mLoopCntr = 0 To rsBalance.Rows.Count - 1
				If mLoopCntr = rsBalance.Rows.Count - 1 Then
					For vcSubLoopCntr = System.DateTime.FromOADate(CDate(rsBalance.Rows(mLoopCntr)("TrnDate")).ToOADate).ToOADate To (CDate(pEndDate).ToOADate - 1)
						mvarSumTot += rsBalance.Rows(mLoopCntr)("ClosingBalance")
					Next vcSubLoopCntr
				Else
					For vcSubLoopCntr = System.DateTime.FromOADate(CDate(rsBalance.Rows(mLoopCntr)("TrnDate")).ToOADate).ToOADate To System.DateTime.FromOADate(CDate(rsBalance.Rows(mLoopCntr + 1)("TrnDate")).ToOADate - 1).ToOADate
						mvarSumTot += rsBalance.Rows(mLoopCntr)("ClosingBalance")
					Next vcSubLoopCntr
				End If
			Next mLoopCntr
			
			' Divides by the number of days only when the period is longer than zero days, so an
			' equal start and end returns the raw sum.
			If DateDiff(DateInterval.Day, pStartDate, pEndDate) > 0 Then
				mvarSumTot /= DateDiff(DateInterval.Day, pStartDate, pEndDate)
			End If
			GetAvgBalance = mvarSumTot
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetAvgBalance", gModuleName)
		Finally
			mBalances = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns the lowest balance in the period. The opening balance is the first candidate, and
	''' each row's closing balance is compared in turn. Example: opening 500, closings 700, 300 and
	''' 450 give 300.
	''' </summary>
	Private Function GetMinBalance(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object, Optional ByVal pPeriodType As Short = 0) As Decimal
		Dim rsBalance As DataTable
		Dim mMinBal As Decimal
		Dim mOpeningBal As Double
		Dim mBalRow As DataRow
		Dim vcStartDate As Object
		
		Dim mBalances As dBalances
		Dim mAccountMaster As dAccountMaster
		Try
			rsBalance = New DataTable
			
			' A non-zero period type skips the period scan and returns the account's current clear
			' balance, or its opening balance when ForDayBegin is set.
			If pPeriodType <> 0 Then
				mAccountMaster = New dAccountMaster
				If ForDayBegin = False Then
					GetMinBalance = mAccountMaster.GetOnlyClearBalance(pAcNo)
				Else
					GetMinBalance = mAccountMaster.GetOnlyOpeningBalance(pAcNo)
				End If
				Exit Function
			End If
			
			mBalances = New dBalances
			rsBalance = mBalances.GetRecordsForAcNoPeriod(pAcNo, pStartDate, pEndDate)
			
			mOpeningBal = mBalances.GetOpBalOnDateForMinBal(pAcNo, pStartDate, 0)
			
			mMinBal = mOpeningBal
			
			If rsBalance.Rows.Count = 0 Then
			Else
				If rsBalance.Rows(0)("TrnDate") = pStartDate Then
				Else
					vcStartDate = pStartDate
					mMinBal = mOpeningBal
				End If
				
				For Each mBalRow In rsBalance.Rows
					If mMinBal < mBalRow("ClosingBalance") Then
					Else
						mMinBal = mBalRow("ClosingBalance")
					End If
				Next mBalRow
			End If
			
			GetMinBalance = mMinBal
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetMinBalance", gModuleName)
		Finally
			mBalances = Nothing
			mAccountMaster = Nothing
		End Try
	End Function
	''' <summary>
	''' Only the end date and the branch are passed to the limit lookup, using
	''' LimitAccessEnum.Closer. pStartDate does not affect the result.
	''' </summary>
	Private Function GetLimitBal(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
		Dim mLimitDetails As dLimit
		Dim mLimitBal As Decimal
		
		Try
			mLimitDetails = New dLimit
			mLimitBal = mLimitDetails.GetLimitDetails(pAcNo, pBranchCode, EnumClass.LimitAccessEnum.Closer, pEndDate)
			GetLimitBal = mLimitBal
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetLimitBal", gModuleName)
		Finally
			mLimitDetails = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Passes the count straight through from dChargeCalc for the given account and dates.
	''' </summary>
	Private Function FindNoOfCashWithdrawals(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindNoOfCashWithdrawals = mChargeCalc.FindNoOfCashWithdrawals(pAcNo, pStDt, pEndDt)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindNoOfCashWithdrawals", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	Private Function FindNoOfCashDeposits(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer
		
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindNoOfCashDeposits = mChargeCalc.FindNoOfCashDeposits(pAcNo, pStDt, pEndDt)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Forwards every argument unchanged, including the option to count today's transactions, the
	''' withdrawal flag and an optional transaction table name.
	''' </summary>
	Public Function FindCashDeposits(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object, Optional ByVal blnIncludeTodayTrn As Boolean = False, Optional ByVal pIsWithdrawal As Boolean = False, Optional ByVal pTrnTable As String = "") As Integer
		
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindCashDeposits = mChargeCalc.FindCashDeposits(pAcNo, pStDt, pEndDt, blnIncludeTodayTrn, pIsWithdrawal, pTrnTable)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	''' <summary>
	''' Returns the inter-branch transaction amount that dChargeCalc reports for the account and
	''' branch.
	''' </summary>
	Function FindInterBranchTrnAmt(ByVal pAcNo As Double, ByVal intBranchCode As Integer) As Decimal
		
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindInterBranchTrnAmt = mChargeCalc.GetInterBranchTrnAmt(pAcNo, intBranchCode)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindInterBranchTrnAmt", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	
	''' <summary>
	''' The table name is passed through, so the caller chooses which temporary transaction table is
	''' counted.
	''' </summary>
	Public Function FindAllNoOfCashWithdrawalEntry(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal mStrTmptable As String) As Decimal
		
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindAllNoOfCashWithdrawalEntry = mChargeCalc.FindAllNoOfWithdrawalsEntry(pAcno, pStartDate, pEndDate, mStrTmptable)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindAllNoOfCashWithdrawalEntry", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	''' <summary>
	''' Counts the account's entries in the period, with False and an empty table name passed as the
	''' extra dChargeCalc arguments.
	''' </summary>
	Private Function FindAcEntriesInPeriod(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Integer
		
		Dim mChargeCalc As dChargeCalc
		
		Try
			mChargeCalc = New dChargeCalc
			FindAcEntriesInPeriod = mChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDate, pEndDate, False, "")
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			mChargeCalc = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Counts the days in the period on which the account was below its minimum amount. The
	''' threshold comes from a different source depending on GetBankNature.
	''' </summary>
	Private Function GetNoOfDaysBelowMinAmt(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Integer
		Dim mMinBal As Decimal
		Dim mAccountMaster As bAccountMaster
		Dim mChareCalc As dChargeCalc
		Dim rsChgCalcType As DataTable
		
		
		Try
			mChareCalc = New dChargeCalc
			' When GetBankNature returns 9, minbalchgtype 1 selects WithBalLimit as the threshold
			' and any other value selects minimumbalance. With no row the threshold stays 0.
			If GetBankNature() = 9 Then
				rsChgCalcType = mChareCalc.getChgCalTypeForNepal(pAcNo)
				If rsChgCalcType.Rows.Count > 0 Then
					If rsChgCalcType.Rows(0)("minbalchgtype") = 1 Then
						mMinBal = rsChgCalcType.Rows(0)("WithBalLimit")
					Else
						mMinBal = rsChgCalcType.Rows(0)("minimumbalance")
					End If
				End If
				' The count is narrowed with CShort, so a value outside the Short range throws and
				' is rethrown through LANVOVEXError.
				GetNoOfDaysBelowMinAmt = CShort(mChareCalc.GetNoOfDaysBelowMinAmt(pAcNo, mMinBal, pStartDate, pEndDate, False, False))
				Exit Function
			End If
			
			' Otherwise the threshold is the account's WithBalLimit. If the account record is not
			' found, the threshold stays 0.
			mAccountMaster = New bAccountMaster
			
			If mAccountMaster.GetRecord(pAcNo, True) = True Then
				mMinBal = mAccountMaster.WithBalLimit
			End If
			
			GetNoOfDaysBelowMinAmt = CShort(mChareCalc.GetNoOfDaysBelowMinAmt(pAcNo, mMinBal, pStartDate, pEndDate, False, False))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetNoOfDaysBelowMinAmt", gModuleName)
		Finally
			mChareCalc = Nothing
			mAccountMaster = Nothing
			rsChgCalcType = Nothing
		End Try
		
	End Function
	
End Class
