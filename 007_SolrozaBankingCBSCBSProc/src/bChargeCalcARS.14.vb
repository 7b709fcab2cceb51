' Computes account service charges for one charge definition, and formats and records the results
' for a wider batch run. TrnChgForBaseTypeOnly reads the charge master, then the account's
' pattern, sub-pattern slabs and type rule. It picks a balance according to the rule's
' apply-amount type, passes it to a calculator chosen by base type, and returns the charge rounded
' to two decimals. sCreateFinalRs runs in the constructor and again at the start of
' TrnChgForBaseTypeOnly, before rows are added to rsFinalOutPut. Properties such as EndDate,
' PartyEffect, ApplyDate and IsCalForPeriodical are read from shared state, so they must be set
' before these methods run. FindMinBalCharges sets those properties itself for a single account.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bChargeCalcARS
	Inherits BusinessCommon
	
	''' <summary>
	''' Each of these arrays is declared with upper bound 9, so it holds ten elements, indexes 0
	''' through 9.
	''' </summary>
	Private mCol1(9) As Integer
	Private mcol6(9) As Double
    Private mcol3(9) As Double
    Private mCol4(9) As Double
    Private mCol5(9) As Double
	Private dtACTotal As New DataTable
    Public mvarCustomerBasetype As String = ""

	''' <summary>
	''' Starts at -1 rather than 0.
	''' </summary>
	Private mPassingLevel As Integer = - 1
    ''' <summary>
    ''' Returns the charge for one account and one charge number, using a window that starts at
    ''' pTrnDate and ends one month later. pPLAcno is ByRef and receives the ledger's PLAcNo, or 0
    ''' when that column is null. The result is 0 in several cases: when the charge is periodical,
    ''' when no ledger rows are found, and when the base type has no calculator (5 and 13).
    ''' </summary>
    Public Function TrnChgForBaseTypeOnly(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pBTCalcBasis As Object, ByVal pTrnDate As Object, ByRef pPLAcno As Double) As Decimal
		Dim vBal As Decimal ''19 JU09
		Dim vCalData As CBSData.dChargeCalc
		Dim rsPatSubPatSlabs As DataTable
		Dim rsPatSubTypeRule As DataTable
		Dim rsBrLedger As DataTable
		Dim vOpDate As Object
		Dim vStr As String = "" ''18 JU09
		Dim brgrade As Object
		Dim vASTInterest As Decimal
		Dim vApplyAmtType As Short
		Dim vBaseType As Short
		Dim vFreq As Short
		Dim vChgSlab As Decimal
		Dim vChgCalBasis As EnumClass.ChgCalcBasisEnum
		Dim xtemptotchg As Decimal
		Dim vFixedChgRate As Single
		

		Dim vFromDate As Object
		LblAcNo: 
		Dim vToDate As Object
		
		Dim dr As DataRow
		Dim objBrGrdChg As bChargesMaster
		Try
            'UPGRADE_NOTE: Object vCalData may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            sCreateFinalRs()
            ' A fresh data-access object is created on each call and released in Finally.
            vCalData = New CBSData.dChargeCalc
            objBrGrdChg = New bChargesMaster
            If objBrGrdChg.GetRecord(pChargeNo) Then
                ' Periodical charges are not handled here, so the function exits with its default
                ' return value of 0. A null IsPeriodical is treated the same way.
                If IsDBNull(objBrGrdChg.IsPeriodical) = True Or objBrGrdChg.IsPeriodical = 1 Then Exit Function
                rsBrLedger = vCalData.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)

                ErrorStr = ""
                ' A missing table and an empty table get the same message. In both cases the error
                ' is raised through the ErrorProcess event and 0 is returned, so callers must
                ' listen to the event to see why.
                If rsBrLedger Is Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                    TrnChgForBaseTypeOnly = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                Else
                    If rsBrLedger.Rows.Count = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                        TrnChgForBaseTypeOnly = 0
                        RaiseEvent ErrorProcess(ErrorStr)
                        Exit Function
                    End If
                End If

                ' Every later lookup assumes the first ledger row is the right one. Its PatternNo
                ' is used as the pattern key for the slab and rule queries.
                brgrade = rsBrLedger.Rows(0).Item("PatternNo")
                pPLAcno = CDbl(IIf(IsDBNull(rsBrLedger.Rows(0).Item("PLAcNo")), 0, rsBrLedger.Rows(0).Item("PLAcNo")))
                rsPatSubPatSlabs = vCalData.GetPatSubPatSlabs(brgrade, CStr(pSubPatNo))
                vStr = pSubPatNo & ""
                ' vChgCalBasis, vFixedChgRate, vApplyAmtType and vFreq are passed in here. The two
                ' lines after this overwrite vApplyAmtType and vBaseType from the first rule row,
                ' so that row must exist.
                rsPatSubTypeRule = vCalData.GetPatSubPatTypeRule(brgrade, vStr, vChgCalBasis, vFixedChgRate, vApplyAmtType, vFreq)

                vApplyAmtType = rsPatSubTypeRule.Rows(0).Item("ApplyAmtType")
                vBaseType = rsPatSubTypeRule.Rows(0).Item("BaseType")
                vToDate = CDate(pTrnDate)
                vFromDate = CDate(pTrnDate)
2:              If (IsDBNull(rsBrLedger.Rows(0).Item("Frequency")) OrElse rsBrLedger.Rows(0).Item("Frequency") = 1) And IsCalForPeriodical = 1 Then
                    ' A null or 1 frequency during a periodical run skips all calculation. Control
                    ' jumps past the dispatch, and the function returns the rounded default of 0.
                    vBal = 0
                    GoTo ErrLine
                End If
                vOpDate = CDate(vFromDate)

                ' The window runs one month past the transaction date. DateAdd clamps the day to
                ' the end of a shorter month, so the day-of-month can drop.
                vToDate = DateAdd(DateInterval.Month, 1, vOpDate)
                ''18 JU09

                If IsCalForPeriodical = 1 Then
                    ' Only a periodical run logs the account's pattern, sub-pattern, branch code,
                    ' apply-amount type and PL account into rsFinalOutPut. In this output, the
                    ' brGrade column holds pBranchCode.
                    With rsFinalOutPut
                        dr = .NewRow
                        dr("PatternNo") = brgrade
                        dr("SubPatternNo") = pSubPatNo
                        dr("brGrade") = pBranchCode
                        dr("ApplAmtType") = rsPatSubTypeRule.Rows(0).Item("ApplyAmtType")
                        dr("Acno") = pAcNo
                        dr("PLAcNo") = rsBrLedger.Rows(0).Item("PLAcNo")
                        .Rows.Add(dr)
                    End With
                End If
6:              If rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 1 Then

                ElseIf rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 2 Then
                    ' Apply-amount types 1, 5 and 6 leave vBal at 0. Types 2 to 4 fill it with the
                    ' average, minimum or limit balance over the window.
                    vBal = GetAvgBalance(CDbl(pAcNo), vFromDate, vToDate)
                ElseIf rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 3 Then
                    vBal = GetMinBalance(CDbl(pAcNo), vFromDate, vToDate, 0)
                ElseIf rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 4 Then  ' Limit
                    vBal = GetLimitBal(CDbl(pAcNo), CInt(pBranchCode), vFromDate, vToDate)
                ElseIf rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 5 Or rsPatSubTypeRule.Rows(0).Item("ApplyAmtType") = 6 Then
                End If

                ' Base types 1, 2 and 3 go to the same folio calculator with the same arguments,
                ' so only the base-type value passed in separates them. Types 4 and 12 both use
                ' the cash-withdrawal calculator. Types 5 and 13 have no branch that assigns a
                ' value, so the return stays 0.
                If rsPatSubTypeRule.Rows(0).Item("BaseType") = 1 Then 'Withdrawals in Respective Folio
                    TrnChgForBaseTypeOnly = FChGForFolioEntryLeaves(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 2 Then ' Total withdrawals of the BrGrade individuals
                    TrnChgForBaseTypeOnly = FChGForFolioEntryLeaves(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 3 Then ' Deposits in Respective Folio
                    TrnChgForBaseTypeOnly = FChGForFolioEntryLeaves(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 4 Then ' Cash Withdrawals of the account
                    TrnChgForBaseTypeOnly = FChGForCashWithdrawal(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 5 Then ' Days below Min Bal 
                    'Days based on the Min Balance
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 6 Then ' Slab of Days below Min Bal Based on Days
                    TrnChgForBaseTypeOnly = FChGForDaysBelowMinBal(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 7 Then ' Slab of Number of Months below Min Bal Based on Months
                    TrnChgForBaseTypeOnly = FChGForMthsBelowMinBal(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, False, False, 0D, 0D, 0D)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 8 Then ' Average Balance
                    TrnChgForBaseTypeOnly = FChGForAverageBalance(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), Nothing, False)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 9 Then ' Limit 
                    TrnChgForBaseTypeOnly = FChGForLimit(pAcNo, pBranchCode, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, False)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 10 Then ' Ununtilised Limit 
                    TrnChgForBaseTypeOnly = FChGForUnUtilLimit(pAcNo, pBranchCode, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 11 Then ' Cash Deposit
                    TrnChgForBaseTypeOnly = FChGForCashDeposit(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 12 Then ' Cash Withdrawal
                    TrnChgForBaseTypeOnly = FChGForCashWithdrawal(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 13 Then ' Days Bal above Min Bal
                ElseIf rsPatSubTypeRule.Rows(0).Item("BaseType") = 14 Then ' Slab of Trans. Amount
                    TrnChgForBaseTypeOnly = FChGForTransAmount(pAcNo, vBal, rsPatSubPatSlabs, vFromDate, vToDate, rsPatSubTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                End If
8:              '17 JU09
                vOpDate = vFromDate
                vToDate = DateAdd(DateInterval.Month, 1, vOpDate)
                If vToDate > pTrnDate And vOpDate < pTrnDate Then
                    vToDate = pTrnDate
                End If
                '17 JU09
ErrLine:
            End If

            ' Math.Round on a Decimal uses banker's rounding: 12.345 becomes 12.34, while 12.355
            ' becomes 12.36.
            TrnChgForBaseTypeOnly = System.Math.Round(TrnChgForBaseTypeOnly, 2)
            Exit Function

        Catch ex As Exception
            ' Any failure is rethrown, wrapped with the method name and module name. The Finally
            ' block still releases both helper objects.
            Throw LANVOVEXError(ex, "TrnChgForBaseTypeOnly", gModuleName)
        Finally
            vCalData = Nothing
            objBrGrdChg = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Building the output table in the constructor means rsFinalOutPut is ready even before the
	''' first charge calculation.
	''' </summary>
	Public Sub New()
		MyBase.New()	
		Try
			sCreateFinalRs()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "New", gModuleName)
        End Try
	End Sub
	
	''' <summary>
	''' Stamps EndDate as both the last-applied date and the applied-up-to date on the branch-grade,
	''' account-type and charge record. The branch grade comes from the branch master. If the branch
	''' is not found, brgrade keeps its initial value.
	''' </summary>
	Private Function UpdateChgPaidDates(ByVal pBranchCode As Integer, ByVal pAcType As Short, ByVal pChargeNo As Integer) As Boolean
		Dim bBrGradeChg As bBrGradeAcTypeCharges
        Dim bBranchMaster As bBranchMaster
        Dim dbrgacchg As dBrGradeAcTypeCharges ''13 JU09

        Dim objChgCalc As dChargeCalc
        Dim vstrCmd As String
        Dim brgrade As Object = ""
        Try

            objChgCalc = New dChargeCalc
            bBrGradeChg = New bBrGradeAcTypeCharges

            bBranchMaster = New bBranchMaster ''8 JU09

            If bBranchMaster.GetRecord(pBranchCode) Then
                brgrade = bBranchMaster.BranchGrade
            End If
            ''13 JU09
            If bBrGradeChg.GetRecord(brgrade, pAcType, pChargeNo) Then
                ' These assignments only set properties on the loaded object, in the text format
                ' dd/MMM/yyyy. The table is written only in the PartyEffect branch below.
                bBrGradeChg.LastApplDate = Format(EndDate, "dd/MMM/yyyy")
                bBrGradeChg.AppliedUpToDt = Format(EndDate, "dd/MMM/yyyy")

                If PartyEffect Then
                    dbrgacchg = New dBrGradeAcTypeCharges
                    ' The update is keyed on the branch grade, charge number and account type. The
                    ' same date string goes into both LastAppldate and AppliedUpToDt.
                    vstrCmd = "update brgradeactypecharges " & "set LastAppldate='" & dbrgacchg.GetDateStringForSQL(CDate(EndDate), False) & "'," & "AppliedUpToDt='" & dbrgacchg.GetDateStringForSQL(CDate(EndDate), False) & "'" & " where BranchGrade = " & brgrade & " and ChargesNo = " & pChargeNo & " And AcType= " & pAcType

                    dbrgacchg.ExecCmd(vstrCmd)
                End If
            End If
            ''13 JU09
            UpdateChgPaidDates = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChgPaidDates", gModuleName)
        Finally
            objChgCalc = Nothing
            bBrGradeChg = Nothing
            bBranchMaster = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Builds one fixed-width report line and hands it to listeners through the PrintData event.
	''' Each value is truncated and then padded. All columns are right-aligned except the account
	''' number, which is left-aligned.
	''' </summary>
	Private Function PrintList(ByVal pAcNo As Double, ByVal pAcName As String, ByVal pOpenDate As Object, ByVal pNoofEntries As Integer, ByVal pAvgBal As Decimal, ByVal pFixedChg As Decimal, ByVal pFlatChg As Decimal, ByVal pCharges As Decimal, ByVal pPatternNo As String, ByVal pSubPatNo As String, ByVal pMinBal As Decimal, ByVal pMaxBal As Decimal) As String
		'16 JU09
		'17 JU09
		'20JU09
		Dim vStr As String
		Dim vLenStr As String
		'20JU09
		Try
            ' For a bank nature of 20, zero-charge accounts are left out of the report.
            If GetBankNature() = 20 And pCharges = 0 Then Exit Function
            vStr = ""
            vLenStr = Left(CStr(pAcNo), 14)
            ' The account number is cut to 14 characters, with trailing spaces added. Because it
            ' is cut first, 14 minus its length is never negative.
            vStr = vStr & Left(vLenStr, 14) & Space(14 - Len(vLenStr)) & " "
            '16JU09
            '16JU09
            vLenStr = Left(CStr(mvarBrGrade), 2)
            vStr = vStr & Space(2 - Len(vLenStr)) & Left(vLenStr, 2) & " "

            '20JU09
            vLenStr = Left(pPatternNo, 5)
            vStr = vStr & Space(5 - Len(vLenStr)) & Left(vLenStr, 5) & " "
            vLenStr = Left(pSubPatNo, 5)
            vStr = vStr & Space(5 - Len(vLenStr)) & Left(vLenStr, 5) & " "
            ' For example, an average balance of 1234.5 formats as "1234.50". That is 7
            ' characters, so 8 leading spaces fill the 15-character column.
            vLenStr = Left(pAvgBal.ToString("0.00"), 15)
            vStr = vStr & Space(15 - Len(vLenStr)) & Left(vLenStr, 15) & " "
            vLenStr = Left(CStr(pNoofEntries), 7)
            ' The entry count is cut to 7 characters but padded to a width of 10. This keeps the
            ' column 10 wide.
            vStr = vStr & Space(10 - Len(vLenStr)) & Left(vLenStr, 10) & " "

            vLenStr = Left(Format(pMinBal, "####0.00"), 8)
            ' The minimum balance is cut to 8 characters and padded to a width of 8. This column
            ' is narrower than the charge columns that follow.
            vStr = vStr & Space(8 - Len(vLenStr)) & Left(vLenStr, 10) & " "
            vLenStr = Left(Format(pFlatChg, "####0.00"), 10)
            vStr = vStr & Space(10 - Len(vLenStr)) & Left(vLenStr, 10) & " "
            vLenStr = Left(Format(pFixedChg, "####0.00"), 10)
            vStr = vStr & Space(10 - Len(vLenStr)) & Left(vLenStr, 10) & " "

            vLenStr = Left(Format(pCharges, "#####0.00"), 10)
            vStr = vStr & Space(10 - Len(vLenStr)) & Left(vLenStr, 10) & " "
            '20JU09
            RaiseEvent PrintData(vStr)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintList", gModuleName)
        End Try
	End Function
	
	
	''' <summary>
	''' Raises PrintNewChgType with the charge description so listeners can start a new section. The
	''' Boolean result is never assigned, so it returns False.
	''' </summary>
	Private Function PrintAcTypeTitle(ByVal pChargeDesc As String) As Boolean
		
		Try
			
			RaiseEvent PrintNewChgType(pChargeDesc)
			
			Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintAcTypeTitle", gModuleName)
        End Try
	End Function
	
	''' <summary>
	''' Appends one pending-charge row to rsPendingChg from a calculated row, dr1. dr1 must carry
	''' Acno, FinalApplChg, ChargesNo and PLAcNo.
	''' </summary>
	Private Function AddRecToPendingCharges(ByVal pBranchCode As Integer, ByVal dr1 As DataRow) As Boolean
		
		Try
			Dim dr As DataRow
			With rsPendingChg
				dr = .NewRow
				
				' vlngPendingAuto is the running key. Its current value goes into Auto, and it is
				' incremented before the row is added, so rows added in the same run get
				' consecutive numbers.
				dr("Auto") = vlngPendingAuto
				dr("Acno") = dr1("Acno")
				dr("ChargesDate") = ApplyDate
                ' Amount and PendingAmount both start at the final applied charge, so nothing has
                ' been recovered yet.
                dr("Amount") = dr1("FinalApplChg")
                dr("PendingAmount") = dr1("FinalApplChg")
                dr("ChargesNo") = dr1("ChargesNo")
                ' The charge date and the audit fields come from class properties set for the run,
                ' not from dr1.
                dr("Operator") = Operator1
                dr("Supervisor") = Supervisor
                dr("EntryNode") = NodeID
                dr("PLAcNo") = dr1("PLAcNo")
                dr("BranchCode") = pBranchCode
				vlngPendingAuto = vlngPendingAuto + 1
				
                .Rows.Add(dr)
			End With
			
			AddRecToPendingCharges = True
			Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToPendingCharges", gModuleName)
        End Try
	End Function
	''' <summary>
	''' Returns the sub-pattern's type, looked up through the data layer. It also stores that value
	''' in ApplyAmtType, so later code reading that property sees the same value.
	''' </summary>
	Public Function GetBaseTypeForPatSubPat(ByVal pPatternNo As String, ByVal pSubPatterNo As String) As EnumClass.ChgApplyAmtTypeEnum
		Dim objSubPat As dChargesSubPattern
		
		Try
			
			objSubPat = New dChargesSubPattern
			GetBaseTypeForPatSubPat = objSubPat.GetBaseTypeForPatSubPat(pPatternNo, pSubPatterNo)
			ApplyAmtType = GetBaseTypeForPatSubPat
			Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeForPatSubPat", gModuleName)
        Finally
			'UPGRADE_NOTE: Object objSubPat may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			objSubPat = Nothing
        End Try
	End Function
	
	''' <summary>
	''' Works out one fixed charge, number 158, for a single account as of one date. It narrows
	''' every range in the period calculation down to that account and date.
	''' </summary>
	Public Function FindMinBalCharges(ByVal pAcNo As Double, ByRef pChargesAsOn As Object) As Decimal
		
		Try
            With Me
                ' The account number's digits give the branch and account type. For example,
                ' 12340560000123 gives branch 1234 (digits 1 to 4) and account type 56 (digits 5
                ' to 7).
                .StartAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .EndAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .StartBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .EndBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .StartChargeNo = 158
                .EndChargeNo = 158
                ' The apply, start and end dates are all the as-on date. IsCalForPeriodical is set
                ' to 0, so this runs the non-periodical path.
                .ApplyDate = CDate(pChargesAsOn)
                .Startdate = CDate(pChargesAsOn)
                .EndDate = CDate(pChargesAsOn)
                .IsCalForPeriodical = 0
                ' The result accumulates in mvarChgForAcNo. Resetting it before the call stops a
                ' previous account's amount from leaking into this one.
                mvarChgForAcNo = 0
                ' Appending an empty string turns a missing app setting into an empty string
                ' before the comparison. Only a matching bank short name switches on
                ' DoNotCalcForStaff.
                If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "ZALDEVIA" Then
                    .DoNotCalcForStaff = True
                End If
                Call .fCalculateChargesForPeriod(pAcNo, True, Nothing, Nothing)
                FindMinBalCharges = mvarChgForAcNo
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindMinBalCharges", gModuleName)
        End Try
	End Function
End Class
