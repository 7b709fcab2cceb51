' Works out one charge amount for an account from the amount-type rule of a non-periodical charge.
' TrnChgForAmtTypeOnly loads the charge master, then reads the account's PatternNo and PLAcNo
' through dChargeCalc, and then the slabs and type rule for the pattern and sub-pattern. It builds
' a one-month window from the transaction date and may derive a balance from the rule's
' ApplyAmtType. The rule's BaseType then picks which slab helper computes the amount. Class-level
' state is shared: rsFinalOutPut, set up by calling sCreateFinalRs first, ErrorStr with the
' ErrorProcess event, and LANVOVEXError, which wraps every exception.
Option Strict Off
Option Explicit On

Imports iCBSBusinessComponents.bGeneralLedger
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProcCommon
Imports Solroza.Banking.CBS.COM
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon


    'Final Output Table

#Region "Public Functions"
    ''' <summary>
    ''' Returns the charge rounded to two places, or 0 when the charge record, account detail or
    ''' frequency check stops the calculation; pPLAcno is an output that receives the account's
    ''' PLAcNo, or 0 when that column is null.
    ''' </summary>
    Public Function TrnChgForAmtTypeOnly(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pAmtTypeAmt As Object, ByVal pTrnDate As Object, ByRef pPLAcno As Double) As Decimal

        Dim mCharges As bChargesMaster
        Dim dDBChargeCalc As dChargeCalc
        Dim drFinalOP As DataRow
        Dim IMPStr As String = ""
        Dim pFromDate As Object
        Dim pToDate As Object
        Dim pTempToDate As Object
        ' Stays 0 unless a BaseType branch below assigns it, so unmatched base types give a 0
        ' charge.
        Dim pAmtTypeFinalAmt As Decimal

        Dim pCalcBasis As Enums.EnumClass.ChgCalcBasisEnum
        Dim pApplyAmtType As Short
        Dim pBaseType As Short
        Dim pPerCent As Single
        Dim pDueDay As Short
        Dim pPatternNo As Object
        Dim rsChgSlab As DataTable
        Dim rsAcctype As DataTable
        ' Stays 0 unless ApplyAmtType is average, minimum or limit balance, and only the LIMIT
        ' base type reads it.
        Dim pAppliedAmt As Decimal
        Dim pFrequency As Short
        Dim pHoldPDate As Object
        Dim pTempFromDate As Object
        Dim rsPLAcDetail As DataTable

        Try

            ' Called before anything else so that rsFinalOutPut exists before a row is added to it
            ' further down.
            sCreateFinalRs()
            dDBChargeCalc = New dChargeCalc
            'Retrieve charge for the charge no
            mCharges = New bChargesMaster
            ' If the charge number has no master record, nothing inside runs and the function
            ' returns its default of 0 without raising ErrorProcess.
            If mCharges.GetRecord(CType(pChargeNo, EnumCharges.ChargesEnum)) Then
                ' Proceeds only when IsPeriodical holds a value other than "1"; OrElse stops a
                ' null value from being compared with "1".
                If Not (IsDBNull(mCharges.IsPeriodical) OrElse mCharges.IsPeriodical = "1") Then
                    rsPLAcDetail = dDBChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
                    ' Cleared first so the raised message holds only this call's text.
                    ErrorStr = ""
                    ' A missing table and an empty table are handled the same way: message
                    ' Msg0211, a result of 0, and the ErrorProcess event.
                    If rsPLAcDetail Is Nothing Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                        TrnChgForAmtTypeOnly = 0
                        RaiseEvent ErrorProcess(ErrorStr)
                    Else
                        If rsPLAcDetail.Rows.Count = 0 Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                            TrnChgForAmtTypeOnly = 0
                            RaiseEvent ErrorProcess(ErrorStr)
                        Else
                            pPatternNo = rsPLAcDetail.Rows(0).Item("PatternNo")
                            ' IIf converts a null PLAcNo to 0 before it reaches the Double output
                            ' parameter; Option Strict Off allows the Object-to-Double conversion.
                            pPLAcno = IIf(IsDBNull(rsPLAcDetail.Rows(0).Item("PLAcNo")), 0, rsPLAcDetail.Rows(0).Item("PLAcNo"))

                            ' pSubPatNo arrives as Object and is passed as a string to both
                            ' pattern lookups.
                            rsChgSlab = dDBChargeCalc.GetPatSubPatSlabs(pPatternNo, CStr(pSubPatNo))

                            rsAcctype = dDBChargeCalc.GetPatSubPatTypeRule(pPatternNo, CStr(pSubPatNo), pCalcBasis, pPerCent, pDueDay, pFrequency)
                            ' Rows(0) fails on an empty rule table. That exception is caught below
                            ' and rethrown through LANVOVEXError.
                            pApplyAmtType = CShort(rsAcctype.Rows(0).Item("ApplyAmtType"))
                            ' Only the first rule row is used, both here and in the branches
                            ' below.
                            pBaseType = CShort(rsAcctype.Rows(0).Item("BaseType"))
                            pToDate = CDate(pTrnDate)
                            ' Both bounds start at the transaction date, which becomes the start
                            ' of the calculation window.
                            pFromDate = CDate(pTrnDate)

                            ' OrElse keeps a null Frequency from being compared with 1. Example:
                            ' with IsCalForPeriodical = 1, a null Frequency or a Frequency of 1
                            ' gives 0, while a Frequency of 3 goes on to the calculation.
                            If (IsDBNull(rsPLAcDetail.Rows(0).Item("Frequency")) OrElse rsPLAcDetail.Rows(0).Item("Frequency") = 1) And IsCalForPeriodical = 1 Then
                                TrnChgForAmtTypeOnly = 0
                            Else
                                pTempFromDate = CDate(pToDate)
                                ' Example: a transaction on 15 Jan gives a window from 15 Jan to
                                ' 15 Feb; on 31 Jan, DateAdd moves the end to the last day of
                                ' February.
                                pTempToDate = DateAdd(DateInterval.Month, 1, CDate(pTempFromDate))

                                If IsCalForPeriodical = 1 Then

                                    ' In periodical mode, one row describing this account's
                                    ' pattern, sub-pattern, branch code, apply type and raw PLAcNo
                                    ' (which may be null here) is added to rsFinalOutPut.
                                    drFinalOP = rsFinalOutPut.NewRow()
                                    drFinalOP("PatternNo") = pPatternNo
                                    drFinalOP("SubPatternNo") = pSubPatNo
                                    drFinalOP("brGrade") = pBranchCode
                                    drFinalOP("ApplAmtType") = rsAcctype.Rows(0).Item("ApplyAmtType")
                                    drFinalOP("Acno") = pAcNo
                                    drFinalOP("PLAcNo") = rsPLAcDetail.Rows(0).Item("PLAcNo")
                                    rsFinalOutPut.Rows.Add(drFinalOP)

                                End If


                                'ApplyAmount is Amount
                                'Now check ApplyAmtType
                                If rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.FullAmount Then

                                    'ApplyAmount is Average balance
                                ElseIf rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.AverageBalance Then

                                    ' Average balance of the account over the one-month window.
                                    pAppliedAmt = GetAvgBalance(pAcNo, pTempFromDate, pTempToDate)

                                    'ApplyAmount is Minimum Balance
                                ElseIf rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.MinimumBalance Then

                                    ' Minimum balance over the same window, with 0 as the last
                                    ' argument.
                                    pAppliedAmt = GetMinBalance(pAcNo, pTempFromDate, pTempToDate, 0)

                                    'ApplyAmount is Limit Balance
                                ElseIf rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.LimitBalance Then

                                    ' Limit balance also needs the branch code, unlike the other
                                    ' balance lookups.
                                    pAppliedAmt = GetLimitBal(pAcNo, pBranchCode, pTempFromDate, pTempToDate)

                                    'ApplyAmount is Debit Money Utilised or Control money dues
                                ElseIf rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.DebitMoneyUtilised Or rsAcctype.Rows(0).Item("ApplyAmtType") = EnumClass.ChgApplyAmtTypeEnum.ControlMoneyDues Then

                                End If

                                ' BaseType chooses the helper. Every branch except LIMIT passes
                                ' the caller's pAmtTypeAmt with the slabs and the window, and the
                                ' AVERAGEBALANCE and LIMITBALANCE branches assign nothing.
                                If rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AMTTYPE Then
                                    ' AMTTYPE, FOLIOENTRIES and NOTEMARGINAMT make identical
                                    ' calls; the helper receives the base type as an argument to
                                    ' tell them apart.
                                    pAmtTypeFinalAmt = FChGForFolioEntryLeaves(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, pChargeNo, False, False)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FOLIOENTRIES Then

                                    pAmtTypeFinalAmt = FChGForFolioEntryLeaves(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, pChargeNo, False, False)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.NOTEMARGINAMT Then
                                    pAmtTypeFinalAmt = FChGForFolioEntryLeaves(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, pChargeNo, False, False)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.MONEYWITHWITHDRAWAL Then
                                    ' MONEYWITHWITHDRAWAL and OVERDRAFTLIMIT both go through
                                    ' FChGForCashWithdrawal with the same arguments.
                                    pAmtTypeFinalAmt = FChGForCashWithdrawal(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AVERAGEBALANCE Then

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.DAYSBELOWMINIMUMBALANCE Then

                                    pAmtTypeFinalAmt = FChGForDaysBelowMinBal(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.MONTHSBELOWMINIMUMBALANCE Then

                                    ' Takes extra flags and counters, all passed here as False or
                                    ' 0.
                                    pAmtTypeFinalAmt = FChGForMthsBelowMinBal(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, _
                                                False, False, 0, 0, 0)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.LIMIT Then

                                    ' The only branch fed the derived pAppliedAmt, so it gives a
                                    ' result based on 0 unless ApplyAmtType produced a balance
                                    ' above.
                                    pAmtTypeFinalAmt = FChGForAverageBalance(pAcNo, pAppliedAmt, rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, False)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.UNUTILISELIMIT Then

                                    ' Branch code is passed on because limit lookups are made per
                                    ' branch.
                                    pAmtTypeFinalAmt = FChGForLimit(pAcNo, pBranchCode, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing, False)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.MONEYDEPOSIT Then

                                    pAmtTypeFinalAmt = FChGForUnUtilLimit(pAcNo, pBranchCode, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CASHWITHDRAWAL Then

                                    pAmtTypeFinalAmt = FChGForCashDeposit(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.OVERDRAFTLIMIT Then

                                    pAmtTypeFinalAmt = FChGForCashWithdrawal(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.LIMITBALANCE Then

                                ElseIf rsAcctype.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.TRANSAMOUNT Then

                                    pAmtTypeFinalAmt = FChGForTransAmount(pAcNo, CDec(pAmtTypeAmt), rsChgSlab, pTempFromDate, pTempToDate, CShort(rsAcctype.Rows(0).Item("BaseType")), Nothing)

                                End If

                                ' The window moves forward one month. Example: for a 15 Jan
                                ' transaction it becomes 15 Feb to 15 Mar.
                                pHoldPDate = CDate(pTempToDate)
                                pTempFromDate = CDate(pTempToDate)
                                pTempToDate = DateAdd(DateInterval.Month, 1, CDate(pTempFromDate))
                                'This is done for when Ct code = 1 to avoid execution of loop
                                If CDate(pTempToDate) > CDate(pFromDate) AndAlso CDate(pTempFromDate) < CDate(pFromDate) Then
                                    ' The end is cut back to pFromDate only when the window starts
                                    ' before that date and ends after it.
                                    pTempToDate = CDate(pFromDate)
                                End If
                            End If
                            ' Runs after the frequency check too, where pAmtTypeFinalAmt is still
                            ' 0. Decimal rounding is to even, so 12.345 becomes 12.34 and 12.355
                            ' becomes 12.36.
                            TrnChgForAmtTypeOnly = System.Math.Round(pAmtTypeFinalAmt, 2)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Every failure, including a missing first rule row, is rethrown wrapped with the
            ' method name and gModuleName.
            Throw LANVOVEXError(ex, "TrnChgForAmtTypeOnly", gModuleName)
        Finally
            ' Drops both object references whether the method returns or throws.
            dDBChargeCalc = Nothing
            mCharges = Nothing
        End Try

    End Function


#End Region


End Class
