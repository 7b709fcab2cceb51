' Works out which profit-and-loss account a charge posts to, and the commission on daily deposit
' amounts, for the charge calculation class. GetPlAcNoForChg takes the branch and account type
' from the account number, looks up the branch grade, and passes these to the data layer.
' GetRunTimeCommForDailyDep reads the pattern rule and its slabs, finds the slab for the amount,
' and sets the returned account number through GetPlAcNoForChg. It then adds up a charge across
' the slab rows. GetReverseCommOnDailyDeposit applies the same unit, percentage, fixed and limit
' rules to a single slab row for a premature amount. Each method rethrows its errors through
' LANVOVEXError with its own name.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon

Partial Public Class bChargeCalc
	Inherits BusinessCommon


	''' <summary>
	''' Returns 0 when the branch is not in the branch master. Otherwise it returns whatever the
	''' data layer gives for the charge, account type, branch grade and currency.
	''' </summary>
	Public Function GetPlAcNoForChg(ByVal pChargeNo As EnumCharges.ChargesEnum, ByVal pAcNo As Double, Optional ByVal pBranchCode As Integer = 0) As Double
		Dim lBrMaster As bBranchMaster
		Dim objChg As dChargeCalc
		Dim lCurrency As String = ""

		Try
			lBrMaster = New bBranchMaster
			objChg = New dChargeCalc

			Dim lAcType As Short
			Dim lBrCode As Integer

			' With no account number, the caller's branch code is used, the account type is 0 and
			' the currency stays empty.
			If pAcNo = 0 Then
				lBrCode = pBranchCode
				lAcType = 0
			Else
				'Confirm the Branch Allowed for A/c. Opening
				lBrCode = Left(pAcNo, 4)
				' The account number is read as text: digits 1–4 give the branch and digits 5–7
				' the account type. So 1234005000123 gives branch 1234 and type 5.
				lAcType = Mid(pAcNo, 5, 3)
				lCurrency = gAcCurrency(pAcNo)
			End If

			Dim lBrGrade As Short

			If lBrMaster.GetRecord(lBrCode) = True Then
				lBrGrade = lBrMaster.BranchGrade
			Else
				Return 0
			End If

			Return objChg.GetPlAcNoForChg(pChargeNo, lAcType, lBrGrade, lCurrency)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetPlAcNoForChg", gModuleName)
		Finally
			lBrMaster = Nothing
			objChg = Nothing
		End Try
	End Function

	''' <summary>
	''' Only the first slab row of the pattern and sub-pattern is used. A missing or empty slab
	''' table gives 0.
	''' </summary>
	Public Function GetReverseCommOnDailyDeposit(ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pCurPreMatureAmt As Decimal) As Decimal
		Dim lDTSlab As DataTable
		Dim lTotCommAmt As Decimal
		Dim lNoOfUnit As Object
		Dim lResIntCalcHead As Short
		Dim lTotalCommAmt As Decimal
		Dim objChg As dChargesSubPatternSlab
		Dim lMinSlabForPreMat As Long

		Try
			objChg = New dChargesSubPatternSlab

			lMinSlabForPreMat = objChg.GetMinSlabForDailyDepPreMat(pPatternNo, pSubPatternNo)

			lDTSlab = objChg.GetRecord(pPatternNo, pSubPatternNo)
			If lDTSlab Is Nothing Then
				GetReverseCommOnDailyDeposit = 0
				Exit Function
			End If
			If lDTSlab.Rows.Count = 0 Then
				GetReverseCommOnDailyDeposit = 0
				Exit Function
			End If

			lResIntCalcHead += 1

			Dim lDepPreMatAmt As Integer
			' Convert.ToInt32 rounds the amount to a whole number, sending halves to the even
			' value, before any units are counted.
			lDepPreMatAmt = Convert.ToInt32(pCurPreMatureAmt)
			If lDTSlab.Rows(0).Item("BlockNo") > 0 Then
				' Units are blocks less free units, and the division is not truncated. So 1000
				' with BlockNo 100 and Free 2 gives 10 − 2 = 8 units, and 1050 would give 10.5
				' before Free.
				lNoOfUnit = lDepPreMatAmt / lDTSlab.Rows(0).Item("BlockNo")
				lNoOfUnit = lNoOfUnit - IIf(IsDBNull(lDTSlab.Rows(0).Item("Free")) = True, 0, lDTSlab.Rows(0).Item("Free"))
			Else
				' Without a block size, every unit of the amount counts, less the free units.
				lNoOfUnit = lDepPreMatAmt
				lNoOfUnit = lNoOfUnit - IIf(IsDBNull(lDTSlab.Rows(0).Item("Free")) = True, 0, lDTSlab.Rows(0).Item("Free"))
			End If

			' A per-unit charge is taken on the whole amount, ignoring blocks and free units. A
			' percentage or block charge below then replaces this amount.
			If lDTSlab.Rows(0).Item("PerUnitCharge") > 0 Then
				lTotCommAmt = lDepPreMatAmt * IIf(IsDBNull(lDTSlab.Rows(0).Item("PerUnitCharge")) = True, 0, lDTSlab.Rows(0).Item("PerUnitCharge"))
			End If

			' When units are zero or fewer, only the per-unit charge (if any) is kept, with no
			' Fixed amount and no limits.
			If lNoOfUnit > 0 Then
				' With no positive percentage, the block charge applies only when BlockNo is
				' positive; otherwise the per-unit amount above stays.
				If IsDBNull(lDTSlab.Rows(0).Item("Percentage")) = True OrElse lDTSlab.Rows(0).Item("Percentage") <= 0 Then
					If lDTSlab.Rows(0).Item("BlockNo") > 0 Then
						lTotCommAmt = lNoOfUnit * IIf(IsDBNull(lDTSlab.Rows(0).Item("BlockCharge")) = True, 0, lDTSlab.Rows(0).Item("BlockCharge"))
					End If
				Else
					lTotCommAmt = lNoOfUnit * lDTSlab.Rows(0).Item("Percentage") / 100
				End If

				' Example: 8 units at BlockCharge 5 give 40, and Fixed 10 makes 50, which stands
				' between Minimum 20 and Maximum 100. A Minimum or Maximum of 0 or less turns that
				' limit off.
				lTotCommAmt += lDTSlab.Rows(0).Item("Fixed")
				If lTotCommAmt < lDTSlab.Rows(0).Item("Minimum") Then
					If lDTSlab.Rows(0).Item("Minimum") > 0 Then
						lTotCommAmt = lDTSlab.Rows(0).Item("Minimum")
					End If
				ElseIf lTotCommAmt > lDTSlab.Rows(0).Item("Maximum") Then
					If lDTSlab.Rows(0).Item("Maximum") > 0 Then
						lTotCommAmt = lDTSlab.Rows(0).Item("Maximum")
					End If
				End If

			End If

			lTotalCommAmt += lTotCommAmt

			GetReverseCommOnDailyDeposit = lTotalCommAmt

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetReverseCommOnDailyDeposit", gModuleName)

		Finally
			objChg = Nothing
		End Try
	End Function

	''' <summary>
	''' Returns 0 for an exempt rule, a missing rule (ErrorStr gets Msg0209) or missing slabs
	''' (Msg0210). pRetPLAcno is set only once the slab lookup has passed.
	''' </summary>
	Public Function GetRunTimeCommForDailyDep(ByVal pAcNo As Double, ByVal pChargesNo As Integer, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByRef pRetPLAcno As Double, Optional ByRef pSlabValue As Object = Nothing, Optional ByRef pBlockValue As Object = Nothing, Optional ByRef pBranchCode As Integer = 0) As Decimal
		Dim PTDTable As DataTable
		Dim PSDTable As DataTable
		Dim ACTCHTable As DataTable
		Dim lSlabType As EnumClass.ChgCalcBasisEnum
		Dim lSlabValue As Double
		Dim lMinSlabValue As Decimal
		Dim lBrGrade As Short
		Dim lAcTypeNo As Short
		Dim lPatternNo As Object
		Dim lSubPatternNo As Object
		Dim lCommSetAmtInCrRev As Boolean
		Dim lNoOfUnit As Object
		Dim lTotalCommAmt As Decimal
		Dim lTotCommAmt As Decimal
		Dim lAcEstDate As Object
		Dim lRate As Single
		Dim lBlockValue As Integer
		Dim Row_Renamed As DataRow
		Dim objChg As dChargeCalc

		Try
			lPatternNo = pPatternNo
			lSubPatternNo = pSubPatternNo
			' The current working date is the date fFindSlabOnAmt uses to pick the slab.
			lAcEstDate = FetchWorkingDate(0)
			Dim lStartDate As Object = lAcEstDate
			lSlabValue = pSlabValue
			lTotalCommAmt = 0
			objChg = New dChargeCalc


			PTDTable = objChg.GetPatSubPatTypeRule(lPatternNo, lSubPatternNo, lSlabType, lRate, lAcTypeNo, lBrGrade)
			' Only an Exempted value of 1 in the first rule row stops here. A missing rule falls
			' through to the error checks below.
			If PTDTable Is Nothing Then
			ElseIf PTDTable.Rows.Count = 0 Then
			ElseIf IsDBNull(PTDTable.Rows(0).Item("Exempted")) = False AndAlso PTDTable.Rows(0).Item("Exempted") = 1 Then
				GetRunTimeCommForDailyDep = 0
				Exit Function
			End If

			PSDTable = objChg.GetPatSubPatSlabs(lPatternNo, pSubPatternNo)
			ACTCHTable = objChg.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, pBranchCode, 0, 0)


			If PTDTable Is Nothing Then
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0209")
				GetRunTimeCommForDailyDep = 0
				Exit Function
			ElseIf PTDTable.Rows.Count = 0 Then
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0209")
				GetRunTimeCommForDailyDep = 0
				Exit Function
			ElseIf PSDTable Is Nothing Then
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0210")
				GetRunTimeCommForDailyDep = 0
				Exit Function
			ElseIf PSDTable.Rows.Count = 0 Then
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0210")
				GetRunTimeCommForDailyDep = 0
				Exit Function
			End If

			Dim lSlabNo As Short

			' ApplyAmtType 1 or 5 skips the slab lookup below. Type 6, type 7 and any other value
			' search the slabs for pSlabValue when one is given.
			If PTDTable.Rows(0).Item("ApplyAmtType") = 1 Then 'Credit Balance Before Transaction
				lCommSetAmtInCrRev = True
			ElseIf PTDTable.Rows(0).Item("ApplyAmtType") = 5 Then
				lCommSetAmtInCrRev = True
			ElseIf PTDTable.Rows(0).Item("ApplyAmtType") = 6 Then
				lCommSetAmtInCrRev = False
			ElseIf PTDTable.Rows(0).Item("ApplyAmtType") = 7 Then
				lCommSetAmtInCrRev = False
				Dim lIsSingleSlab As Boolean
				lIsSingleSlab = False
				' For type 7 the slab is looked up even without pSlabValue. A result of -1 skips
				' the slab charge below, so the total stays 0.
				lSlabNo = fFindSlabOnAmt(pSlabValue, lStartDate, PSDTable, True)
				lMinSlabValue = 6
			Else
				lCommSetAmtInCrRev = False
			End If

			If lCommSetAmtInCrRev = False Then
				If IsNothing(pSlabValue) = False Then
					lSlabNo = fFindSlabOnAmt(pSlabValue, lStartDate, PSDTable, True)
					' When no slab fits the amount, the method ends with the default 0 before the
					' P&L account is set.
					If lSlabNo = -1 Then
						Exit Function
					End If
				End If
			End If

			pRetPLAcno = GetPlAcNoForChg(CType(pChargesNo, EnumCharges.ChargesEnum), pAcNo, pBranchCode)
			If lCommSetAmtInCrRev = False Then
				If IsNothing(pSlabValue) = False Then
					lBlockValue = pBlockValue
				End If
			End If

			' lSlabNo stays 0 when no lookup ran, so the charge is still worked out in that case.
			If lSlabNo <> -1 Then

				' A positive Flat on the first slab row replaces the slab-by-slab total.
				If IsDBNull(PSDTable.Rows(0).Item("Flat")) = False AndAlso PSDTable.Rows(0).Item("Flat") > 0 Then
					lTotalCommAmt = PSDTable.Rows(0).Item("Flat")
				Else

					Dim lRowNo As Short
					For Each Row_Renamed In PSDTable.Rows
						lRowNo = lRowNo + 1
						lTotCommAmt = 0

						' Each row charges only the part of the slab value inside its own range.
						' For 2500 against slabs 1–1000 and 1001–5000, the first row gets 1000 and
						' the second gets 2500 − 1001 + 1 = 1500. Rows starting above the value
						' get 0.
						If lSlabValue > Row_Renamed.Item("SlabTo") Then
							lBlockValue = Row_Renamed.Item("SlabTo") - Row_Renamed.Item("SlabFrom") + 1
						Else
							lBlockValue = lSlabValue - Row_Renamed.Item("SlabFrom") + 1
						End If
						If lBlockValue < 0 Then
							lBlockValue = 0
						End If

						' Units, the per-unit, percentage or block charge, Fixed and the limits
						' follow the same rules as in GetReverseCommOnDailyDeposit, but per row.
						If Row_Renamed.Item("BlockNo") > 0 Then
							lNoOfUnit = lBlockValue / Row_Renamed.Item("BlockNo")
							lNoOfUnit = lNoOfUnit - IIf(IsDBNull(Row_Renamed.Item("Free")) = True, 0, Row_Renamed.Item("Free"))
						Else
							lNoOfUnit = lBlockValue
							lNoOfUnit = lNoOfUnit - IIf(IsDBNull(Row_Renamed.Item("Free")) = True, 0, Row_Renamed.Item("Free"))
						End If

						If Row_Renamed.Item("PerUnitCharge") > 0 Then
							lTotCommAmt = lBlockValue * IIf(IsDBNull(Row_Renamed.Item("PerUnitCharge")) = True, 0, Row_Renamed.Item("PerUnitCharge"))
						End If

						If lNoOfUnit > 0 Then
							If IsDBNull(Row_Renamed.Item("Percentage")) = True OrElse Row_Renamed.Item("Percentage") <= 0 Then
								If Row_Renamed.Item("BlockNo") > 0 Then
									lTotCommAmt = lNoOfUnit * IIf(IsDBNull(Row_Renamed.Item("BlockCharge")) = True, 0, Row_Renamed.Item("BlockCharge"))
								End If
							Else
								lTotCommAmt = lNoOfUnit * Row_Renamed.Item("Percentage") / 100
							End If

							lTotCommAmt += Row_Renamed.Item("Fixed")
							If lTotCommAmt < Row_Renamed.Item("Minimum") Then
								If Row_Renamed.Item("Minimum") > 0 Then
									lTotCommAmt = Row_Renamed.Item("Minimum")
								End If
							ElseIf lTotCommAmt > Row_Renamed.Item("Maximum") Then
								If Row_Renamed.Item("Maximum") > 0 Then
									lTotCommAmt = Row_Renamed.Item("Maximum")
								End If
							End If

						End If

						' Each row's charge is limited by its own Minimum and Maximum before it is
						' added; no limit applies to the sum.
						lTotalCommAmt += lTotCommAmt
					Next
				End If
			End If

			' The summed charge is passed to RoundOff with a 0.05 step.
			GetRunTimeCommForDailyDep = RoundOff(lTotalCommAmt, 0.05D)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRunTimeCommForDailyDep", gModuleName)

		Finally
			objChg = Nothing
			PTDTable = Nothing
			PSDTable = Nothing
			ACTCHTable = Nothing
		End Try
	End Function

End Class
