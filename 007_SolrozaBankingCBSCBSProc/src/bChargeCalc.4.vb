' Computes the charges due when a single account is closed, and provides balance and
' transaction-count helpers for charge calculation. fCalculateChargesForAcClose walks each charge,
' branch and account type in the shared ranges. For every match it picks the account's charge
' sub-pattern and hands it to fCalculateChgForAcNo, then reads how much that call added to the
' running class total mvarAcCloseTotalChg. The helpers wrap data-layer classes, converting Object
' dates with CDate and rethrowing any failure through LANVOVEXError. Shared state must be set
' before the close calculation runs: the charge, branch and account type ranges, Startdate,
' EndDate and PartyEffect.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSDomain

Partial Public Class bChargeCalc
	Inherits BusinessCommon
	
	''' <summary>
	''' Returns mvarAcCloseTotalChg, which this method never resets, so totals from earlier runs on
	''' the same object stay included. RetStr is appended to, not cleared. Each charge that changed
	''' the total adds a "ChargesNo^PLAcNo^amount|" entry.
	''' </summary>
	Public Function fCalculateChargesForAcClose(ByVal pAcNo As Double, ByRef RetStr As String) As Decimal
		
		Dim objbAccounts As Solroza.Banking.CBS.CBSData.dAccounts
		Dim objbAccountType As Solroza.Banking.CBS.CBSData.dAccountType
		Dim objbBrGradeAcTypeChg As Solroza.Banking.CBS.CBSData.dBrGradeAcTypeCharges
		Dim objbBranch As Solroza.Banking.CBS.CBSData.dBranchMaster
		Dim objbChgMst As Solroza.Banking.CBS.CBSData.dChargesMaster
		
		Try
			
			Dim rsChgDet As DataTable
			Dim rsChgRate As DataTable
			Dim rsBrGrade As DataTable
			Dim rsAcMst As DataTable
            Dim rsAcType As DataTable
            Dim mSubPatNo As String
            Dim mEndDate As Object
            Dim mAcCloseTotalChg As Decimal
			
            Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc

            objbChgMst = New Solroza.Banking.CBS.CBSData.dChargesMaster
            objbBranch = New Solroza.Banking.CBS.CBSData.dBranchMaster
            objbAccountType = New Solroza.Banking.CBS.CBSData.dAccountType
            objbAccounts = New Solroza.Banking.CBS.CBSData.dAccounts
            objbBrGradeAcTypeChg = New Solroza.Banking.CBS.CBSData.dBrGradeAcTypeCharges
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc

            ' Charge rows come from StartChargeNo, and branches and account types from the shared
            ' Start/End ranges, so those fields decide which combinations are tried.
            rsChgDet = objbChgMst.GetRecord(StartChargeNo, "")
            rsBrGrade = objbBranch.GetRangeOfRecords(StartBranch, EndBranch)
            rsAcType = objbAccountType.GetRangeOfRecords(StartAcType, EndAcType)
            For Each drChgDetails As DataRow In rsChgDet.Rows
                RaiseEvent PrintNewChgType(CStr(drChgDetails("Description")))
                For Each drBrGrade As DataRow In rsBrGrade.Rows
                    ' A null branch grade becomes grade 0 for the rate lookup. The shared field is
                    ' overwritten for each branch.
                    mvarBrGrade = IIf(IsDBNull(drBrGrade("BranchGrade")), 0, drBrGrade("BranchGrade"))
                    For Each drAcType As DataRow In rsAcType.Rows
                        ' Fetches the account master rows for this account type and branch,
                        ' passing pAcNo. These rows drive the inner account loop below.
                        rsAcMst = objbAccounts.GetRangeOfRecordsForAcMst(drAcType("Code"), CInt(drBrGrade("Code")), pAcNo, False, Date.MinValue, Date.MinValue, 0, False, False, False, "", False, Date.MinValue)
                        rsChgRate = objbBrGradeAcTypeChg.GetRecord(mvarBrGrade, drAcType("Code"), drChgDetails("ChargesNo"), "")
                        If rsChgRate.Rows.Count > 0 Then
                            ' The scan end is LastApplDate when the rate row holds a valid date. A
                            ' missing rate row, a null or a non-date value all fall back to
                            ' EndDate.
                            If IsDBNull(rsChgRate.Rows(0)("LastApplDate")) Then
                                mEndDate = EndDate
                            ElseIf IsDate(rsChgRate.Rows(0)("LastApplDate")) Then
                                mEndDate = rsChgRate.Rows(0)("LastApplDate")
                                RaiseEvent PrintNewChgType("Last Applied Date: " & (CDate(rsChgRate.Rows(0)("LastApplDate"))).ToString("dd-MMM-yyyy"))
                            Else
                                mEndDate = EndDate
                            End If
                        Else
                            mEndDate = EndDate
                        End If
                        ' The rate table is read again per account below, before its PLAcNo is
                        ' used.
                        rsChgRate = Nothing
                        ' Group 10 charges other than 153 and 154 need an entry table per branch
                        ' and type, named by joining the branch code and type code. For example,
                        ' branch 12 and type 5 give tmpForTRNData125. The table is dropped first
                        ' so any leftover copy is replaced.
                        If drChgDetails("GroupCode") = 10 And drChgDetails("ChargesNo") <> "153" And drChgDetails("ChargesNo") <> "154" Then
                            mStrTmptable = "tmpForTRNData" & drBrGrade("Code") & drAcType("Code")
                            objDChargeCalc.DropTableExist(mStrTmptable, True)
                            ' Fills the table with entries up to mEndDate, within Startdate to
                            ' EndDate.
                            objDChargeCalc.FindAcEntriesInPeriodGlobal(drBrGrade("Code"), drAcType("Code"), mStrTmptable, mEndDate, Startdate, EndDate)
                        End If
                        For Each drAcMast As DataRow In rsAcMst.Rows
                            ' Charging goes ahead only when the first fetched account row carries
                            ' pAcNo.
                            If rsAcMst.Rows(0)("Acno") = pAcNo Then
                                rsChgRate = objbBrGradeAcTypeChg.GetRecord(mvarBrGrade, drAcType("Code"), drChgDetails("ChargesNo"), "")
                                ' A non-periodical charge drops the temp table and jumps to
                                ' NextBranch. This skips the rest of this branch's account types
                                ' for the current charge.
                                If objbBrGradeAcTypeChg.IsPeriodical(drChgDetails("ChargesNo"), drBrGrade("Code")) Then
                                Else
                                    objDChargeCalc.DropTableExist(mStrTmptable, True)
                                    GoTo NextBranch
                                End If
                                ' Starts from the default pattern. For group codes 1 to 10 it is
                                ' replaced by the account's own pattern column for that group, and
                                ' other codes keep the default.
                                mSubPatNo = vcDefMstSubPatNo
                                If drChgDetails("GroupCode") = 1 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("ClosingCharges")), 0, drAcMast("ClosingCharges"))
                                ElseIf drChgDetails("GroupCode") = 2 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("StopPaymentCharges")), 0, drAcMast("StopPaymentCharges"))
                                ElseIf drChgDetails("GroupCode") = 3 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("DDIssueCharges")), 0, drAcMast("DDIssueCharges"))
                                ElseIf drChgDetails("GroupCode") = 4 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("OCCCharges")), 0, drAcMast("OCCCharges"))
                                ElseIf drChgDetails("GroupCode") = 5 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("ClgReturnCharges")), 0, drAcMast("ClgReturnCharges"))
                                ElseIf drChgDetails("GroupCode") = 6 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("ChequeBookIssueCharges")), 0, drAcMast("ChequeBookIssueCharges"))
                                ElseIf drChgDetails("GroupCode") = 7 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("StatementCharges")), 0, drAcMast("StatementCharges"))
                                ElseIf drChgDetails("GroupCode") = 8 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("BCIssueCharges")), 0, drAcMast("BCIssueCharges"))
                                ElseIf drChgDetails("GroupCode") = 9 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("OBCCharges")), 0, drAcMast("OBCCharges"))
                                ElseIf drChgDetails("GroupCode") = 10 Then
                                    mSubPatNo = IIf(IsDBNull(drAcMast("FolioCharges")), 0, drAcMast("FolioCharges"))
                                End If
                                ' A null or "0" pattern, including a null column mapped to 0 above,
                                ' falls back to "001".
                                If IsDBNull(mSubPatNo) Or mSubPatNo = "0" Then mSubPatNo = vcDefMstSubPatNo
                                mvarAcName = drAcMast("Name")
                                mvarOpDt = drAcMast("OpeningDate")
                                mAcCloseTotalChg = mvarAcCloseTotalChg ' for checking charge calcuated or not for that A/c.
                                RaiseEvent InfoMsg(drAcMast("Acno"))
                                ' fCalculateChgForAcNo adds to the shared total, and the snapshot
                                ' taken above isolates this charge's share.
                                fCalculateChgForAcNo(drAcMast("Acno"), drBrGrade("Code"), mSubPatNo, drChgDetails("ChargesNo"), drChgDetails("Description"), True, Nothing, False, 0, 0, 0)
                                ' With no rate row there is no PLAcNo to report. The amount still
                                ' counts in the returned total but is left out of RetStr.
                                If (rsChgDet.Rows.Count = 0) Or (rsChgRate.Rows.Count = 0) Then
                                    Continue For
                                End If
                                ' Example: a snapshot of 100 and a total of 125 afterwards append
                                ' ChargesNo^PLAcNo^25|.
                                If mAcCloseTotalChg <> mvarAcCloseTotalChg Then
                                    RetStr = RetStr & drChgDetails("ChargesNo") & "^" & rsChgRate.Rows(0)("PLAcNo") & "^" & (mvarAcCloseTotalChg - mAcCloseTotalChg) & "|"
                                End If
                            End If
                        Next drAcMast
                        ' Dropped after each account type so the next type builds its own table.
                        objDChargeCalc.DropTableExist(mStrTmptable, True)
                    Next drAcType
NextBranch:
                Next drBrGrade
            Next drChgDetails
			
            ' Charges are posted only when PartyEffect is set and the calculation filled
            ' rsFinalOutPut; otherwise they are only computed. Posting uses the shared date and
            ' branch range.
            If (PartyEffect = True AndAlso rsFinalOutPut.Rows.Count <> 0) Then
                Call ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, False, False)
            End If
			
            fCalculateChargesForAcClose = mvarAcCloseTotalChg
            Exit Function
			
		Catch ex As Exception
			
            Throw LANVOVEXError(ex, "fCalculateChargesForAcClose", gModuleName)
			
		Finally
			
			objbChgMst = Nothing
			objbBranch = Nothing
			objbAccountType = Nothing
			objbAccounts = Nothing
			objbBrGradeAcTypeChg = Nothing
			
		End Try
		
	End Function
	
	''' <summary>
	''' Returns the day-weighted average of closing balances over the period. Each balance counts
	''' once for every day it stood, from its TrnDate up to the day before the next change.
	''' </summary>
	Public Function GetAvgBalance(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
		Dim rsBalDet As New DataTable
		
		Dim objBalances As Solroza.Banking.CBS.CBSData.dBalances
		
		
		Dim i As Integer
		Dim fTrnDate As Object
		Dim fAvgBal As Decimal
		Dim fDay As Object
		
		Try
			
            objBalances = New Solroza.Banking.CBS.CBSData.dBalances
            rsBalDet = objBalances.GetRecordsForAcNoPeriod(pAcNo, CDate(pStartDate), CDate(pEndDate))
            Dim OpBal As Double = objBalances.GetOpBalOnDate(pAcNo, CDate(pStartDate), 0)
			
			' With no balance rows, the opening balance is returned as is, with no averaging.
			If rsBalDet.Rows.Count = 0 Then
                GetAvgBalance = OpBal
				Exit Function
			End If
			
            ' Days before the first movement use the opening balance, from pStartDate through the
            ' day before the first TrnDate. For example, a start on the 1st and a first movement
            ' on the 4th add OpBal three times.
            If CDate(rsBalDet.Rows(0)("TrnDate")) <> CDate(pStartDate) Then
                fTrnDate = CDate(rsBalDet.Rows(0)("TrnDate")).AddDays(-1)
                For fDay = Date.FromOADate(CDate(pStartDate).ToOADate).ToOADate To CDate(fTrnDate).ToOADate
                    fAvgBal = fAvgBal + OpBal
                Next 
			End If
			
            For i = 0 To rsBalDet.Rows.Count - 1
                If i = rsBalDet.Rows.Count - 1 Then
                    ' The last row covers up to the day before pEndDate, so pEndDate itself is not
                    ' counted.
                    For fDay = Date.FromOADate(CDate(rsBalDet.Rows(i)("TrnDate")).ToOADate).ToOADate To (CDate(pEndDate).ToOADate - 1)
                        fAvgBal = fAvgBal + rsBalDet.Rows(i)("ClosingBalance")
                    Next 
                Else
                    For fDay = Date.FromOADate(CDate(rsBalDet.Rows(i)("TrnDate")).ToOADate).ToOADate To Date.FromOADate(CDate(rsBalDet.Rows(i + 1)("TrnDate")).ToOADate - 1).ToOADate
                        fAvgBal = fAvgBal + rsBalDet.Rows(i)("ClosingBalance")
                    Next 
                End If
            Next 
            ' Divides by the day count. Example: 1 Jan to 11 Jan is 10 days. OpBal 100 and a
            ' closing of 200 on 4 Jan sum to 3×100 + 7×200 = 1700, averaging 170. An end date not
            ' after the start leaves the sum undivided.
            If DateDiff(DateInterval.Day, CDate(pStartDate), CDate(pEndDate)) > 0 Then
                fAvgBal = fAvgBal / DateDiff(DateInterval.Day, CDate(pStartDate), CDate(pEndDate))
            Else
                fAvgBal = fAvgBal
            End If
            GetAvgBalance = fAvgBal
		Catch ex As Exception
			
			Throw LANVOVEXError(ex, "GetAvgBalance", gModuleName)
			
		Finally
			
			objBalances = Nothing
			
		End Try
		
	End Function
	
	''' <summary>
	''' Period type 0 returns the lowest of the opening balance and every closing balance in the
	''' period. Any other type ignores the dates and returns the account's current figure.
	''' </summary>
	Private Function GetMinBalance(pAcNo As Double, pStartDate As Object, pEndDate As Object, Optional pPeriodType As Short = 0) As Decimal
		Dim MinAmount As Decimal
		Dim fTrnDate As Object
		Dim objbAccountMaster As dAccountMaster
		Dim objbBalances As Solroza.Banking.CBS.CBSData.dBalances
		Try
			If pPeriodType = 0 Then
				Dim rsBalDet As New DataTable
				objbBalances = New Solroza.Banking.CBS.CBSData.dBalances
	            rsBalDet = objbBalances.GetRecordsForAcNoPeriod(pAcNo, CDate(pStartDate), CDate(pEndDate))
	            ' The opening balance seeds the minimum, so it is the result when the period has
	            ' no rows.
	            Dim OpBal As Double = objbBalances.GetOpBalOnDateForMinBal(pAcNo, CDate(pStartDate), 0)
	            MinAmount = OpBal
				If Not rsBalDet.Rows.Count = 0 Then
	                If rsBalDet.Rows(0)("TrnDate") = pStartDate Then
	                Else
	                    fTrnDate = pStartDate
	                    MinAmount = OpBal
	                End If
	                ' Keeps the smaller value; a tie keeps the current minimum. Example: opening
	                ' 500 and closings 700, 300, 400 give 300.
	                For Each drBalDet As DataRow In rsBalDet.Rows
	                    If MinAmount < drBalDet("ClosingBalance") Then
	                    Else
	                        MinAmount = drBalDet("ClosingBalance")
	                    End If
	                Next drBalDet
				End If
				GetMinBalance = MinAmount
			Else
				objbAccountMaster = New dAccountMaster
				' The clear balance is used unless ForDayBegin is set, in which case the opening
				' balance is used.
				If ForDayBegin = False Then
					GetMinBalance = objbAccountMaster.GetOnlyClearBalance(pAcNo)
				Else
					GetMinBalance = objbAccountMaster.GetOnlyOpeningBalance(pAcNo)
				End If
			End If
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetMinBalance", gModuleName)
		Finally
			objbBalances = Nothing
			objbAccountMaster = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Returns the limit figure from dLimit under the reverse-limit access mode, as of pEndDate.
	''' </summary>
	Private Function GetLimitBal(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pStartDate As Object, ByVal pEndDate As Object) As Decimal
		
		Dim objbLimit As Solroza.Banking.CBS.CBSData.dLimit
		
		Try
			objbLimit = New Solroza.Banking.CBS.CBSData.dLimit
			GetLimitBal = objbLimit.GetLimitDetails(pAcNo, pBranchCode, EnumClass.LimitAccessEnum.intReverseLimit, pEndDate)
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitBal", gModuleName)
        Finally
            objbLimit = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Passes the count straight through from dChargeCalc. CDate makes a non-date argument throw,
	''' and that error is rethrown through LANVOVEXError.
	''' </summary>
	Private Function FindNoOfCashWithdrawals(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer
		
        Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
            FindNoOfCashWithdrawals = objDChargeCalc.FindNoOfCashWithdrawals(pAcNo, CDate(pStDt), CDate(pEndDt))
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashWithdrawals", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Same pattern as the withdrawal count, but for cash deposits over the period.
	''' </summary>
	Private Function FindNoOfCashDeposits(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object) As Integer
		
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
            FindNoOfCashDeposits = objDChargeCalc.FindNoOfCashDeposits(pAcNo, CDate(pStDt), CDate(pEndDt))
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' The optional flags and table name go to dChargeCalc.FindCashDeposits unchanged, and that
	''' method decides what they mean.
	''' </summary>
	Public Function FindCashDeposits(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object, Optional ByVal blnIncludeTodayTrn As Boolean = False, Optional ByVal pIsWithdrawal As Boolean = False, Optional ByVal pTrnTable As String = "") As Integer
		
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
            FindCashDeposits = objDChargeCalc.FindCashDeposits(pAcNo, CDate(pStDt), CDate(pEndDt), blnIncludeTodayTrn, pIsWithdrawal, pTrnTable)
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	
	
	''' <summary>
	''' Looks up the inter-branch amount for the account and branch code, with no date range.
	''' </summary>
	Public Function FindInterBranchTrnAmt(ByVal pAcNo As Double, ByVal intBranchCode As Integer) As Decimal
		
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
			FindInterBranchTrnAmt = objDChargeCalc.GetInterBranchTrnAmt(pAcNo, intBranchCode)
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FindInterBranchTrnAmt", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	
	''' <summary>
	''' mStrTmptable names a prepared entry table, such as the tmpForTRNData tables built per branch
	''' and type in fCalculateChargesForAcClose. Inside this method, the parameter hides any member
	''' of the same name.
	''' </summary>
	Public Function FindAllNoOfCashWithdrawalEntry(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal mStrTmptable As String) As Decimal
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
			FindAllNoOfCashWithdrawalEntry = objDChargeCalc.FindAllNoOfWithdrawalsEntry(pAcno, pStartDate, pEndDate, mStrTmptable)
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FindAllNoOfCashWithdrawalEntry", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Passes False and an empty table name, so no prepared entry table is used.
	''' </summary>
	Private Function FindAcEntriesInPeriod(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Integer
		
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
            FindAcEntriesInPeriod = objDChargeCalc.FindAcEntriesInPeriod(pAcNo, CDate(pStartDate), CDate(pEndDate), False, "")
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNoOfCashDeposits", gModuleName)
		Finally
			objDChargeCalc = Nothing
		End Try
		
	End Function
	
	
	''' <summary>
	''' Counts the days in the period the balance fell below a threshold, and the threshold depends
	''' on the bank setting.
	''' </summary>
	Private Function GetNoOfDaysBelowMinAmt(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object) As Integer
		
		Dim MinAmt As Decimal
		Dim objDChargeCalc As Solroza.Banking.CBS.CBSData.dChargeCalc
		Dim obAccountMaster As bAccountMaster
		Dim dt_Temp As DataTable
		Try
            objDChargeCalc = New Solroza.Banking.CBS.CBSData.dChargeCalc
			' When GetBankNature returns 9, the threshold comes from the charge-type row:
			' minbalchgtype 1 selects WithBalLimit, and any other value selects minimumbalance.
			' With no row, or an account GetRecord cannot find, the threshold stays 0.
			If GetBankNature = 9 Then
				dt_Temp = objDChargeCalc.getChgCalTypeForNepal(pAcNo)
				If dt_Temp.Rows.Count > 0 Then
					If dt_Temp.Rows(0)("minbalchgtype") = 1 Then
						MinAmt = dt_Temp.Rows(0)("WithBalLimit")
					Else
						MinAmt = dt_Temp.Rows(0)("minimumbalance")
					End If
				End If
			Else
				obAccountMaster = New bAccountMaster
				If obAccountMaster.GetRecord(pAcNo, True) Then
					MinAmt = obAccountMaster.WithBalLimit
				End If
            End If

            ' The count is narrowed to Short, so a count above 32767 throws and is rethrown
            ' through LANVOVEXError.
            GetNoOfDaysBelowMinAmt = CShort(objDChargeCalc.GetNoOfDaysBelowMinAmt(pAcNo, MinAmt, CDate(pStartDate), CDate(pEndDate), False, False))
			Exit Function
		Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfDaysBelowMinAmt", gModuleName)
		Finally
			objDChargeCalc = Nothing
			obAccountMaster = Nothing
			dt_Temp = Nothing
		End Try
		
	End Function
	
End Class
