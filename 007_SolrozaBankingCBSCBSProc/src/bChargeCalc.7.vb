' Two private functions compute a charge for time an account spent below a minimum balance, one
' counting days and one counting months. Each takes a charge base (a count from a helper, or a
' non-zero pChgBaseType override), picks a row of pRsSlab through fFindSlabOnAmt, then applies
' Flat, block, per-unit, percentage, Fixed and Minimum/Maximum rules in a fixed order. When
' IsCalForPeriodical is 1, each calls PrintList and then writes slab details into a row of
' rsFinalOutPut, so PrintList must run before those writes. Any error is rethrown through
' LANVOVEXError tagged with the function name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlTypes
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalc
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns the charge for days below minimum. The day count comes from GetNoOfDaysBelowMinAmt
    ''' unless pChgBaseType is non-null and non-zero, in which case that value is the base as given.
    ''' A value of 0 is returned when no slab matches.
    ''' </summary>
    Private Function FChGForDaysBelowMinBal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Dim rsSlab As DataRow
        Dim mCalculatedChg As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim mChargeBase As Double
        Dim mTempChargeBase As Double
        Dim mSlabNo As Short

        Dim dbObj As dChargeCalc
        Dim mMinBalInfo As DataTable
        Dim mMinBalchargeOver As Decimal

        Try
            ' For bank nature 9 the day count is not used. The threshold is withballimit when
            ' minbalchgtype is 1, and minimumbalance otherwise. If no row comes back, the
            ' threshold stays 0, so any positive pAmt returns zero.
            If GetBankNature() = 9 Then
                dbObj = New dChargeCalc
                mMinBalInfo = dbObj.getChgCalTypeForNepal(pAcNo)
                If mMinBalInfo.Rows.Count > 0 Then
                    If mMinBalInfo.Rows(0).Item("minbalchgtype") = 1 Then
                        mMinBalchargeOver = mMinBalInfo.Rows(0).Item("withballimit")
                    Else
                        mMinBalchargeOver = mMinBalInfo.Rows(0).Item("minimumbalance")
                    End If
                End If

                ' Exit Function here returns the default Decimal 0, and the output rows are not
                ' written.
                If pAmt > mMinBalchargeOver Then
                    mCalculatedChg = 0
                    Exit Function
                End If
                ' Jumping past the day count leaves mTempChargeBase at 0. PerUnitCharge then
                ' yields 0, and unless Free is negative the block/percentage branch is skipped, so
                ' only a Flat slab can give a charge.
                GoTo CheckTrnChargeExists
            End If

            If IsNothing(pChgBaseType) Then
                mTempChargeBase = GetNoOfDaysBelowMinAmt(pAcNo, pStartDt, pEndDt)
            Else
                If IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                    mTempChargeBase = GetNoOfDaysBelowMinAmt(pAcNo, pStartDt, pEndDt)
                Else
                    mTempChargeBase = pChgBaseType
                End If
            End If

CheckTrnChargeExists:
            ' The slab index comes back 1-based, or -1 when nothing matches. On -1 the charge
            ' stays 0 and rsSlab stays Nothing, which also skips the output block below.
            mSlabNo = fFindSlabOnAmt(mTempChargeBase, pEndDt, pRsSlab, True)

            If mSlabNo <> -1 Then
                rsSlab = pRsSlab.Rows(mSlabNo - 1)

                ' A positive Flat wins outright: no Fixed, Minimum or Maximum is applied to it.
                If Not IsDBNull(rsSlab.Item("Flat")) AndAlso rsSlab.Item("Flat") > 0 Then
                    mCalculatedChg = rsSlab.Item("Flat")
                Else
                    If rsSlab.Item("BlockNo") > 0 Then
                        ' The block count is not rounded. For example, 45 days with BlockNo 10 and
                        ' Free 2 gives 4.5 - 2 = 2.5, and BlockCharge 20 then gives 50.
                        mChargeBase = (mTempChargeBase / rsSlab.Item("BlockNo"))
                        mChargeBase = mChargeBase - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                    Else
                        mChargeBase = mTempChargeBase
                        mChargeBase = mChargeBase - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                    End If

                    ' A positive PerUnitCharge is taken on the raw count, without the block and
                    ' free adjustment; a block or percentage charge below still uses the base.
                    If rsSlab.Item("PerUnitCharge") > 0 Then
                        mCalculatedChg = (mTempChargeBase * IIf(IsDBNull(rsSlab.Item("PerUnitCharge")), 0, rsSlab.Item("PerUnitCharge")))
                    End If

                    ' When Free reduces the base to 0 or below, Fixed and the bounds are skipped,
                    ' and the charge is just the per-unit amount (or 0). A percentage, or a
                    ' BlockCharge when BlockNo > 0, replaces any per-unit amount rather than
                    ' adding to it.
                    If mChargeBase > 0 Then
                        If IsDBNull(rsSlab.Item("Percentage")) OrElse rsSlab.Item("Percentage") <= 0 Then
                            If rsSlab.Item("BlockNo") > 0 Then
                                mCalculatedChg = mChargeBase * IIf(IsDBNull(rsSlab.Item("BlockCharge")), 0, rsSlab.Item("BlockCharge"))
                            End If
                        Else
                            ' For example, a base of 30 with Percentage 5 gives 1.5.
                            mCalculatedChg = (mChargeBase * rsSlab.Item("Percentage")) / 100
                        End If

                        ' Fixed is added before clamping, so Minimum and Maximum bound the total.
                        ' Unlike Free, Fixed is read without a DBNull check.
                        mCalculatedChg = mCalculatedChg + rsSlab.Item("Fixed")
                        mFixedAdded = rsSlab.Item("Fixed")

                        ' A bound of 0 or less means no bound. For example, 12 with Minimum 15
                        ' becomes 15, and 200 with Maximum 150 becomes 150.
                        If mCalculatedChg < rsSlab.Item("Minimum") Then
                            If rsSlab.Item("Minimum") > 0 Then
                                mCalculatedChg = rsSlab.Item("Minimum")
                            End If
                        Else
                            If mCalculatedChg > rsSlab.Item("Maximum") Then
                                If rsSlab.Item("Maximum") > 0 Then
                                    mCalculatedChg = rsSlab.Item("Maximum")
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The rsSlab check matters here because a failed slab lookup leaves it Nothing.
            If IsCalForPeriodical = 1 AndAlso rsSlab IsNot Nothing Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, mTempChargeBase, pAmt, rsSlab.Item("Fixed"), rsSlab.Item("Flat"), mCalculatedChg, rsSlab.Item("PatternNo"), rsSlab.Item("SubPatternNo"), rsSlab.Item("Minimum"), rsSlab.Item("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = rsSlab.Item("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = rsSlab.Item("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = rsSlab.Item("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = rsSlab.Item("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = rsSlab.Item("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = rsSlab.Item("Fixed")
                    ' This value excludes any Fixed added. For example, a final charge of 120
                    ' with Fixed 20 added is recorded as 100.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = mCalculatedChg - mFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = rsSlab.Item("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = rsSlab.Item("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = mCalculatedChg
                End With

            End If
            FChGForDaysBelowMinBal = mCalculatedChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForDaysBelowMinBal", gModuleName)
        Finally
            ' Runs on both normal and error exit; dbObj is only created on the bank-nature-9 path.
            dbObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Month-based variant. The count comes from GetNoOfMthsBelowMinAmt (or the pChgBaseType
    ''' override), which is also passed mLastAmount and mMaxCalcNoofEnt; the slab is then chosen by
    ''' amount rather than by count. pIsForChgcalc selects which output row is filled, and
    ''' pPerMonthChgReq is handed to the count helper.
    ''' </summary>
    Private Function FChGForMthsBelowMinBal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pPerMonthChgReq As Boolean = False) As Decimal
        Dim mCalculatedChg As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim mChargeBase As Double
        Dim mTempChargeBase As Double

        Dim rsSlab As DataRow

        Dim rsSlabTemp As DataRow
        Dim mSlabNo As Short
        Dim mMaxCalcNoofEnt As Decimal 'max limit used while charge calculation
        Dim mLastAmount As Decimal

        Try
            '=============================================================================================
            'Changes for Max Formula
            If IsNothing(pChgBaseType) Then
                mChargeBase = GetNoOfMthsBelowMinAmt(pAcNo, pStartDt, pEndDt, mLastAmount, pPerMonthChgReq, False, mMaxCalcNoofEnt)
            Else
                If IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                    mChargeBase = GetNoOfMthsBelowMinAmt(pAcNo, pStartDt, pEndDt, mLastAmount, pPerMonthChgReq, False, mMaxCalcNoofEnt)
                Else
                    mChargeBase = pChgBaseType
                End If
            End If
            ' With mvarCheckOnlyWithBal set and a zero count, the base is forced to 1 when pAmt is
            ' below the reference value. That value is mMaxCalcNoofEnt for bank nature 11 and
            ' mLastAmount for other banks, so one unit is charged.
            If mBankNature = 11 Then
                If mvarCheckOnlyWithBal = True And (pAmt < mMaxCalcNoofEnt) And mChargeBase = 0 Then
                    mChargeBase = 1
                End If
            Else
                If mvarCheckOnlyWithBal = True And (pAmt < mLastAmount) And mChargeBase = 0 Then
                    mChargeBase = 1
                End If
            End If

            ' The unadjusted count is kept for the per-unit charge and for CalcNoOfEnt.
            ' mChargeBase itself is later reduced by BlockNo and Free.
            mTempChargeBase = mChargeBase

            ' With no months counted, the slab is picked by date instead of amount. Row 0 is used
            ' unless its EffTo is before pEndDt; in that case the first row with EffTo on or after
            ' pEndDt is used, and row 0 is kept if none qualifies. Only a Flat charge can apply.
            ' An empty pRsSlab makes Rows(0) throw.
            If mChargeBase = 0 Then
                mCalculatedChg = 0
                rsSlab = pRsSlab.Rows(0)

                If CDate(rsSlab.Item("EffTo")) < CDate(pEndDt) Then
                    For Each rsSlabTemp In pRsSlab.Rows
                        If CDate(rsSlabTemp.Item("EffTo")) >= CDate(pEndDt) Then
                            rsSlab = rsSlabTemp
                            Exit For
                        End If
                    Next
                End If

                If Not IsDBNull(rsSlab.Item("Flat")) AndAlso rsSlab.Item("Flat") > 0 Then
                    mCalculatedChg = rsSlab.Item("Flat")
                End If
            Else


                ' The slab is looked up by amount. With CheckTrnExists, mLastAmount is first
                ' lowered by 0.1 (e.g. 500 becomes 499.9). With CheckOnlyWithBal it is used as is;
                ' otherwise pAmt is used.
                If CheckTrnExists = True Then
                    mSlabNo = fFindSlabOnAmt(CDec(Convert.ToDouble(mLastAmount) - 0.1), pEndDt, pRsSlab, True)
                ElseIf CheckOnlyWithBal = True Then
                    mSlabNo = fFindSlabOnAmt(mLastAmount, pEndDt, pRsSlab, True)
                Else
                    mSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
                End If

                If mSlabNo <> -1 Then

                    rsSlab = pRsSlab.Rows(mSlabNo - 1)

                    If Not IsDBNull(rsSlab.Item("Flat")) AndAlso rsSlab.Item("Flat") > 0 Then
                        mCalculatedChg = rsSlab.Item("Flat")
                    Else
                        If rsSlab.Item("BlockNo") > 0 Then
                            ' Same block arithmetic as the day version, applied to the month
                            ' count. For example, 6 months with BlockNo 3 and Free 1 gives 2 - 1 =
                            ' 1 block.
                            mChargeBase = (mChargeBase / rsSlab.Item("BlockNo"))
                            mChargeBase = mChargeBase - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                        Else
                            mChargeBase = mChargeBase
                            mChargeBase = mChargeBase - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                        End If

                        If rsSlab.Item("PerUnitCharge") > 0 Then
                            mCalculatedChg = (mTempChargeBase * IIf(IsDBNull(rsSlab.Item("PerUnitCharge")), 0, rsSlab.Item("PerUnitCharge")))
                        End If

                        If mChargeBase > 0 Then
                            If IsDBNull(rsSlab.Item("Percentage")) OrElse rsSlab.Item("Percentage") <= 0 Then
                                If rsSlab.Item("BlockNo") > 0 Then
                                    mCalculatedChg = mChargeBase * IIf(IsDBNull(rsSlab.Item("BlockCharge")), 0, rsSlab.Item("BlockCharge"))
                                End If
                            Else
                                mCalculatedChg = (mChargeBase * rsSlab.Item("Percentage")) / 100
                            End If

                            mCalculatedChg = mCalculatedChg + rsSlab.Item("Fixed")
                            mFixedAdded = rsSlab.Item("Fixed")

                            If mCalculatedChg < rsSlab.Item("Minimum") Then
                                If rsSlab.Item("Minimum") > 0 Then
                                    mCalculatedChg = rsSlab.Item("Minimum")
                                End If
                            Else
                                If mCalculatedChg > rsSlab.Item("Maximum") Then
                                    If rsSlab.Item("Maximum") > 0 Then
                                        mCalculatedChg = rsSlab.Item("Maximum")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Unlike the day version, a missing slab leaves at once, returning 0 without
                    ' writing any output.
                    Exit Function
                End If
            End If

            ' rsSlab is always set by this point, because both branches above either assign it or
            ' exit.
            If IsCalForPeriodical = 1 Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, mTempChargeBase, pAmt, rsSlab.Item("Fixed"), rsSlab.Item("Flat"), mCalculatedChg, rsSlab.Item("PatternNo"), rsSlab.Item("SubPatternNo"), rsSlab.Item("Minimum"), rsSlab.Item("Maximum"))
                With rsFinalOutPut
                    ' When pIsForChgcalc is true, details go into the last row of rsFinalOutPut;
                    ' otherwise row 0 is overwritten.
                    If pIsForChgcalc = True Then
                        .Rows(.Rows.Count - 1)("EffFrom") = rsSlab.Item("EffFrom")
                        .Rows(.Rows.Count - 1)("EffTo") = rsSlab.Item("EffTo")
                        .Rows(.Rows.Count - 1)("SlabFrom") = rsSlab.Item("SlabFrom")
                        .Rows(.Rows.Count - 1)("SlabTo") = rsSlab.Item("SlabTo")
                        .Rows(.Rows.Count - 1)("FlatCharge") = rsSlab.Item("Flat")
                        .Rows(.Rows.Count - 1)("Fixed") = rsSlab.Item("Fixed")
                        ' CalculatedCharges excludes the Fixed amount, the same as in the day
                        ' version.
                        .Rows(.Rows.Count - 1)("CalculatedCharges") = mCalculatedChg - mFixedAdded
                        .Rows(.Rows.Count - 1)("MinCharges") = rsSlab.Item("Minimum")
                        .Rows(.Rows.Count - 1)("MaxCharges") = rsSlab.Item("Maximum")
                        .Rows(.Rows.Count - 1)("FinalApplChg") = mCalculatedChg
                        ' CalcNoOfEnt records the raw month count, before the BlockNo and Free
                        ' adjustment.
                        .Rows(.Rows.Count - 1)("CalcNoOfEnt") = mTempChargeBase
                    Else
                        .Rows(0)("EffFrom") = rsSlab.Item("EffFrom")
                        .Rows(0)("EffTo") = rsSlab.Item("EffTo")
                        .Rows(0)("SlabFrom") = rsSlab.Item("SlabFrom")
                        .Rows(0)("SlabTo") = rsSlab.Item("SlabTo")
                        .Rows(0)("FlatCharge") = rsSlab.Item("Flat")
                        .Rows(0)("Fixed") = rsSlab.Item("Fixed")
                        .Rows(0)("CalculatedCharges") = mCalculatedChg - mFixedAdded
                        .Rows(0)("MinCharges") = rsSlab.Item("Minimum")
                        .Rows(0)("MaxCharges") = rsSlab.Item("Maximum")
                        .Rows(0)("FinalApplChg") = mCalculatedChg
                        .Rows(0)("CalcNoOfEnt") = mTempChargeBase
                    End If
                End With
            End If
            ' On the zero-count path this is the Flat charge or 0.
            FChGForMthsBelowMinBal = mCalculatedChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForMthsBelowMinBal", gModuleName)
        End Try
    End Function

End Class
