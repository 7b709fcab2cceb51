' Computes account charges from a slab table for three kinds of charge in the partial class
' bChargeCalc: one based on a limit, one on the unutilised limit over a period, and one on cash
' withdrawals. Each method asks fFindSlabOnAmt for a 1-based slab position, or -1 when no slab
' matches. It then works out the charge from that row's Flat, BlockNo, Free, PerUnitCharge,
' Percentage, Fixed, Minimum and Maximum columns, always in the same order. The methods differ
' only in how they get the charge base. When the shared IsCalForPeriodical flag is 1, each one
' records its working through PrintList and then completes the last row of the shared
' rsFinalOutPut table.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports iCBSData

Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the charge for the slab matched on pAmt, or 0 when no slab matches; pBranchCode,
    ''' pStartDt and pBaseType are not read here. Worked example with a block row: a base of 1000
    ''' with BlockNo 100 and Free 2 gives 8 units. BlockCharge 5 makes that 40, and Fixed 10 brings
    ''' it to 50. A Minimum of 60 raises it, so 60 is returned and the report shows
    ''' CalculatedCharges 50.
    ''' </summary>
    Private Function FChGForLimit(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForLimitExpire As Boolean = False) As Decimal
        Const cModuleName As String = "FChGForLimit"
        Dim lAmt As Decimal
        Dim lFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lQtyAmt As Double
        Dim lLmtExpSeq As Short
        Dim lChgBaseType As Decimal

        Try
            ' In limit-expiry mode only a zero or negative amount is charged. A positive amount
            ' returns 0 at once, so no report row is completed for it.
            If pIsForLimitExpire = True Then
                If pAmt <= 0 Then
                    ' The slab is looked up with amount 1 rather than pAmt, so an expired limit of
                    ' zero or less falls into the slab that covers 1.
                    lLmtExpSeq = fFindSlabOnAmt(1, pEndDt, pRsSlab, True)
                Else
                    Return 0
                End If
            Else
                lLmtExpSeq = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If

            ' Unlike the other two methods, no base is fetched here. A missing, null or zero
            ' pChgBaseType leaves the Decimal base at 0, so only Flat, Fixed or Minimum can then
            ' produce a charge.
            If IsNothing(pChgBaseType) Then
                lChgBaseType = Nothing
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lChgBaseType = Nothing
            Else
                lChgBaseType = pChgBaseType
            End If

            If lLmtExpSeq <> -1 Then
                ' The returned position is 1-based, which is why every row index subtracts one. A
                ' positive Flat is the whole charge: Fixed, Minimum and Maximum are then skipped,
                ' and lFixedAdded stays 0.
                If Not IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("Flat")) AndAlso pRsSlab.Rows(lLmtExpSeq - 1)("Flat") > 0 Then
                    lAmt = pRsSlab.Rows(lLmtExpSeq - 1)("Flat")
                Else
                    ' When BlockNo is positive, the units are the number of BlockNo-sized blocks
                    ' in the base; otherwise they are the base itself. Free units are then taken
                    ' off, with a null Free counting as 0. The result may be fractional or
                    ' negative.
                    If pRsSlab.Rows(lLmtExpSeq - 1)("BlockNo") > 0 Then
                        lQtyAmt = lChgBaseType / pRsSlab.Rows(lLmtExpSeq - 1)("BlockNo")
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("Free")), 0, pRsSlab.Rows(lLmtExpSeq - 1)("Free"))
                    Else
                        lQtyAmt = lChgBaseType
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("Free")), 0, pRsSlab.Rows(lLmtExpSeq - 1)("Free"))
                    End If
                    ' A positive per-unit rate is taken on the whole base, dropping both Free
                    ' and BlockNo. Its amount survives only when Percentage is null or not
                    ' positive and BlockNo is not positive; otherwise the next step overwrites
                    ' it.
                    If pRsSlab.Rows(lLmtExpSeq - 1)("PerUnitCharge") > 0 Then
                        lAmt = lChgBaseType * IIf(IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("PerUnitCharge")), 0, pRsSlab.Rows(lLmtExpSeq - 1)("PerUnitCharge"))
                    End If

                    ' If no chargeable units are left after Free, nothing below applies: lAmt
                    ' keeps the per-unit amount, or 0, and neither Fixed nor the bounds are
                    ' applied.
                    If lQtyAmt > 0 Then
                        ' Percentage takes precedence over BlockCharge. With neither a positive
                        ' Percentage nor a positive BlockNo, lAmt keeps the per-unit amount set
                        ' above. Example: base 50000, BlockNo 0, Free 0 and Percentage 0.5 give
                        ' 250.
                        If IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("Percentage")) OrElse pRsSlab.Rows(lLmtExpSeq - 1)("Percentage") <= 0 Then
                            If pRsSlab.Rows(lLmtExpSeq - 1)("BlockNo") > 0 Then
                                lAmt = lQtyAmt * IIf(IsDBNull(pRsSlab.Rows(lLmtExpSeq - 1)("BlockCharge")), 0, pRsSlab.Rows(lLmtExpSeq - 1)("BlockCharge"))
                            End If
                        Else
                            lAmt = lQtyAmt * pRsSlab.Rows(lLmtExpSeq - 1)("Percentage") / 100
                        End If
                        ' Fixed is added before the bounds are checked, and it is remembered so
                        ' the report can show the charge without it.
                        lAmt = lAmt + pRsSlab.Rows(lLmtExpSeq - 1)("Fixed")
                        lFixedAdded = pRsSlab.Rows(lLmtExpSeq - 1)("Fixed")
                        ' Only one bound is applied. Minimum is tested first, and Maximum only
                        ' when the amount is not below Minimum; a bound of zero or less means no
                        ' bound. Continuing the example, 250 plus a Fixed of 0 against a Maximum
                        ' of 200 gives 200.
                        If lAmt < pRsSlab.Rows(lLmtExpSeq - 1)("Minimum") Then
                            If pRsSlab.Rows(lLmtExpSeq - 1)("Minimum") > 0 Then
                                lAmt = pRsSlab.Rows(lLmtExpSeq - 1)("Minimum")
                            End If
                        ElseIf lAmt > pRsSlab.Rows(lLmtExpSeq - 1)("Maximum") Then
                            If pRsSlab.Rows(lLmtExpSeq - 1)("Maximum") > 0 Then
                                lAmt = pRsSlab.Rows(lLmtExpSeq - 1)("Maximum")
                            End If
                        End If
                    End If
                End If

            End If
            ' Reporting happens only in periodical runs with a matched slab. PrintList receives
            ' the slab's raw Fixed, Flat, Minimum and Maximum values. The slab dates, range and
            ' charge figures are then written onto whatever row is last in rsFinalOutPut at that
            ' point.
            If IsCalForPeriodical = 1 AndAlso lLmtExpSeq <> -1 Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, lChgBaseType, pAmt, pRsSlab.Rows(lLmtExpSeq - 1)("Fixed"), pRsSlab.Rows(lLmtExpSeq - 1)("Flat"), lAmt, pRsSlab.Rows(lLmtExpSeq - 1)("PatternNo"), pRsSlab.Rows(lLmtExpSeq - 1)("SubPatternNo"), pRsSlab.Rows(lLmtExpSeq - 1)("Minimum"), pRsSlab.Rows(lLmtExpSeq - 1)("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = pRsSlab.Rows(lLmtExpSeq - 1)("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = pRsSlab.Rows(lLmtExpSeq - 1)("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = pRsSlab.Rows(lLmtExpSeq - 1)("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = pRsSlab.Rows(lLmtExpSeq - 1)("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = pRsSlab.Rows(lLmtExpSeq - 1)("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = pRsSlab.Rows(lLmtExpSeq - 1)("Fixed")
                    ' CalculatedCharges is the final charge less any Fixed added to it.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lAmt - lFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = pRsSlab.Rows(lLmtExpSeq - 1)("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = pRsSlab.Rows(lLmtExpSeq - 1)("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lAmt
                End With
            End If
            Return lAmt
        Catch ex As Exception
            ' Any exception is rethrown as the one returned by basGen.LANVOVEXError, tagged with
            ' this method's name and gModuleName.
            Throw basGen.LANVOVEXError(ex, cModuleName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same slab arithmetic as FChGForLimit, but the base is the unutilised limit for the
    ''' period. The slab is always chosen by pAmt, and there is no limit-expiry mode; pBaseType is
    ''' not read.
    ''' </summary>
    Private Function FChGForUnUtilLimit(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Const cModuleName As String = "FChGForUnUtilLimit"
        Dim llngLmtExpSeq As Short
        Dim lRowCol As System.Data.DataRow
        Dim lAmt As Decimal
        Dim lFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lQtyAmt As Double
        Dim lChgBaseType As Decimal

        Try
            ' A missing, null or zero pChgBaseType lets GetUnUtilisedLmtForPeriod supply the base
            ' for pStartDt to pEndDt. A nonzero value is used as given and skips that lookup.
            If IsNothing(pChgBaseType) Then
                lChgBaseType = GetUnUtilisedLmtForPeriod(pAcNo, pBranchCode, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lChgBaseType = GetUnUtilisedLmtForPeriod(pAcNo, pBranchCode, pStartDt, pEndDt)
            Else
                lChgBaseType = pChgBaseType
            End If

            llngLmtExpSeq = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)

            If llngLmtExpSeq <> -1 Then
                ' The matched row is held once and reused for both the arithmetic and the report.
                ' It is set only when a slab matched, which the report step also requires.
                lRowCol = pRsSlab.Rows(llngLmtExpSeq - 1)

                If Not IsDBNull(lRowCol("Flat")) AndAlso lRowCol("Flat") > 0 Then
                    lAmt = lRowCol("Flat")
                Else
                    If lRowCol("BlockNo") > 0 Then
                        lQtyAmt = lChgBaseType / lRowCol("BlockNo")
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(lRowCol("Free")), 0, lRowCol("Free"))
                    Else
                        lQtyAmt = lChgBaseType
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(lRowCol("Free")), 0, lRowCol("Free"))
                    End If
                    If lRowCol("PerUnitCharge") > 0 Then
                        lAmt = lChgBaseType * IIf(IsDBNull(lRowCol("PerUnitCharge")), 0, lRowCol("PerUnitCharge"))
                    End If

                    If lQtyAmt > 0 Then
                        If IsDBNull(lRowCol("Percentage")) OrElse lRowCol("Percentage") <= 0 Then
                            If lRowCol("BlockNo") > 0 Then
                                lAmt = lQtyAmt * IIf(IsDBNull(lRowCol("BlockCharge")), 0, lRowCol("BlockCharge"))
                            End If
                        Else
                            lAmt = lQtyAmt * lRowCol("Percentage") / 100
                        End If
                        lAmt = lAmt + lRowCol("Fixed")
                        lFixedAdded = lRowCol("Fixed")
                        If lAmt < lRowCol("Minimum") Then
                            If lRowCol("Minimum") > 0 Then
                                lAmt = lRowCol("Minimum")
                            End If
                        ElseIf lAmt > lRowCol("Maximum") Then
                            If lRowCol("Maximum") > 0 Then
                                lAmt = lRowCol("Maximum")
                            End If
                        End If
                    End If
                End If
            End If
            If IsCalForPeriodical = 1 AndAlso llngLmtExpSeq <> -1 Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, lChgBaseType, pAmt, pRsSlab.Rows(llngLmtExpSeq - 1)("Fixed"), pRsSlab.Rows(llngLmtExpSeq - 1)("Flat"), lAmt, pRsSlab.Rows(llngLmtExpSeq - 1)("PatternNo"), pRsSlab.Rows(llngLmtExpSeq - 1)("SubPatternNo"), pRsSlab.Rows(llngLmtExpSeq - 1)("Minimum"), pRsSlab.Rows(llngLmtExpSeq - 1)("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = lRowCol("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = lRowCol("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = lRowCol("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = lRowCol("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = lRowCol("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = lRowCol("Fixed")
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lAmt - lFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = lRowCol("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = lRowCol("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lAmt
                End With
            End If
            Return lAmt
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, cModuleName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same slab arithmetic again, with a base taken from FindNoOfCashWithdrawals and held
    ''' as a Double; pBaseType is not read. Example with BlockNo 0: a base of 7 with Free 4 leaves 3
    ''' units. With no Percentage and a PerUnitCharge of 20, the charge is 7 times 20, or 140, taken
    ''' on the full base before Fixed.
    ''' </summary>
    Private Function FChGForTransAmount(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Const cModuleName As String = "FChGForTransAmount"
        Dim llngLmtExpSeq As Short
        Dim lAmt As Decimal
        Dim lFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lQtyAmt As Double
        Dim lcolRow As DataRow
        Dim lChgBaseType As Double

        Try
            ' A missing, null or zero pChgBaseType makes the base whatever FindNoOfCashWithdrawals
            ' returns for the account between pStartDt and pEndDt. Otherwise the supplied value is
            ' used.
            If IsNothing(pChgBaseType) Then
                lChgBaseType = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lChgBaseType = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            Else
                lChgBaseType = pChgBaseType
            End If

            ' The slab is picked by pAmt, not by the base, so the base only drives the unit
            ' arithmetic.
            llngLmtExpSeq = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)


            If llngLmtExpSeq <> -1 Then
                lcolRow = pRsSlab.Rows(llngLmtExpSeq - 1)
                If Not IsDBNull(lcolRow("Flat")) AndAlso lcolRow("Flat") > 0 Then
                    lAmt = lcolRow("Flat")
                Else
                    If lcolRow("BlockNo") > 0 Then
                        ' With a block size, a base of 25 in blocks of 10 gives 2.5 units before
                        ' Free is taken off. The fraction is kept, not rounded.
                        lQtyAmt = lChgBaseType / lcolRow("BlockNo")
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(lcolRow("Free")), 0, lcolRow("Free"))
                    Else
                        lQtyAmt = lChgBaseType
                        lQtyAmt = lQtyAmt - IIf(IsDBNull(lcolRow("Free")), 0, lcolRow("Free"))
                    End If
                    If lcolRow("PerUnitCharge") > 0 Then
                        lAmt = lChgBaseType * IIf(IsDBNull(lcolRow("PerUnitCharge")), 0, lcolRow("PerUnitCharge"))
                    End If
                    If lQtyAmt > 0 Then
                        If IsDBNull(lcolRow("Percentage")) OrElse lcolRow("Percentage") <= 0 Then
                            If lcolRow("BlockNo") > 0 Then
                                lAmt = lQtyAmt * IIf(IsDBNull(lcolRow("BlockCharge")), 0, lcolRow("BlockCharge"))
                            End If
                        Else
                            lAmt = lQtyAmt * lcolRow("Percentage") / 100
                        End If
                        lAmt = lAmt + lcolRow("Fixed")
                        lFixedAdded = lcolRow("Fixed")
                        If lAmt < lcolRow("Minimum") Then
                            If lcolRow("Minimum") > 0 Then
                                lAmt = lcolRow("Minimum")
                            End If
                        ElseIf lAmt > lcolRow("Maximum") Then
                            If lcolRow("Maximum") > 0 Then
                                lAmt = lcolRow("Maximum")
                            End If
                        End If
                    End If
                End If
            End If
            ' The report uses lcolRow, which is set only when a slab matched; this -1 test guards
            ' exactly that case.
            If IsCalForPeriodical = 1 AndAlso llngLmtExpSeq <> -1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, lChgBaseType, pAmt, lcolRow("Fixed"), lcolRow("Flat"), lAmt, lcolRow("PatternNo"), lcolRow("SubPatternNo"), lcolRow("Minimum"), lcolRow("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = lcolRow("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = lcolRow("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = lcolRow("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = lcolRow("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = lcolRow("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = lcolRow("Fixed")
                    ' CalculatedCharges leaves out Fixed. For a Flat charge lFixedAdded is 0, so
                    ' the Flat amount is shown in full.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lAmt - lFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = lcolRow("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = lcolRow("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lAmt
                End With
            End If
            Return lAmt
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, cModuleName, gModuleName)
        End Try
    End Function


End Class
