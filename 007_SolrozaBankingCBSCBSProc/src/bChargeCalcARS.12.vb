' Computes a non-periodical transaction charge for one account and charge number. Each method
' loads the charge through bChargesMaster, the account's pattern and PLAcNo, and the pattern's
' slabs and type rule, then prices a one-month window that starts on the transaction date.
' TrnChgForFlat prices the slabs with FChGForFlat and then asks GetServiceTaxApplicable for the
' tax on the rounded charge. TrnChgForAmtnBT picks a base amount by the rule's ApplyAmtType and
' dispatches on its BaseType to a specialised pricing routine. Both call sCreateFinalRs first and,
' when the shared IsCalForPeriodical flag is 1, append one account row to rsFinalOutPut;
' exceptions are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    '   ---------------------------------
    '   ---------------------------------


    '   *********************************************************************************
    '   Procedure Name  : TrnChgForFlat
    '   Parameters      : pChargeNo, pAcno, pTrnDate
    '   Purpose         : Calculate Transaction Charges for Flat Charges & Initialize
    '   *********************************************************************************
    Public Function TrnChgForFlat(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pTrnDate As Object, ByRef pPLAcno As Double, Optional ByRef pOutServiceTax As Decimal = 0, Optional ByRef pOutServiceTaxInfo As String = "", Optional ByRef pOutServiceTaxVouchInfo As String = "") As Decimal


        Dim CalFlatCharge As Decimal
        Dim hFList As bChargesMaster
        Dim hCBSData As Solroza.Banking.CBS.CBSData.dChargeCalc
        Dim rsABMTS As DataTable, rsE As DataTable, rsA As DataTable
        Dim strSubPat As String
        Dim PatNo As Object
        Dim TBaseType As Short
        Dim lRuleNo As Short
        Dim pApplAmtType As Object
        Dim TCalcBasis As Enums.EnumClass.ChgCalcBasisEnum
        Dim TApplicableFrom As Object
        Dim TApplicableTill As Object
        Dim TRate As Single
        Dim prevToDate As Object, prevFromDate As Object
        Dim drFinOut As DataRow
        Dim ApplyAmtType As Short, BaseType As Short
        Dim trnDate As Object
        Dim TrnCheck As Object
        Dim FromDate As Object
        Dim CurrMonEndDay As Object
        Dim Frequency As Object
        ' CalcFlatCharge receives the raw amount from the pricing routine, while CalFlatCharge
        ' holds the rounded value that is returned.
        Dim CalcFlatCharge As Decimal

        '   Error Handling
        Try

            ' Runs before any row can be added to rsFinalOutPut further down.
            sCreateFinalRs()

            hCBSData = New Solroza.Banking.CBS.CBSData.dChargeCalc
            hFList = New bChargesMaster

            ' An unknown charge number leaves the function with its default return value of 0,
            ' without raising ErrorProcess.
            If hFList.GetRecord(pChargeNo) = False Then Exit Function

            ' Periodical charges, or charges whose flag is DBNull, are not priced here and also
            ' return 0.
            If IsDBNull(hFList.IsPeriodical) Or hFList.IsPeriodical = "1" Then Exit Function


            '   Get Account's BrGradeAcType for a charge

            rsA = hCBSData.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
            ' ErrorStr is cleared first so the message raised below holds only this call's error.
            ErrorStr = ""
            ' A missing or empty account result raises ErrorProcess with Msg0211 and returns 0, so
            ' callers cannot tell it from a zero charge except through the event.
            If rsA Is Nothing Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                CalFlatCharge = 0
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            End If
            If rsA.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                CalFlatCharge = 0
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            End If


            ' A DBNull pattern becomes an empty string, which is still passed on to the slab and
            ' rule lookups.
            PatNo = IIf(IsDBNull(rsA.Rows(0).Item("PatternNo")), "", rsA.Rows(0).Item("PatternNo"))
            ' pPLAcno is written back to the caller before any pricing, so it is set even if a
            ' later step throws.
            pPLAcno = IIf(IsDBNull(rsA.Rows(0).Item("PLAcNo")), 0, rsA.Rows(0).Item("PLAcNo"))

            '   Get PatNo & PatSubPat's slabs
            rsABMTS = hCBSData.GetPatSubPatSlabs(PatNo, pSubPatNo)

            '   For Given SubPat Get Pat-Subpat-type and type-rules for the location
            strSubPat = pSubPatNo
            ' The rule lookup receives TCalcBasis, TRate, lRuleNo and TBaseType as extra arguments
            ' next to the returned rule table.
            rsE = hCBSData.GetPatSubPatTypeRule(PatNo, strSubPat, TCalcBasis, TRate, lRuleNo, TBaseType)

            '   Check Slabs for Pat & Sunpat and Get the ApplyAmtt ype 
            If rsABMTS.Rows.Count <> 0 AndAlso rsE.Rows.Count <> 0 Then
                ' ApplyAmtType is read only when both the slab table and the rule table have rows;
                ' otherwise it stays 0.
                ApplyAmtType = rsE.Rows(0).Item("ApplyAmtType")
            Else
                ApplyAmtType = 0
            End If

            '   Get Base Type
            If rsE.Rows.Count <> 0 Then
                BaseType = IIf(IsDBNull(rsE.Rows(0).Item("BaseType")), 0, rsE.Rows(0).Item("BaseType"))
            Else
                BaseType = 0
            End If

            ' Both copies come from the same pTrnDate; a value that CDate cannot convert throws
            ' and is wrapped by the Catch.
            trnDate = CDate(pTrnDate)
            TrnCheck = CDate(pTrnDate)

            ' A periodical run (IsCalForPeriodical = 1) skips accounts whose Frequency is 1 or
            ' DBNull, giving a charge of 0. Because the operator is And, both sides are evaluated.
            If (IsDBNull(rsA.Rows(0).Item("Frequency")) OrElse rsA.Rows(0).Item("Frequency") = 1) And IsCalForPeriodical = 1 Then
                CalFlatCharge = 0
            Else
                prevFromDate = CDate(trnDate)
                ' The window runs one calendar month from the transaction date; DateAdd clamps
                ' month ends, so 31 Jan gives 28 or 29 Feb.
                prevToDate = DateAdd(DateInterval.Month, 1, CDate(prevFromDate))

                '   Only In case of Periodical Charges for Dates of Old Periods
                If IsCalForPeriodical = 1 Then
                    ' In a periodical run, one summary row per priced account is appended with
                    ' pattern, subpattern, branch code stored as brGrade, apply-amount type,
                    ' account and PLAcNo.
                    With rsFinalOutPut
                        drFinOut = .NewRow
                        drFinOut.Item("PatternNo") = PatNo
                        drFinOut.Item("SubPatternNo") = pSubPatNo
                        drFinOut.Item("brGrade") = pBranchCode
                        If rsE.Rows.Count <> 0 Then
                            drFinOut.Item("ApplAmtType") = rsE.Rows(0).Item("ApplyAmtType")
                        Else
                            drFinOut.Item("ApplAmtType") = 0
                        End If
                        drFinOut.Item("Acno") = pAcNo
                        drFinOut.Item("PLAcNo") = rsA.Rows(0).Item("PLAcNo")
                        .Rows.Add(drFinOut)
                    End With
                End If

                ' The flat charge is priced from the account's slab table over the one-month
                ' window.
                CalcFlatCharge = FChGForFlat(pAcNo, rsABMTS, prevFromDate, prevToDate)
                FromDate = CDate(prevToDate)
                ' The window is moved forward one month, starting where the previous one ended.
                prevFromDate = CDate(prevToDate)
                prevToDate = DateAdd(DateInterval.Month, 1, CDate(prevFromDate))

                '   Count on last day, if current Trn Date is last day of the month.

                If CDate(prevToDate) > CDate(TrnCheck) Then
                    ' The end is pulled back to the transaction date only when the window
                    ' straddles it, e.g. window 1 Mar to 1 Apr with a 20 Mar transaction ends on
                    ' 20 Mar.
                    If CDate(prevFromDate) < CDate(TrnCheck) Then
                        prevToDate = CDate(TrnCheck)
                    End If
                End If

            End If

            ' Decimal Math.Round uses banker's rounding, so 2.345 becomes 2.34 and 2.355 becomes
            ' 2.36.
            CalFlatCharge = Math.Round(CalcFlatCharge, 2)

            ' Tax is computed on the rounded charge, not the raw one. The caller's ByRef info
            ' strings are handed on with it, and the result goes back through pOutServiceTax.
            pOutServiceTax = GetServiceTaxApplicable(pChargeNo, pPLAcno, PatNo, strSubPat, pTrnDate, CalFlatCharge, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, False, 0, 0)

        Catch ex As Exception
            ' Every exception is rethrown wrapped with the method name and gModuleName, so callers
            ' never receive a partial charge.
            Throw LANVOVEXError(ex, "TrnChgForFlat", gModuleName)
        End Try

        ' This is reached only on the normal path; the early exits above return the function's
        ' default of 0.
        Return CalFlatCharge

    End Function

    '   *********************************************************************************
    '   Procedure Name : TrnChgForAmtnBT
    '   Parameters      : pChargeNo, pAcno, pTrnDate
    '   Purpose         : Calculate Transaction Charges for All Charges & Initialize
    '   *********************************************************************************
    Public Function TrnChgForAmtnBT(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pAmtTypeAmt As Object, ByVal pBTCalcBasis As Object, ByVal pTrnDate As Object, ByRef pPLAcno As Double) As Decimal

        ' CalFlatCharge is the rounded result returned; CalcFlatCharge takes the value from
        ' whichever base-type routine runs.
        Dim CalFlatCharge As Decimal
        Dim hFList As bChargesMaster
        Dim hCBSData As Solroza.Banking.CBS.CBSData.dChargeCalc
        Dim rsABMTS As DataTable, rsE As DataTable, rsA As DataTable
        Dim strSubPat As String
        Dim PatNo As Object
        Dim TBaseType As Short
        Dim lRuleNo As Short
        Dim pApplAmtType As Decimal
        Dim TCalcBasis As Enums.EnumClass.ChgCalcBasisEnum
        Dim TApplicableFrom As Object
        Dim TApplicableTill As Object
        Dim TRate As Single
        Dim prevToDate As Object, prevFromDate As Object
        Dim drFinOut As DataRow
        Dim ApplyAmtType As Short, BaseType As Short
        Dim trnDate As Object
        Dim TrnCheck As Object
        Dim FromDate As Object
        Dim CurrMonEndDay As Object
        Dim Frequency As Object
        Dim CalcFlatCharge As Decimal

        '   Error Handling
        Try

            sCreateFinalRs()

            hCBSData = New Solroza.Banking.CBS.CBSData.dChargeCalc
            hFList = New bChargesMaster

            ' The same guards as TrnChgForFlat apply: unknown or periodical charges return 0
            ' without raising an event.
            If hFList.GetRecord(pChargeNo) = False Then Exit Function


            If IsDBNull(hFList.IsPeriodical) Or hFList.IsPeriodical = "1" Then
                Exit Function
            End If

            '   Get Account's BrGradeAcType for a charge
            rsA = hCBSData.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
            ErrorStr = ""
            If rsA Is Nothing Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                CalFlatCharge = 0
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            End If
            If rsA.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0211")
                CalFlatCharge = 0
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            End If

            ' PatNo and pPLAcno are resolved the same way as in TrnChgForFlat, defaulting to an
            ' empty string and 0 on DBNull.
            PatNo = IIf(IsDBNull(rsA.Rows(0).Item("PatternNo")), "", rsA.Rows(0).Item("PatternNo"))
            pPLAcno = IIf(IsDBNull(rsA.Rows(0).Item("PLAcNo")), 0, rsA.Rows(0).Item("PLAcNo"))

            '   Get PatNo & PatSubPat's slabs
            rsABMTS = hCBSData.GetPatSubPatSlabs(PatNo, pSubPatNo)

            '   For Given SubPat Get Pat-Subpat-type and type-rules for the location
            strSubPat = pSubPatNo
            ' Unlike TrnChgForFlat, the next reads of Rows(0) have no row-count guard. An empty
            ' rule table throws there, and the Catch wraps that exception.
            rsE = hCBSData.GetPatSubPatTypeRule(PatNo, strSubPat, TCalcBasis, TRate, lRuleNo, TBaseType)

            '   Check Slabs for Pat & Sunpat and Get the ApplyAmtType 
            ApplyAmtType = rsE.Rows(0).Item("ApplyAmtType")

            '   Get Base Type
            BaseType = rsE.Rows(0).Item("BaseType")
            trnDate = CDate(pTrnDate)
            TrnCheck = CDate(pTrnDate)

            ' Zero-frequency handling in periodical runs matches TrnChgForFlat: such accounts
            ' yield 0 and get no summary row.
            If (IsDBNull(rsA.Rows(0).Item("Frequency")) OrElse rsA.Rows(0).Item("Frequency") = 1) And IsCalForPeriodical = 1 Then
                CalFlatCharge = 0
            Else
                prevFromDate = CDate(trnDate)
                prevToDate = DateAdd(DateInterval.Month, 1, CDate(prevFromDate))

                '   Only In case of Periodical Charges for Dates of Old Periods
                If IsCalForPeriodical = 1 Then
                    ' Here ApplAmtType is copied from the rule table without a row check, which is
                    ' safe only because the reads above already needed a row.
                    With rsFinalOutPut
                        drFinOut = .NewRow
                        drFinOut.Item("PatternNo") = PatNo
                        drFinOut.Item("SubPatternNo") = pSubPatNo
                        drFinOut.Item("brGrade") = pBranchCode
                        drFinOut.Item("ApplAmtType") = rsE.Rows(0).Item("ApplyAmtType")
                        drFinOut.Item("Acno") = pAcNo
                        drFinOut.Item("PLAcNo") = rsA.Rows(0).Item("PLAcNo")
                        .Rows.Add(drFinOut)
                    End With
                End If

                '   ChgType = General
                '   Retreive Avg Bal
                If rsE.Rows(0).Item("ApplyAmtType") = 1 Then
                ElseIf rsE.Rows(0).Item("ApplyAmtType") = 2 Then
                    ' pApplAmtType is filled only for types 2, 3 and 4, from the average, minimum
                    ' or limit balance over the window. Types 1, 5 and 6 leave it at 0.
                    pApplAmtType = GetAvgBalance(pAcNo, prevFromDate, prevToDate)
                ElseIf rsE.Rows(0).Item("ApplyAmtType") = 3 Then
                    pApplAmtType = GetMinBalance(pAcNo, prevFromDate, prevToDate, 0)
                ElseIf rsE.Rows(0).Item("ApplyAmtType") = 4 Then
                    pApplAmtType = GetLimitBal(pAcNo, pBranchCode, prevFromDate, prevToDate)
                ElseIf rsE.Rows(0).Item("ApplyAmtType") = 5 Or rsE.Rows(0).Item("ApplyAmtType") = 6 Then
                End If

                '   ChgType = General

                If rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfFolioEntryDebit Then
                    ' All three folio-entry base types call the same routine with the base type
                    ' passed along, so the debit/total/credit distinction is made inside
                    ' FChGForFolioEntryLeaves.
                    CalcFlatCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfFolioEntryTotal Then
                    CalcFlatCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfFolioEntryCredit Then
                    CalcFlatCharge = FChGForFolioEntryLeaves(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.NoOfWithdrawal Then
                    ' NoOfWithdrawal and CashWithdrawals both go to FChGForCashWithdrawal, told
                    ' apart by the base type passed in.
                    CalcFlatCharge = FChGForCashWithdrawal(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.MonthlyMinBal Then
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.DaysBelowMinBal Then
                    CalcFlatCharge = FChGForDaysBelowMinBal(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                    CalcFlatCharge = FChGForMthsBelowMinBal(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis, False, False, 0, 0, 0)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.AverageBalance Then
                    ' Only the average-balance routine receives the balance derived from
                    ' ApplyAmtType; every other branch uses the caller's pAmtTypeAmt.
                    CalcFlatCharge = FChGForAverageBalance(pAcNo, pApplAmtType, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), Nothing, False)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.Limit Then
                    ' Limit-based branches also pass the branch code, which the other routines do
                    ' not take.
                    CalcFlatCharge = FChGForLimit(pAcNo, pBranchCode, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis, False)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.UnUtilisedLimit Then
                    CalcFlatCharge = FChGForUnUtilLimit(pAcNo, pBranchCode, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.CashDeposits Then
                    CalcFlatCharge = FChGForCashDeposit(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.CashWithdrawals Then
                    CalcFlatCharge = FChGForCashWithdrawal(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.TransferDebit Then
                ElseIf rsE.Rows(0).Item("BaseType") = Enums.EnumClass.ChgCalBaseTypeEnum.TransAmount Then
                    ' Base types with no call (MonthlyMinBal, TransferDebit) or any value not
                    ' listed leave CalcFlatCharge at 0.
                    CalcFlatCharge = FChGForTransAmount(pAcNo, pAmtTypeAmt, rsABMTS, prevFromDate, prevToDate, rsE.Rows(0).Item("BaseType"), pBTCalcBasis)
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                FromDate = CDate(prevToDate)
                ' The window advance and transaction-date clamp follow the same rule as in
                ' TrnChgForFlat.
                prevFromDate = CDate(prevToDate)
                prevToDate = DateAdd(DateInterval.Month, 1, CDate(prevFromDate))

                '''''''Count on last day
                If CDate(prevToDate) > CDate(TrnCheck) Then
                    If CDate(prevFromDate) < CDate(TrnCheck) Then
                        prevToDate = CDate(TrnCheck)
                    End If
                End If
                '''''''
            End If

            ' The result is rounded to two places with banker's rounding; unlike TrnChgForFlat, no
            ' service tax is calculated here.
            CalFlatCharge = Math.Round(CalcFlatCharge, 2)
        Catch ex As Exception
            ' Exceptions, including an empty rule table or a DBNull that cannot be converted to
            ' Short, are rethrown through LANVOVEXError under this method's name.
            Throw LANVOVEXError(ex, "TrnChgForAmtnBT", gModuleName)
        End Try

        ' Early exits return the default Decimal 0; pPLAcno may already have been set by then.
        Return CalFlatCharge

    End Function

End Class
