' Works out the withdrawal charge for one account amount from a table of charge slabs. It finds
' the matching slab, applies the yearly free-entry allowance, and then uses the slab's flat,
' block, per-unit or percentage rule. A fixed amount is added and the minimum and maximum limits
' are applied. When IsCalForPeriodical is 1, it also prints the result and adds a report row to
' rsFinalOutPut. It relies on class-level state set elsewhere: mvarAcName, mvarOpDt, Startdate and
' rsFinalOutPut.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

#Region "Declarations"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns the charge for one withdrawal amount, or 0 when no slab matches or the yearly
    ''' free entries are not yet used up. The charge is worked out from the matched slab; the report
    ''' row shows the first slab row.
    ''' </summary>
    Private Function FChGForAllWithdrawEntry(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, _
                                             ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, _
                                             Optional ByVal pBrGrade As Integer = 0, Optional ByVal pApplAmtType As Integer = 0, _
                                             Optional ByVal pPLAcNo As Double = 0D, Optional ByVal pYearlyFolioEnt As Integer = 0) As Decimal
        Dim dCData As New dChargeCalc
        Dim dr As DataRow
        Dim mCalcAmt As Double ' Amount On Which Charges Are Calculated
        Dim mAmt As Double ' Withdrawal Amount
        Dim mSlab As Short
        Dim mFixedAdded As Decimal ' Fixed Amount Included In The Charge
        Try
            ' Working copy of the amount; the free-entry step below may replace it before the
            ' charge is computed.
            mAmt = CDbl(pAmt)
            'Find The Withdrawal Amt falls in which Slab
            mSlab = fFindSlabOnAmt(mAmt, pEndDt, pRsSlab, True)

            ' The slab number from fFindSlabOnAmt is 1-based, so each row is read at mSlab - 1; -1
            ' means no slab, and the charge stays 0.
            If mSlab <> -1 Then
                ' With yearly entries given, only entries beyond the slab's Free count are
                ' charged. For example, with Free 10, 12 entries and amount 5: 12 - 5 = 7 < 10, so
                ' mAmt becomes 2 and then 12, and later 12 - 10 = 2 is charged.
                If pYearlyFolioEnt <> 0 Then
                    If pYearlyFolioEnt > Val(pRsSlab.Rows(mSlab - 1)("Free") & "") Then
                        If pYearlyFolioEnt - mAmt < Val(pRsSlab.Rows(mSlab - 1)("Free") & "") Then
                            mAmt = pYearlyFolioEnt - Val(pRsSlab.Rows(mSlab - 1)("Free") & "")
                        End If
                        mAmt = mAmt + Val(pRsSlab.Rows(mSlab - 1)("Free") & "")
                    Else
                        ' Entries within the free allowance drop the slab, so the charge is 0.
                        mSlab = -1
                    End If
                End If
            End If

            If mSlab <> -1 Then
                ' A positive Flat value is the whole charge, with no Fixed part and no minimum or
                ' maximum applied.
                If Not IsDBNull(pRsSlab.Rows(mSlab - 1)("Flat")) AndAlso pRsSlab.Rows(mSlab - 1)("Flat") > 0 Then
                    FChGForAllWithdrawEntry = pRsSlab.Rows(mSlab - 1)("Flat")
                Else
                    If pRsSlab.Rows(mSlab - 1)("BlockNo") > 0 Then
                        ' The amount is turned into a block count less the free blocks. For
                        ' example, 25000 / 1000 = 25, and with Free 5 that leaves 20.
                        mCalcAmt = mAmt / pRsSlab.Rows(mSlab - 1)("BlockNo")

                        mCalcAmt = mCalcAmt - IIf(IsDBNull(pRsSlab.Rows(mSlab - 1)("Free")), 0, pRsSlab.Rows(mSlab - 1)("Free"))
                    Else
                        mCalcAmt = mAmt
                        mCalcAmt = mCalcAmt - IIf(IsDBNull(pRsSlab.Rows(mSlab - 1)("Free")), 0, pRsSlab.Rows(mSlab - 1)("Free"))
                    End If
                    ' A per-unit charge is kept only if no percentage or block rule below replaces
                    ' it.
                    If pRsSlab.Rows(mSlab - 1)("PerUnitCharge") > 0 Then
                        FChGForAllWithdrawEntry = mAmt * IIf(IsDBNull(pRsSlab.Rows(mSlab - 1)("PerUnitCharge")), 0, pRsSlab.Rows(mSlab - 1)("PerUnitCharge"))
                    End If
                    ' When nothing is left after the free part, the charge is the flat value, the
                    ' per-unit value or 0, with no Fixed part and no limits.
                    If mCalcAmt > 0 Then
                        If IsDBNull(pRsSlab.Rows(mSlab - 1)("Percentage")) OrElse pRsSlab.Rows(mSlab - 1)("Percentage") <= 0 Then
                            ' With no percentage and no blocks, the per-unit result, or 0, is
                            ' kept.
                            If pRsSlab.Rows(mSlab - 1)("BlockNo") > 0 Then
                                FChGForAllWithdrawEntry = mCalcAmt * IIf(IsDBNull(pRsSlab.Rows(mSlab - 1)("BlockCharge")), 0, pRsSlab.Rows(mSlab - 1)("BlockCharge"))
                            End If
                        Else
                            ' For example, 20000 at 0.5 percent gives 100.
                            FChGForAllWithdrawEntry = (mCalcAmt * pRsSlab.Rows(mSlab - 1)("Percentage")) / 100
                        End If
                        FChGForAllWithdrawEntry = FChGForAllWithdrawEntry + pRsSlab.Rows(mSlab - 1)("Fixed")
                        ' The Fixed amount is remembered so the report can show the charge without
                        ' it.
                        mFixedAdded = pRsSlab.Rows(mSlab - 1)("Fixed")
                        'Validate Minimum And Maximum Charges
                        If FChGForAllWithdrawEntry < pRsSlab.Rows(mSlab - 1)("Minimum") Then
                            ' A limit applies only when it is positive, so 0 means no limit.
                            If pRsSlab.Rows(mSlab - 1)("Minimum") > 0 Then FChGForAllWithdrawEntry = pRsSlab.Rows(mSlab - 1)("Minimum")
                        ElseIf FChGForAllWithdrawEntry > pRsSlab.Rows(mSlab - 1)("Maximum") Then
                            If pRsSlab.Rows(mSlab - 1)("Maximum") > 0 Then FChGForAllWithdrawEntry = pRsSlab.Rows(mSlab - 1)("Maximum")
                        End If
                    End If
                End If
            End If
            ' The printed line and the report row take the pattern and limit details from the
            ' first slab row, not from the matched slab.
            If IsCalForPeriodical = 1 Then
                'Call Printing 
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, mAmt, pAmt, pRsSlab.Rows(0)("Fixed"), pRsSlab.Rows(0)("Flat"), FChGForAllWithdrawEntry, pRsSlab.Rows(0)("PatternNo"), pRsSlab.Rows(0)("SubPatternNo"), pRsSlab.Rows(0)("Minimum"), pRsSlab.Rows(0)("Maximum"))
                'Inserting Data Into data table rsFinalOutPut For The Purpose Of Printing
                With rsFinalOutPut
                    dr = .NewRow
                    dr("PatternNo") = pRsSlab.Rows(0)("PatternNo") & ""
                    dr("SubPatternNo") = pRsSlab.Rows(0)("SubPatternNo") & ""
                    dr("brGrade") = pBrGrade
                    dr("ApplAmtType") = pApplAmtType
                    dr("Acno") = pAcNo
                    dr("PLAcNo") = pPLAcNo
                    ' The period text is built from the class-level Startdate, not from pStartDt.
                    dr("ChargeDesc") = "Withdrawal Charges For The Period Of " & MonthName(Month(Startdate)) & "-" & VB.Year(Startdate)
                    dr("ChargesNo") = 0
                    dr("EffFrom") = pRsSlab.Rows(0)("EffFrom")
                    dr("EffTo") = pRsSlab.Rows(0)("EffTo")
                    dr("SlabFrom") = pRsSlab.Rows(0)("SlabFrom")
                    dr("SlabTo") = pRsSlab.Rows(0)("SlabTo")
                    dr("FlatCharge") = pRsSlab.Rows(0)("Flat")
                    dr("Fixed") = pRsSlab.Rows(0)("Fixed")
                    ' This is the charge after the limits, less any Fixed added to it.
                    dr("CalculatedCharges") = FChGForAllWithdrawEntry - mFixedAdded
                    dr("MinCharges") = pRsSlab.Rows(0)("Minimum")
                    dr("MaxCharges") = pRsSlab.Rows(0)("Maximum")
                    ' The final charge includes Fixed and the minimum and maximum limits.
                    dr("FinalApplChg") = FChGForAllWithdrawEntry
                    .Rows.Add(dr)
                    dr = Nothing
                End With
            End If
            Exit Function
        Catch exc As Exception
            ' Errors are passed on wrapped with the method name and the module name.
            Throw LANVOVEXError(exc, "FChGForAllWithdrawEntry", gModuleName)
        End Try
    End Function

#End Region

End Class
