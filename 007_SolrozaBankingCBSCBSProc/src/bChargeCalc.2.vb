' Charges are computed for a period over a range of charge types, account types and branches,
' working through nested loops of charge-master row, account type and branch. For each branch the
' candidate accounts come from a query chosen by the charge number, the period end is taken from
' the branch-grade setup, and transaction data may first be staged in a temp table. Each account
' then goes to fCalculateChgForAcNo, which may append a row to the shared rsFinalOutPut table that
' later steps read. After the loops a total line is printed, the output may be merged into a
' single voucher, and charges are applied when PartyEffect is set.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports System.Data
Imports System

Partial Public Class bChargeCalc
	Inherits BusinessCommon
	
	''' <summary>
	''' On success the function always returns Nothing, and the results come back through dtFinal
	''' and rsFinalOutPut. A pForSingleAcNo of 0 processes every account in range. A non-zero value
	''' calculates only that account, and only then are blnFollowBaseTypeRules and pCalBasisValue
	''' passed on.
	''' </summary>
	Public Function fCalculateChargesForPeriod(Optional ByRef pForSingleAcNo As Double = 0, Optional ByVal blnFollowBaseTypeRules As Boolean = True, Optional ByVal pCalBasisValue As Object = Nothing, Optional ByRef dtFinal As DataTable = Nothing) As Object
		Dim vcSubPatNo As String
		Dim rsChgMaster As DataTable
		Dim rsTable As DataTable
		Dim blnCalChgDate As Boolean
		Dim rsAcType As DataTable
		Dim FreeTransactionInPeriod As Integer
		Dim rsTmp As DataTable
		Dim EndAvlDate As Object
		Dim rsBr As DataTable
		Dim rsB As DataRow
		Dim rsAT As DataRow
		Dim rsCM As DataRow
		Dim rsAcDetRow As DataRow
		Dim ChargeMstObj As dChargesMaster
		Dim BrMstObj As dBranchMaster
		Dim AcTypeObj As dAccountType
		Dim AcObj As dAccounts
		Dim BrWiseActypeChg As dBrGradeAcTypeCharges
		
		Dim blnForPartyEffect As Boolean
		Dim chgObj As dChargeCalc
		
		Dim msg As String
		Dim tmpStr As String
		Dim intRowsBefore As Integer
		
		Try
			ChargeMstObj = New dChargesMaster
			BrMstObj = New dBranchMaster
			AcTypeObj = New dAccountType
			AcObj = New dAccounts
			BrWiseActypeChg = New dBrGradeAcTypeCharges
			
			chgObj = New dChargeCalc
			rsChgMaster = ChargeMstObj.GetRecord(StartChargeNo, "")
			' Charge number 154 turns on the party-effect handling, which reads clear balance and
			' inoperative data for each account.
			If StartChargeNo = 154 Then
				blnForPartyEffect = True
			End If
			mBankNature = GetBankNature()
			
			' The branch and account-type ranges are loaded once and reused for every
			' charge-master row.
			rsBr = BrMstObj.GetRangeOfRecords(StartBranch, EndBranch)
			rsAcType = AcTypeObj.GetRangeOfRecords(StartAcType, EndAcType)
			
			For Each rsCM In rsChgMaster.Rows
				RaiseEvent PrintNewChgType(rsCM.Item("Description"))
				' A null FreeMonthsForChg counts as 0 and is passed to the account queries as the
				' free allowance.
				If rsCM.IsNull("FreeMonthsForChg") Then
					FreeTransactionInPeriod = 0
				Else
					FreeTransactionInPeriod = rsCM.Item("FreeMonthsForChg")
				End If
				
				For Each rsAT In rsAcType.Rows
					For Each rsB In rsBr.Rows
						' A null branch grade becomes 0, and the branch-grade charge lookup below
						' uses this value.
						mvarBrGrade = IIf(IsDBNull(rsB.Item("BranchGrade")), 0, rsB.Item("BranchGrade"))
						
						If pForSingleAcNo = 0 Then
							If StartChargeNo = 9027 Then
								rsTable = AcObj.GetRangeOfRecordsForMobileBankCharges(rsAT.Item("Code"), rsB.Item("Code"), 0, CheckTrnExists, Startdate, EndDate, FreeTransactionInPeriod)
							ElseIf StartChargeNo = 9033 Then 
								rsTable = AcObj.GetRangeOfRecordsForInterbranchTrn(rsAT.Item("Code"), rsB.Item("Code"), 0)
							ElseIf StartChargeNo = 9041 Then 
								rsTable = AcObj.GetRangeOfRecordsForLockerCharges(rsAT.Item("Code"), rsB.Item("Code"), 0, Nothing, Nothing)
							Else 
                                ' Both variants pass True for the group-14 argument only when
                                ' GroupCode is non-null and equals 14. Only the yearly-folio
                                ' variant also passes mFinYearStDate.
                                If mIsYearlyFolioCheck Then
                                    rsTable = AcObj.GetRangeOfRecordsForAcMstForChg(rsAT.Item("Code"), rsB.Item("Code"), 0, CheckTrnExists, Startdate, EndDate, FreeTransactionInPeriod, blnForPartyEffect, IIf(Not IsDBNull(rsCM.Item("GroupCode")) AndAlso rsCM.Item("GroupCode") = 14, True, False), DoNotCalcForStaff, mvarCustomerBasetype, True, mFinYearStDate, "")
                                Else
                                    rsTable = AcObj.GetRangeOfRecordsForAcMstForChg(rsAT.Item("Code"), rsB.Item("Code"), 0, CheckTrnExists, Startdate, EndDate, FreeTransactionInPeriod, blnForPartyEffect, IIf(Not IsDBNull(rsCM.Item("GroupCode")) AndAlso rsCM.Item("GroupCode") = 14, True, False), DoNotCalcForStaff, mvarCustomerBasetype, False, Nothing, "")
                                End If
                            End If
						Else
							'should not be executed for single account no
							If StartChargeNo = 9027 Then
								rsTable = AcObj.GetRangeOfRecordsForMobileBankCharges(rsAT.Item("Code"), rsB.Item("Code"), 0, CheckTrnExists, Startdate, EndDate, FreeTransactionInPeriod)
							ElseIf StartChargeNo = 9033 Then 
								rsTable = AcObj.GetRangeOfRecordsForInterbranchTrn(rsAT.Item("Code"), rsB.Item("Code"), pForSingleAcNo)
							Else 
								' On the single-account path, charge 9041 has no branch of its own
								' and uses this general account query.
								rsTable = AcObj.GetRangeOfRecordsForAcMst(rsAT.Item("Code"), rsB.Item("Code"), pForSingleAcNo, CheckTrnExists, Startdate, EndDate, FreeTransactionInPeriod, blnForPartyEffect, False, DoNotCalcForStaff, mvarCustomerBasetype, False, Nothing)
							End If
						End If
						' When the charge is periodical for this branch, the IsCalForPeriodical
						' check in the account loop is skipped.
						blnCalChgDate = BrWiseActypeChg.IsPeriodical(rsCM.Item("ChargesNo"), rsB.Item("Code"))
						rsTmp = BrWiseActypeChg.GetRecord(mvarBrGrade, rsAT.Item("Code"), rsCM.Item("ChargesNo"), "")
						If rsTmp.Rows.Count > 0 Then
							' The period end is the branch-grade LastApplDate when it holds a
							' valid date, and otherwise EndDate. With no setup row, or with a null
							' or non-date value, EndDate is used.
							If IsDBNull(rsTmp.Rows(0).Item("LastApplDate")) Then
								EndAvlDate = EndDate
							Else
								If IsDate(rsTmp.Rows(0).Item("LastApplDate")) Then
									EndAvlDate = rsTmp.Rows(0).Item("LastApplDate")
									RaiseEvent PrintNewChgType("Last Applied Date: " & CDate(rsTmp.Rows(0).Item("LastApplDate")).ToString("dd-MMM-yyyy"))
								Else
									EndAvlDate = EndDate
								End If
							End If
						Else
							EndAvlDate = EndDate
						End If
						rsTmp = Nothing
						
						If pForSingleAcNo = 0 Then
							' Transaction data is staged only in bulk mode and only for group-10
							' charges other than 153, 154 and 9033.
							If Not IsDBNull(rsCM.Item("GroupCode")) AndAlso rsCM.Item("GroupCode") = 10 And rsCM.Item("ChargesNo") <> "153" And rsCM.Item("ChargesNo") <> "154" And rsCM.Item("ChargesNo") <> "9033" Then
								If chgObj.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
									' The name joins the branch code and the account-type code, so
									' branch 3 with type 12 gives "##tmpForTRNData312". On SQL
									' Server the "##" prefix makes it a global temporary table.
									mStrTmptable = "##tmpForTRNData" & rsB.Item("Code") & rsAT.Item("Code")
								Else
									mStrTmptable = "tmpForTRNData" & rsB.Item("Code") & rsAT.Item("Code")
								End If
								RaiseEvent PrintData("Wait ... Processing data for charges calculations.....")
								' DoEvents lets the form process pending messages so the wait
								' message can show before the long data build.
								System.Windows.Forms.Application.DoEvents()
								' mMinBalWithAvgBal decides which routine fills the temp table.
								' Only the other routine receives EndAvlDate.
								If mMinBalWithAvgBal Then
									chgObj.GenerateDataForchargesNew(mStrTmptable, CDate(Startdate), CDate(EndDate), rsB.Item("Code"), rsAT.Item("Code"))
								Else
									chgObj.FindAcEntriesInPeriodGlobal(rsB.Item("Code"), rsAT.Item("Code"), mStrTmptable, EndAvlDate, Startdate, EndDate)
								End If
							End If
						End If
						
						
						For Each rsAcDetRow In rsTable.Rows
							' The progress index starts at zero, so the first of 50 rows shows
							' "0\50".
							mTotalMsg = "No. Of Records " & rsTable.Rows.IndexOf(rsAcDetRow).ToString & "\" & rsTable.Rows.Count
							If StartChargeNo <> 9033 Then
								' A periodical charge skips the check below. Otherwise, when
								' IsCalForPeriodical is 1, control leaves the account loop for this
								' branch. The temp table is still dropped and the next branch follows.
								If blnCalChgDate Then GoTo CalChegNow
								If IsCalForPeriodical = 1 Then Exit For
							End If
CalChegNow: 
							' The sub-pattern number starts at the master default and is replaced
							' by the account's column for the charge group when that column is not
							' null.
							vcSubPatNo = vcDefMstSubPatNo
							If IsDBNull(rsCM.Item("GroupCode")) OrElse rsCM.Item("GroupCode") = 0 Then
								vcSubPatNo = vcDefMstSubPatNo
							ElseIf rsCM.Item("GroupCode") = 1 Then 
								If Not IsDBNull(rsAcDetRow.Item("ClosingCharges")) Then vcSubPatNo = rsAcDetRow.Item("ClosingCharges")
							ElseIf rsCM.Item("GroupCode") = 2 Then 
								If Not IsDBNull(rsAcDetRow.Item("StopPaymentCharges")) Then vcSubPatNo = rsAcDetRow.Item("StopPaymentCharges")
							ElseIf rsCM.Item("GroupCode") = 3 Then 
								If Not IsDBNull(rsAcDetRow.Item("DDIssueCharges")) Then vcSubPatNo = rsAcDetRow.Item("DDIssueCharges")
							ElseIf rsCM.Item("GroupCode") = 4 Then 
								If Not IsDBNull(rsAcDetRow.Item("OCCCharges")) Then vcSubPatNo = rsAcDetRow.Item("OCCCharges")
							ElseIf rsCM.Item("GroupCode") = 5 Then 
								If Not IsDBNull(rsAcDetRow.Item("ClgReturnCharges")) Then vcSubPatNo = rsAcDetRow.Item("ClgReturnCharges")
							ElseIf rsCM.Item("GroupCode") = 6 Then 
								If Not IsDBNull(rsAcDetRow.Item("ChequeBookIssueCharges")) Then vcSubPatNo = rsAcDetRow.Item("ChequeBookIssueCharges")
							ElseIf rsCM.Item("GroupCode") = 7 Then 
								If Not IsDBNull(rsAcDetRow.Item("StatementCharges")) Then vcSubPatNo = rsAcDetRow.Item("StatementCharges")
							ElseIf rsCM.Item("GroupCode") = 8 Then 
								If Not IsDBNull(rsAcDetRow.Item("BCIssueCharges")) Then vcSubPatNo = rsAcDetRow.Item("BCIssueCharges")
							ElseIf rsCM.Item("GroupCode") = 9 Then 
								If Not IsDBNull(rsAcDetRow.Item("OBCCharges")) Then vcSubPatNo = rsAcDetRow.Item("OBCCharges")
							ElseIf rsCM.Item("GroupCode") = 10 Then 
								' For group 10 a null FolioCharges becomes 0, and the check below
								' then turns it back into the default.
								vcSubPatNo = IIf(IsDBNull(rsAcDetRow.Item("FolioCharges")), 0, rsAcDetRow.Item("FolioCharges"))
							End If
							
							' A sub-pattern of "0" falls back to the master default.
							If IsDBNull(vcSubPatNo) Or vcSubPatNo = "0" Then
								vcSubPatNo = vcDefMstSubPatNo
							End If
							
							mvarAcName = IIf(IsDBNull(rsAcDetRow.Item("Name")), "", rsAcDetRow.Item("Name"))
							mvarOpDt = rsAcDetRow.Item("OpeningDate")
							If blnForPartyEffect Then
								' With bank nature 15, an account skips this charge when its last
								' operation falls within the inoperative period plus mInoprPeriod
								' times 30 days before Startdate. For example, 365 plus 2 times 30
								' gives 425 days, so an account last used 400 days earlier is
								' skipped.
								If GetBankNature() = 15 Then
									If DateDiff(DateInterval.Day, CDate(rsAcDetRow.Item("lastoperationdate")), CDate(Startdate)) <= Val(rsAT.Item("inoperativeperiod") & "") + (mInoprPeriod * 30) Then
										GoTo SkipThisCharge 'If charges applie then it should checked(Inoperative+folio charges)withClier balance
									Else
										pClearBalance = Val(rsAcDetRow.Item("ClearBalance") & "")
									End If
								Else
									' For other bank natures mInoprPeriod is overwritten by each
									' account's InOpYear, so the value changes from one account to
									' the next.
									mInoprPeriod = Val(rsAcDetRow.Item("InOpYear") & "")
									pClearBalance = Val(rsAcDetRow.Item("ClearBalance") & "")
								End If
							End If
							
							RaiseEvent InfoMsg(rsAcDetRow.Item("Acno"))
							' The output row count is taken before the call so the code can tell
							' whether this account added a row.
							intRowsBefore = If(rsFinalOutPut Is Nothing, 0, rsFinalOutPut.Rows.Count)
							
							If pForSingleAcNo = 0 Then
								' The YearlyFolio value is passed only when the account query
								' returned that column. Otherwise 0 is passed.
								If Not IsNothing(rsTable.Columns("YearlyFolio")) Then
									fCalculateChgForAcNo(rsAcDetRow.Item("Acno"), rsB.Item("Code"), vcSubPatNo, rsCM.Item("ChargesNo"), rsCM.Item("Description"), True, Nothing, True, rsAT.Item("Code"), mvarBrGrade, GetIntegerValue(rsAcDetRow.Item("YearlyFolio")))
								Else
									fCalculateChgForAcNo(rsAcDetRow.Item("Acno"), rsB.Item("Code"), vcSubPatNo, rsCM.Item("ChargesNo"), rsCM.Item("Description"), True, Nothing, True, rsAT.Item("Code"), mvarBrGrade, 0)
								End If
							Else
								' In single-account mode only the matching account row is
								' calculated, using the caller's rule flag and basis value.
								If (rsAcDetRow.Item("Acno") = pForSingleAcNo) Then
									fCalculateChgForAcNo(rsAcDetRow.Item("Acno"), rsB.Item("Code"), vcSubPatNo, rsCM.Item("ChargesNo"), rsCM.Item("Description"), blnFollowBaseTypeRules, pCalBasisValue, False, rsAT.Item("Code"), mvarBrGrade, 0)
								End If
							End If
							
							' The AcName column is added the first time it is needed, so the
							' stamping step below always has a column to write to.
							If Not rsFinalOutPut.Columns.Contains("AcName") Then rsFinalOutPut.Columns.Add("AcName", GetType(System.String))
							' This stamps the name onto the last output row, only when
							' fCalculateChgForAcNo has just appended this account's row. With
							' no new row, nothing is written.
							If rsFinalOutPut.Rows.Count > intRowsBefore Then rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("AcName") = mvarAcName
SkipThisCharge: 
						Next 
						' The temp table is dropped after each branch, so the next branch and
						' account type start without the staged data. SQL Server uses the
						' temporary-table drop routine.
						If chgObj.DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
							chgObj.DropTempTableExist(mStrTmptable, False)
						Else
							chgObj.DropTableExist(mStrTmptable, False)
						End If
					Next 
					' Once every branch of an account type is done, the paid dates for this charge
					' are updated for each branch in the range.
					For Each rsBRs As DataRow In rsBr.Rows
						UpdateChgPaidDates(rsBRs.Item("Code"), rsAT.Item("Code"), rsCM.Item("ChargesNo"))
                    Next
NextAcType: 
				Next 
				
			Next 
			tmpStr = "----------------------------------------------------------------------------------------------------"
			RaiseEvent PrintData(tmpStr)
			tmpStr = ""
			msg = "Total Charges"
			' The label is padded to end at column 79. The amount is right-aligned in at least 10 columns,
			' so 1234.5 prints as three spaces and "1234.50".
			tmpStr = Space(79 - Len(msg)) & Left(msg, 25) & " "
			msg = Format(mvarAcCloseTotalChg, "#####0.00")
			tmpStr = tmpStr & Space(Math.Max(0, 10 - Len(msg))) & msg & " "
			RaiseEvent PrintData(tmpStr)
			tmpStr = "----------------------------------------------------------------------------------------------------"
			RaiseEvent PrintData(tmpStr)
			' For single-party vouchers, a non-empty output is replaced by the table built from
			' it, and every later step uses that replacement.
			If blnSinglePartyVch AndAlso Not rsFinalOutPut Is Nothing AndAlso rsFinalOutPut.Rows.Count > 0 Then
				Dim dtSinVch As New DataTable
				dtSinVch = chgObj.CreateTableForSingleVch(rsFinalOutPut)
				rsFinalOutPut = dtSinVch
			End If
			If PartyEffect Then
				If Not rsFinalOutPut Is Nothing Then
                    ' Charge 153 always applies with the single-voucher flag set to True. Other
                    ' charges use mvarSingleVoucher.
                    If StartChargeNo = 153 Then
                        ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, mvarCheckBalance, True)
                    Else
                        ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, mvarCheckBalance, mvarSingleVoucher)
                    End If
				End If
			End If
			' dtFinal receives the table after any single-voucher merge, so a caller sees the same
			' rows that ApplyCharge used.
			dtFinal = rsFinalOutPut 'for charges Reversal
			fCalculateChargesForPeriod = Nothing
		Catch ex As Exception
			' Errors are rethrown through LANVOVEXError tagged with this method and module name.
			Throw LANVOVEXError(ex, "fCalculateChargesForPeriod", gModuleName)
		Finally
			' The data-access objects are released in the Finally block, so this also happens when
			' an error is rethrown.
			ChargeMstObj = Nothing
			BrMstObj = Nothing
			AcTypeObj = Nothing
			AcObj = Nothing
			BrWiseActypeChg = Nothing
		End Try
	End Function
End Class
