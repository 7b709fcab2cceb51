' Computes one charge amount for an account and charge number over a one-month window that starts
' at the transaction date. The charge master decides whether any work is done. The account's
' charge row supplies the pattern and the profit-and-loss account. The pattern's slab table and
' type rule then decide which calculator runs and which amount it is given. Class-level state is
' shared with the rest of bChargeCalc: ErrorStr and the ErrorProcess event report a missing
' account row, IsCalForPeriodical switches periodical handling, and rsFinalOutPut gets one row per
' account when that switch is 1.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChargeCalc
    Inherits BusinessCommon


#Region "Calculate Charge Functions"
    ''' <summary>
    ''' Returns the charge rounded to two places. It returns 0 when the charge is periodical, when
    ''' the account has no charge row, when the charge number is not found, or when the rule maps to
    ''' no calculator. pPLAcno is written only after the account row is found, so the early exits
    ''' leave the caller's value untouched.
    ''' </summary>
    Public Function TrnChgForAmtnBT(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pAmtTypeAmt As Object, ByVal pBTCalcBasis As Object, ByVal pTrnDate As Object, ByRef pPLAcno As Double) As Decimal

        Try
            ' Called on every entry before any lookup, including on calls that go on to return 0
            ' early.
            sCreateFinalRs()
            Dim rsPatSubPatTypeRule As DataTable
            Dim rsPatSubPatSlab As DataTable
            Dim dChargeCalc As New dChargeCalc
            Dim bCharges As New bChargesMaster
            Dim lChgCalBaseType As Int16
            Dim lPatternNo As Object
            Dim lDtFrom, lDtTo As Object
            Dim lApplyAmtType As Int16
            Dim lAvgBal As Decimal
            Dim lBaseType As Int16
            Dim lTranDate As Object
            Dim lTranchgs As Decimal
            Dim lChgCalBaseBasis As EnumClass.ChgCalcBasisEnum
            Dim lApplyType As Int16
            Dim lBaseAmt As Single
            Dim lDt, lDtMaxOfTo As Object
            Dim lDtRow As DataRow
            ' When the charge number is not found, the If body is skipped and the function ends
            ' with its default value 0, without raising ErrorProcess.
            If bCharges.GetRecord(pChargeNo) Then
                ' A charge whose periodical flag is null or "1" yields 0 here; only a non-null
                ' flag other than "1" goes on.
                If (IsDBNull(bCharges.IsPeriodical)) Or bCharges.IsPeriodical = "1" Then
                    Return 0
                End If
                Dim rsAcNoBrGradeAcTypeChg As DataTable

                ' Only the first row of the result is read below; the three trailing zeros are
                ' passed as they stand.
                rsAcNoBrGradeAcTypeChg = dChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
                ErrorStr = ""
                ' A missing table and an empty one are handled alike: ErrorStr, cleared just
                ' above, holds only the Msg0211 text when ErrorProcess is raised, and 0 is
                ' returned.
                If rsAcNoBrGradeAcTypeChg Is Nothing Then
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    RaiseEvent ErrorProcess(ErrorStr)
                    Return 0
                ElseIf rsAcNoBrGradeAcTypeChg.Rows.Count = 0 Then
                    ErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    RaiseEvent ErrorProcess(ErrorStr)
                    Return 0
                Else
                    ' A null PatternNo becomes an empty string, which is still passed on to the
                    ' slab and rule lookups.
                    lPatternNo = IIf(IsDBNull(rsAcNoBrGradeAcTypeChg.Rows(0).Item("PatternNo")), "", rsAcNoBrGradeAcTypeChg.Rows(0).Item("PatternNo"))
                    ' A null PLAcNo is written back to the caller as 0.
                    pPLAcno = IIf(IsDBNull(rsAcNoBrGradeAcTypeChg.Rows(0).Item("PLAcNo")), 0, rsAcNoBrGradeAcTypeChg.Rows(0).Item("PLAcNo"))
                End If
                rsPatSubPatSlab = dChargeCalc.GetPatSubPatSlabs(lPatternNo, pSubPatNo)
                rsPatSubPatTypeRule = dChargeCalc.GetPatSubPatTypeRule(lPatternNo, pSubPatNo, lChgCalBaseBasis, lBaseAmt, lApplyType, lChgCalBaseType)
                ' The rule table must have at least one row; an empty one throws here and leaves
                ' through the Catch.
                lApplyAmtType = CType(rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType"), Int16)
                lBaseType = CType(rsPatSubPatTypeRule.Rows(0).Item("BaseType"), Int16)
                ' The window start and the cap both begin at the same transaction date.
                lDt = CDate(pTrnDate)
                lDtMaxOfTo = CDate(pTrnDate)
                ' With IsCalForPeriodical = 1, a null Frequency or a Frequency of 1 gives 0 and
                ' adds no output row. Both sides of And are always evaluated.
                If (IsDBNull(rsAcNoBrGradeAcTypeChg.Rows(0).Item("Frequency")) OrElse rsAcNoBrGradeAcTypeChg.Rows(0).Item("Frequency") = 1) And IsCalForPeriodical = 1 Then
                    TrnChgForAmtnBT = 0
                Else

                    ' The window is one calendar month. DateAdd keeps the day where it exists, so
                    ' 31 Jan gives 28 or 29 Feb.
                    lDtFrom = CDate(lDt)
                    lDtTo = DateAdd(DateInterval.Month, 1, lDtFrom)

                    ' Only in periodical mode is the account recorded in rsFinalOutPut. The row
                    ' holds the pattern, the sub-pattern, the branch code under brGrade, and the
                    ' raw PLAcNo rather than the 0-defaulted one.
                    If IsCalForPeriodical = 1 Then
                        lDtRow = rsFinalOutPut.NewRow
                        lDtRow("PatternNo") = lPatternNo
                        lDtRow("SubPatternNo") = pSubPatNo
                        lDtRow("brGrade") = pBranchCode
                        lDtRow("ApplAmtType") = rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType")
                        lDtRow("Acno") = pAcNo
                        lDtRow("PLAcNo") = rsAcNoBrGradeAcTypeChg.Rows(0).Item("PLAcNo")
                        rsFinalOutPut.Rows.Add(lDtRow)
                    End If

                    ' Only ApplyAmtType 2, 3 and 4 set lAvgBal; 1, 5, 6 and any other value leave
                    ' it at 0. lAvgBal is read only by the FixedBasedOnAvgBal branch, so
                    ' ApplyAmtType 3 with that base type charges on the minimum balance.
                    If rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 1 Then
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 2 Then 'Average

                        lAvgBal = GetAvgBalance(pAcNo, lDtFrom, lDtTo)

                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 3 Then 'Minimum
                        lAvgBal = GetMinBalance(pAcNo, lDtFrom, lDtTo, 0)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 4 Then 'Limit
                        lAvgBal = GetLimitBal(pAcNo, pBranchCode, lDtFrom, lDtTo)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 5 Or rsPatSubPatTypeRule.Rows(0).Item("ApplyAmtType") = 6 Then
                    End If

                    ' BaseType picks one calculator. The three folio/leaf types make the same call
                    ' and differ only in the BaseType value passed. Types with an empty branch,
                    ' and values not listed, leave lTranchgs at 0.
                    If rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnEntryLeaf Then
                        lTranchgs = FChGForFolioEntryLeaves(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnWithdrawal Then
                        lTranchgs = FChGForFolioEntryLeaves(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnBoth Then
                        lTranchgs = FChGForFolioEntryLeaves(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedOnAmtForCashWithdrawal Then


                        ' FixedOnAmtForCashWithdrawal and FixedOnCashWithdrawal reach the same
                        ' calculator with the same arguments.
                        lTranchgs = FChGForCashWithdrawal(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedForDaysBelowMinimumBalance Then
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnDaysBelowMinimum Then
                        lTranchgs = FChGForDaysBelowMinBal(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnMonthsBelowMinimum Then
                        lTranchgs = FChGForMthsBelowMinBal(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, False, False)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedBasedOnAvgBal Then
                        ' The only branch that charges on lAvgBal instead of pAmtTypeAmt, and it
                        ' passes Nothing as the calculation basis.
                        lTranchgs = FChGForAverageBalance(pAcNo, lAvgBal, rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), Nothing, False)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedOnLimit Then
                        lTranchgs = FChGForLimit(pAcNo, pBranchCode, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis, False)


                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedForUnutilLimit Then
                        lTranchgs = FChGForUnUtilLimit(pAcNo, pBranchCode, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedOnCashDeposit Then
                        lTranchgs = FChGForCashDeposit(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedOnCashWithdrawal Then
                        lTranchgs = FChGForCashWithdrawal(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.SpecialTransactions Then

                    ElseIf rsPatSubPatTypeRule.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FixedOnTrnAmount Then
                        lTranchgs = FChGForTransAmount(pAcNo, CType(pAmtTypeAmt, Decimal), rsPatSubPatSlab, lDtFrom, lDtTo, rsPatSubPatTypeRule.Rows(0).Item("BaseType"), pBTCalcBasis)
                    End If

                    ' The window moves one month on: with pTrnDate 15 Mar it becomes 15 Apr to 15
                    ' May. The cap test needs lDtFrom to be before lDtMaxOfTo, but lDtFrom is now
                    ' a month past it, so lDtTo is not clamped.
                    lTranDate = CDate(lDtTo)
                    lDtFrom = CDate(lDtTo)
                    lDtTo = DateAdd(DateInterval.Month, 1, lDtFrom)
                    If CDate(lDtTo) > CDate(lDtMaxOfTo) AndAlso CDate(lDtFrom) < CDate(lDtMaxOfTo) Then
                        lDtTo = CDate(lDtMaxOfTo)
                    End If
                End If
                ' Math.Round on a Decimal rounds half to even, so 12.345 becomes 12.34 and 12.355
                ' becomes 12.36.
                Return Math.Round(lTranchgs, 2)
            End If
        Catch ex As Exception
            ' Every failure, including a bad date in pTrnDate, leaves through LANVOVEXError and does
            ' not raise ErrorProcess.
            Throw LANVOVEXError(ex, "TrnChgForAmtnBT", gModuleName)
        End Try

    End Function
#End Region

End Class
