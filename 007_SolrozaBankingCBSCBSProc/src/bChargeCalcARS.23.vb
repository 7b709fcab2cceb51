' Computes two kinds of account charge from a slab table: one from a single amount, and one summed
' month by month over a period, using a base from GetNoOfMthsBelowMinAmt or a supplied value. Both
' pick a slab row through a slab finder that returns a one-based row index or -1. They then apply
' the same pattern: a flat charge, or a block, per-unit or percentage charge after free units,
' plus a fixed add-on, with minimum and maximum clamps applied only when those limits are
' positive. When IsCalForPeriodical is 1, each method also calls PrintList and writes the slab
' details and the charge breakdown into a row of the shared rsFinalOutPut table. Option Strict Off
' lets DataRow values be compared and multiplied without casts.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math

Imports iCBS.Common
Imports iCBS.DatabaseLayer
Imports System.Transactions
Imports Solroza.Banking.CBS

Partial Public Class bChargeCalcARS
	Inherits BusinessCommon

#Region " Character Out Part"
#End Region

	''' <summary>
	''' Charges one amount against its slab and returns the result. Example: amount 25000, BlockNo
	''' 10000, Free 1, BlockCharge 50, Fixed 20, Minimum 100, Maximum 500. Ceiling(2.5) is 3, less 1
	''' free gives 2, times 50 gives 100, plus 20 gives 120, which lies inside the limits. The start
	''' date, base type and the optional arguments are not read.
	''' </summary>
	Private Function FChGForInterBranchTrnChg(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False) As Decimal
		Try
               Dim lAmt, lChg As Double
			Dim lSlabFound As Short
			Dim lFixedAdded As Decimal ' Fixed amount included in the charge
			Dim I As Integer = 0

			' The returned index is one-based, so every row access below subtracts 1; -1 means no
			' slab matched and the charge stays 0.
			lSlabFound = Me.fFindSlabOnAmtNew(pAmt, pEndDt, pRsSlab, True)
			FChGForInterBranchTrnChg = 0
			If lSlabFound <> -1 Then
				' A positive Flat value replaces the whole calculation: Fixed and the clamps are
				' skipped, so lFixedAdded stays 0.
				If Not IsDBNull(pRsSlab.Rows(lSlabFound - 1).Item("Flat")) AndAlso pRsSlab.Rows(lSlabFound - 1).Item("Flat") > 0 Then
                       FChGForInterBranchTrnChg = pRsSlab.Rows(lSlabFound - 1).Item("Flat")
				Else
                       If pRsSlab.Rows(lSlabFound - 1).Item("BlockNo") > 0 Then
                           ' The amount is counted in whole blocks rounded up, and the free blocks
                           ' are then removed.
                           lAmt = Math.Ceiling(pAmt / pRsSlab.Rows(lSlabFound - 1).Item("BlockNo"))
                           lAmt = lAmt - IIf(IsDBNull(pRsSlab.Rows(lSlabFound - 1).Item("Free")), 0, pRsSlab.Rows(lSlabFound - 1).Item("Free"))
                       Else
                           lAmt = pAmt
                           lAmt = lAmt - IIf(IsDBNull(pRsSlab.Rows(lSlabFound - 1).Item("Free")), 0, pRsSlab.Rows(lSlabFound - 1).Item("Free"))
                       End If
                       If lAmt > 0 Then
                           ' With BlockNo zero or less, the remaining amount adds nothing and only
                           ' Fixed and the clamps shape the charge.
                           If pRsSlab.Rows(lSlabFound - 1).Item("BlockNo") > 0 Then
                               FChGForInterBranchTrnChg = lAmt * IIf(IsDBNull(pRsSlab.Rows(lSlabFound - 1).Item("BlockCharge")), 0, pRsSlab.Rows(lSlabFound - 1).Item("BlockCharge"))
                           End If
                       End If
                       FChGForInterBranchTrnChg = FChGForInterBranchTrnChg + pRsSlab.Rows(lSlabFound - 1).Item("Fixed")
                       lFixedAdded = pRsSlab.Rows(lSlabFound - 1).Item("Fixed")
                       ' A limit of zero or less means no limit on that side; only one side can
                       ' apply, because Minimum is tested first.
                       If FChGForInterBranchTrnChg < pRsSlab.Rows(lSlabFound - 1).Item("Minimum") Then
                           If pRsSlab.Rows(lSlabFound - 1).Item("Minimum") > 0 Then
                               FChGForInterBranchTrnChg = pRsSlab.Rows(lSlabFound - 1).Item("Minimum")
                           End If
                       ElseIf FChGForInterBranchTrnChg > pRsSlab.Rows(lSlabFound - 1).Item("Maximum") Then
                           If pRsSlab.Rows(lSlabFound - 1).Item("Maximum") > 0 Then
                               FChGForInterBranchTrnChg = pRsSlab.Rows(lSlabFound - 1).Item("Maximum")
                           End If
                       End If
                   End If
               End If

               If IsCalForPeriodical = 1 Then
                   If lSlabFound = -1 Then
                       PrintList(pAcNo, mvarAcName, mvarOpDt, lChg, pAmt, 0, 0, FChGForInterBranchTrnChg, 0, 0, 0, 0)
                   Else
                       PrintList(pAcNo, mvarAcName, mvarOpDt, lChg, pAmt, pRsSlab.Rows(lSlabFound - 1).Item("Fixed"), pRsSlab.Rows(lSlabFound - 1).Item("Flat"), FChGForInterBranchTrnChg, pRsSlab.Rows(lSlabFound - 1).Item("PatternNo"), pRsSlab.Rows(lSlabFound - 1).Item("SubPatternNo"), pRsSlab.Rows(lSlabFound - 1).Item("Minimum"), pRsSlab.Rows(lSlabFound - 1).Item("Maximum"))
                   End If
                   ' With no slab found, row 0 still supplies the report columns while the charge
                   ' stays 0.
                   Dim lRptRow As DataRow = pRsSlab.Rows(If(lSlabFound = -1, 0, lSlabFound - 1))
                   With rsFinalOutPut
                       ' The breakdown is written into the last row of rsFinalOutPut, after the
                       ' PrintList call.
                       I = .Rows.Count - 1
                       .Rows(I).Item("EffFrom") = lRptRow.Item("EffFrom")
                       .Rows(I).Item("EffTo") = lRptRow.Item("EffTo")
                       .Rows(I).Item("SlabFrom") = lRptRow.Item("SlabFrom")
                       .Rows(I).Item("SlabTo") = lRptRow.Item("SlabTo")
                       .Rows(I).Item("FlatCharge") = lRptRow.Item("Flat")
                       .Rows(I).Item("Fixed") = lRptRow.Item("Fixed")
                       ' The calculated part is the final charge without any Fixed amount added.
                       .Rows(I).Item("CalculatedCharges") = FChGForInterBranchTrnChg - lFixedAdded
                       .Rows(I).Item("MinCharges") = lRptRow.Item("Minimum")
                       .Rows(I).Item("MaxCharges") = lRptRow.Item("Maximum")
                       .Rows(I).Item("FinalApplChg") = FChGForInterBranchTrnChg
                   End With
               End If
           Catch ex As Exception
               ' Any failure is rethrown, wrapped with the function name and module name.
               Throw basGen.LANVOVEXError(ex, "FChGForInterBranchTrnChg", gModuleName)
           End Try

       End Function

       ''' <summary>
       ''' Walks the period one calendar month at a time, charges each month from its slab, and
       ''' returns the total. Only months with a non-zero base and a matching slab add to the total.
       ''' Example for one month: base 3, BlockNo 1, Free 1, BlockCharge 100, Fixed 10, limits 0.
       ''' That gives 3 - 1 = 2 units, 2 * 100 = 200, plus 10 = 210, with no clamp.
       ''' </summary>
       Private Function FChGForMthsBelowMinBalForSingleVch(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pPerMonthChgReq As Boolean = False) As Decimal
           Dim lChg As Decimal
           Dim lFixedAdded As Decimal ' Fixed amounts included in the charge
           Try
               Dim lFromDt, lToDt As Date
               Dim lAmt As Decimal
               Dim lBase, lUnits As Double
               Dim lRs As DataRow
               Dim lSlabFound As Short
               Dim I As Integer

               lFromDt = pStartDt
               ' The first window runs from the start date to the end of its month, capped at
               ' pEndDt.
               lToDt = New DateTime(lFromDt.Year, lFromDt.Month, System.DateTime.DaysInMonth(lFromDt.Year, lFromDt.Month))
               If lToDt > pEndDt Then lToDt = pEndDt

               ' From the 15th of one month to the 10th of the month two later, the windows are
               ' 15th to month end, the whole next month, then 1st to 10th; a pEndDt falling on a
               ' 1st is not itself processed.
               Do While lFromDt < pEndDt
                   ' A missing, null or zero pChgBaseType means the base is computed for this
                   ' month's window; any other value is used unchanged as the base for every
                   ' month.
                   If IsNothing(pChgBaseType) Then
                       lBase = GetNoOfMthsBelowMinAmt(pAcNo, lFromDt, lToDt, lAmt, pPerMonthChgReq, True, 0, 0, 0)
                   ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                       lBase = GetNoOfMthsBelowMinAmt(pAcNo, lFromDt, lToDt, lAmt, pPerMonthChgReq, True, 0, 0, 0)
                   Else
                       lBase = pChgBaseType
                   End If

                   ' A zero base adds nothing to the total; lChg is only prepared from the first
                   ' row's Flat value.
                   If lBase = 0 Then
                       lChg = 0
                       lRs = pRsSlab.Rows(0)
                       If Not IsDBNull(lRs.Item("Flat")) AndAlso lRs.Item("Flat") > 0 Then
                           lChg = lRs.Item("Flat")
                       End If
                   Else
                       ' The slab is matched on lAmt as it stands after the base call, lowered by
                       ' 0.1 when CheckTrnExists is set, or on the fixed pAmt when neither flag is
                       ' set; the end date is always pEndDt.
                       If CheckTrnExists Then
                           lSlabFound = fFindSlabOnAmt(lAmt - 0.1, pEndDt, pRsSlab, True)
                       ElseIf CheckOnlyWithBal Then
                           lSlabFound = fFindSlabOnAmt(lAmt, pEndDt, pRsSlab, True)
                       Else
                           lSlabFound = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
                       End If
                       If lSlabFound = -1 Then GoTo NextMonth
                       lChg = 0
                       lRs = pRsSlab.Rows(lSlabFound - 1)
                       If Not IsDBNull(lRs.Item("Flat")) AndAlso lRs.Item("Flat") > 0 Then
                           lChg = lRs.Item("Flat")
                       Else
                           If lRs.Item("BlockNo") > 0 Then
                               ' Unlike the single-amount method, units are not rounded up, so
                               ' fractional blocks are charged.
                               lUnits = lBase / lRs.Item("BlockNo")
                               lUnits = lUnits - IIf(IsDBNull(lRs.Item("Free")), 0, lRs.Item("Free"))
                           Else
                               lUnits = lBase
                               lUnits = lUnits - IIf(IsDBNull(lRs.Item("Free")), 0, lRs.Item("Free"))
                           End If

                           ' The per-unit charge uses the full base, ignoring Free; it stands only
                           ' if the units-based branch below does not replace it.
                           If Not IsDBNull(lRs.Item("PerUnitCharge")) AndAlso lRs.Item("PerUnitCharge") > 0 Then
                               lChg = lBase * IIf(IsDBNull(lRs.Item("PerUnitCharge")), 0, lRs.Item("PerUnitCharge"))
                           End If

                           ' With units left after free ones, a positive Percentage takes
                           ' precedence over the block charge, and either one replaces the
                           ' per-unit charge; Fixed and the clamps are applied only on this path.
                           If lUnits > 0 Then
                               If IsDBNull(lRs.Item("Percentage")) OrElse lRs.Item("Percentage") <= 0 Then
                                   If lRs.Item("BlockNo") > 0 Then
                                       lChg = lUnits * IIf(IsDBNull(lRs.Item("BlockCharge")), 0, lRs.Item("BlockCharge"))
                                   End If
                               Else
                                   lChg = lUnits * lRs.Item("Percentage") / 100
                               End If
                               lChg = lChg + lRs.Item("Fixed")
                               ' Fixed is summed over every charged month so that the report can
                               ' separate it from the calculated part.
                               lFixedAdded = lFixedAdded + lRs.Item("Fixed")
                               If lChg < lRs.Item("Minimum") Then
                                   If lRs.Item("Minimum") > 0 Then
                                       lChg = lRs.Item("Minimum")
                                   End If
                               ElseIf lChg > lRs.Item("Maximum") Then
                                   If lRs.Item("Maximum") > 0 Then
                                       lChg = lRs.Item("Maximum")
                                   End If
                               End If
                           End If
                       End If

                       FChGForMthsBelowMinBalForSingleVch = FChGForMthsBelowMinBalForSingleVch + lChg
                   End If

NextMonth:
                   ' After the first month, each window starts on the 1st.
                   lFromDt = lFromDt.AddMonths(1)
                   lFromDt = New DateTime(lFromDt.Year, lFromDt.Month, 1)
                   lToDt = New DateTime(lFromDt.Year, lFromDt.Month, System.DateTime.DaysInMonth(lFromDt.Year, lFromDt.Month))
                   If lToDt > pEndDt Then lToDt = pEndDt
               Loop

               ' lChg is reused to hold the running total, which becomes the return value.
               lChg = FChGForMthsBelowMinBalForSingleVch
               If IsCalForPeriodical = 1 Then
                   ' The report uses the slab row from the last charged month, or row 0 if none
                   ' matched, and the base of the final month.
                   If lRs Is Nothing Then lRs = pRsSlab.Rows(0)
                   Call PrintList(pAcNo, mvarAcName, mvarOpDt, lBase, pAmt, lRs.Item("Fixed"), lRs.Item("Flat"), lChg, lRs.Item("PatternNo"), lRs.Item("SubPatternNo"), lRs.Item("Minimum"), lRs.Item("Maximum"))
                   With rsFinalOutPut
                       ' When called for charge calculation, the breakdown goes into the last row;
                       ' otherwise it goes into the first row.
                       If pIsForChgcalc Then
                           I = .Rows.Count - 1
                       Else
                           I = 0
                       End If
                       .Rows(I).Item("EffFrom") = lRs.Item("EffFrom")
                       .Rows(I).Item("EffTo") = lRs.Item("EffTo")
                       .Rows(I).Item("SlabFrom") = lRs.Item("SlabFrom")
                       .Rows(I).Item("SlabTo") = lRs.Item("SlabTo")
                       .Rows(I).Item("FlatCharge") = lRs.Item("Flat")
                       .Rows(I).Item("Fixed") = lRs.Item("Fixed")
                       ' Subtracting the summed Fixed amounts leaves the calculated part, even
                       ' where a clamp replaced a month's charge.
                       .Rows(I).Item("CalculatedCharges") = FChGForMthsBelowMinBalForSingleVch - lFixedAdded
                       .Rows(I).Item("MinCharges") = lRs.Item("Minimum")
                       .Rows(I).Item("MaxCharges") = lRs.Item("Maximum")
                       .Rows(I).Item("FinalApplChg") = FChGForMthsBelowMinBalForSingleVch
                   End With
               End If
           Catch ex As Exception
               Throw basGen.LANVOVEXError(ex, "FChGForMthsBelowMinBalForSingleVch", gModuleName)
           End Try
           Return lChg
       End Function


End Class
