' Computes slab-based charges for an account in two ways: from one amount matched to a single
' slab, or as a sum built month by month over a date range. Both get a 1-based slab row from a
' slab finder that returns -1 for no match. They then apply the row's Flat, BlockNo, Free,
' BlockCharge, Fixed, Minimum and Maximum rules. When the class-level IsCalForPeriodical is 1,
' each calls PrintList and writes the slab limits and charges into a row of the shared
' rsFinalOutPut table. Any failure is rethrown through LANVOVEXError, tagged with the function
' name and gModuleName.
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalc : Inherits BusinessCommon

    ''' <summary>
    ''' Charges one amount against the slab it falls in, as of pEndDt; pStartDt, pBaseType,
    ''' pChgBaseType and pIsForChgcalc are not read here.
    ''' </summary>
    Private Function FChGForInterBranchTrnChg(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False) As Decimal
        Dim mChg As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim mBaseAmt As Double
        Dim lBaseType As Double
        Dim lSlabIndex As Short
        Dim mCnt As Integer

        Try
            ' The slab finder returns a 1-based row number, hence every Rows(lSlabIndex - 1)
            ' below; with -1 the charge stays 0.
            lSlabIndex = fFindSlabOnAmtNew(pAmt, pEndDt, pRsSlab, True)  'On As On Date Amount

            If lSlabIndex <> -1 Then
                ' A positive Flat is the whole charge, so Fixed and the Minimum and Maximum limits
                ' are not applied to it.
                If Not IsDBNull(pRsSlab.Rows(lSlabIndex - 1).Item("Flat")) AndAlso pRsSlab.Rows(lSlabIndex - 1).Item("Flat") > 0 Then
                    mChg = pRsSlab.Rows(lSlabIndex - 1).Item("Flat")
                Else
                    If pRsSlab.Rows(lSlabIndex - 1).Item("BlockNo") > 0 Then
                        ' The amount is rounded up to whole blocks before Free blocks are taken
                        ' off, e.g. 25500 with BlockNo 1000 gives 26 blocks, and 21 after Free 5.
                        mBaseAmt = System.Math.Ceiling(pAmt / pRsSlab.Rows(lSlabIndex - 1).Item("BlockNo"))
                        mBaseAmt = mBaseAmt - IIf(IsDBNull(pRsSlab.Rows(lSlabIndex - 1).Item("Free")), 0, pRsSlab.Rows(lSlabIndex - 1).Item("Free"))

                    Else 'Added For TCS 
                        mBaseAmt = CType(pAmt, Double)
                        mBaseAmt = mBaseAmt - IIf(IsDBNull(pRsSlab.Rows(lSlabIndex - 1).Item("Free")), 0, pRsSlab.Rows(lSlabIndex - 1).Item("Free"))
                    End If

                    ' Only a positive base with BlockNo > 0 gets a block charge, so with BlockNo 0
                    ' the charge before Fixed stays 0.
                    If mBaseAmt > 0 Then
                        If pRsSlab.Rows(lSlabIndex - 1).Item("BlockNo") > 0 Then
                            mChg = mBaseAmt * IIf(IsDBNull(pRsSlab.Rows(lSlabIndex - 1).Item("BlockCharge")), 0, pRsSlab.Rows(lSlabIndex - 1).Item("BlockCharge"))
                        End If
                    End If

                    ' Fixed is kept apart in mFixedAdded so the report can show the charge without
                    ' it; e.g. 21 blocks at BlockCharge 2 plus Fixed 10 gives 52, reported as 42.
                    mChg = mChg + pRsSlab.Rows(lSlabIndex - 1).Item("Fixed")
                    mFixedAdded = pRsSlab.Rows(lSlabIndex - 1).Item("Fixed")

                    ' A limit of 0 or less means no limit, so a Minimum of 0 never raises the
                    ' charge and a Maximum of 0 never caps it.
                    If mChg < pRsSlab.Rows(lSlabIndex - 1).Item("Minimum") Then
                        If pRsSlab.Rows(lSlabIndex - 1).Item("Minimum") > 0 Then
                            mChg = pRsSlab.Rows(lSlabIndex - 1).Item("Minimum")
                        End If
                    ElseIf mChg > pRsSlab.Rows(lSlabIndex - 1).Item("Maximum") Then
                        If pRsSlab.Rows(lSlabIndex - 1).Item("Maximum") > 0 Then
                            mChg = pRsSlab.Rows(lSlabIndex - 1).Item("Maximum")
                        End If
                    End If
                End If
            End If

            'when there is no transaction and want to print in balance only

            If IsCalForPeriodical = 1 Then
                ' With no matching slab, PrintList gets zeros for all slab values and only the
                ' charge, which is 0.
                If lSlabIndex = -1 Then
                    PrintList(pAcNo, mvarAcName, mvarOpDt, lBaseType, pAmt, 0, 0, mChg, 0, 0, 0, 0)
                Else
                    PrintList(pAcNo, mvarAcName, mvarOpDt, lBaseType, pAmt, pRsSlab.Rows(lSlabIndex - 1).Item("Fixed"), pRsSlab.Rows(lSlabIndex - 1).Item("Flat"), mChg, _
                    pRsSlab.Rows(lSlabIndex - 1).Item("PatternNo"), pRsSlab.Rows(lSlabIndex - 1).Item("SubPatternNo"), pRsSlab.Rows(lSlabIndex - 1).Item("Minimum"),
                    pRsSlab.Rows(lSlabIndex - 1).Item("Maximum"))
                End If

                ' Without a matching slab the report still shows the limits of the first slab row,
                ' so pRsSlab must hold at least one row.
                Dim lRptRow As DataRow = pRsSlab.Rows(If(lSlabIndex = -1, 0, lSlabIndex - 1))
                With rsFinalOutPut
                    ' The details go into the last row of rsFinalOutPut, so the row for this
                    ' account must already be last when this runs.
                    mCnt = .Rows.Count - 1
                    .Rows(mCnt).Item("EffFrom") = lRptRow.Item("EffFrom")
                    .Rows(mCnt).Item("EffTo") = lRptRow.Item("EffTo")
                    .Rows(mCnt).Item("SlabFrom") = lRptRow.Item("SlabFrom")
                    .Rows(mCnt).Item("SlabTo") = lRptRow.Item("SlabTo")
                    .Rows(mCnt).Item("FlatCharge") = lRptRow.Item("Flat")
                    .Rows(mCnt).Item("Fixed") = lRptRow.Item("Fixed")
                    ' The reported calculated charge leaves out any Fixed added, while
                    ' FinalApplChg includes it.
                    .Rows(mCnt).Item("CalculatedCharges") = mChg - mFixedAdded
                    .Rows(mCnt).Item("MinCharges") = lRptRow.Item("Minimum")
                    .Rows(mCnt).Item("MaxCharges") = lRptRow.Item("Maximum")
                    .Rows(mCnt).Item("FinalApplChg") = mChg
                End With

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForInterBranchTrnChg", gModuleName)
        End Try

        ' A failure rethrows from the Catch, so only a completed calculation returns.
        Return mChg
    End Function
    ''' <summary>
    ''' Sums charges over pStartDt to pEndDt one calendar month at a time; the base for each month
    ''' is either the given pChgBaseType or the value from GetNoOfMthsBelowMinAmt.
    ''' </summary>
    Private Function FChGForMthsBelowMinBalForSingleVch(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pPerMonthChgReq As Boolean = False) As Decimal
        Dim mLoopSDt As Date
        Dim mLoopEDt As Date
        Dim mSlabNo As Short
        Dim mTmpChg As Decimal
        Dim lSlabRow As DataRow
        Dim mChg As Decimal
        Dim mFixedAdded As Decimal ' Fixed amounts included in the charge
        Dim mCnt As Integer
        Dim lChkMinBal As Decimal
        Dim lBaseType As Double
        Dim mBaseAmt As Double

        Try
            mLoopSDt = pStartDt
            ' The first window runs from the start date to the end of its month, cut short at
            ' pEndDt.
            mLoopEDt = New Date(mLoopSDt.Year, mLoopSDt.Month, Date.DaysInMonth(mLoopSDt.Year, mLoopSDt.Month))
            If mLoopEDt > CDate(pEndDt) Then
                mLoopEDt = pEndDt
            End If
            ' A start on the 15th and an end on the 10th two months later give three windows; if
            ' pEndDt is the 1st of a month, that month gets no window because its start is not
            ' before pEndDt.
            Do While mLoopSDt < CDate(pEndDt)
                ' A missing, null or zero pChgBaseType means the base is worked out per month
                ' window; otherwise the same given value is used for every month.
                If IsNothing(pChgBaseType) = True Then
                    lBaseType = GetNoOfMthsBelowMinAmt(pAcNo, mLoopSDt, mLoopEDt, lChkMinBal, pPerMonthChgReq, True)
                ElseIf IsDBNull(pChgBaseType) = True OrElse pChgBaseType = 0 Then   'Changes For CBS 2.0
                    lBaseType = GetNoOfMthsBelowMinAmt(pAcNo, mLoopSDt, mLoopEDt, lChkMinBal, pPerMonthChgReq, True)
                Else
                    lBaseType = pChgBaseType
                End If
                ' A zero base adds nothing to mChg, but it makes the first slab row the row the
                ' report uses.
                If lBaseType = 0 Then
                    mTmpChg = 0
                    lSlabRow = pRsSlab.Rows(0)
                    If Not IsDBNull(lSlabRow.Item("Flat")) AndAlso lSlabRow.Item("Flat") > 0 Then
                        mTmpChg = lSlabRow.Item("Flat")
                    End If
                Else
                    ' The slab is matched 0.1 below lChkMinBal, so a balance exactly on a slab's
                    ' lower bound counts as being in the slab below it. All lookups use pEndDt as
                    ' the effective date, not the month end.
                    If CheckTrnExists Then
                        'Changes For CBS 2.0
                        mSlabNo = fFindSlabOnAmt(lChkMinBal - 0.1, pEndDt, pRsSlab, True)
                    ElseIf CheckOnlyWithBal Then
                        mSlabNo = fFindSlabOnAmt(lChkMinBal, pEndDt, pRsSlab, True)
                    Else
                        mSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
                    End If
                    ' A month with no matching slab adds nothing; the next month follows.
                    If mSlabNo = -1 Then GoTo NextMonth
                    mTmpChg = 0
                    lSlabRow = pRsSlab.Rows(mSlabNo - 1)
                    If Not IsDBNull(lSlabRow.Item("Flat")) AndAlso lSlabRow.Item("Flat") > 0 Then
                        mTmpChg = lSlabRow.Item("Flat")
                    Else
                        If lSlabRow.Item("BlockNo") > 0 Then
                            ' Unlike the single-amount charge, the base is not rounded up here, so
                            ' a base of 3 with BlockNo 2 gives 1.5 blocks.
                            mBaseAmt = (lBaseType) / lSlabRow.Item("BlockNo")
                            mBaseAmt = mBaseAmt - IIf(IsDBNull(lSlabRow.Item("Free")), 0, lSlabRow.Item("Free"))
                        Else 'Added For TCS
                            mBaseAmt = lBaseType
                            mBaseAmt = mBaseAmt - IIf(IsDBNull(lSlabRow.Item("Free")), 0, lSlabRow.Item("Free"))
                        End If
                        ' The per-unit charge uses the base before Free is taken off. A block or
                        ' percentage charge below replaces it whenever the base after Free is
                        ' positive.
                        If Not IsDBNull(lSlabRow.Item("PerUnitCharge")) AndAlso lSlabRow.Item("PerUnitCharge") > 0 Then
                            mTmpChg = lBaseType * IIf(IsDBNull(lSlabRow.Item("PerUnitCharge")), 0, lSlabRow.Item("PerUnitCharge")) 'ADDED FOR EQT_NEW
                        End If
                        If mBaseAmt > 0 Then
                            ' A positive Percentage overrides the block charge, e.g. base 2 at 10
                            ' percent gives 0.2 before Fixed.
                            If IsDBNull(lSlabRow.Item("Percentage")) OrElse lSlabRow.Item("Percentage") <= 0 Then
                                If lSlabRow.Item("BlockNo") > 0 Then
                                    mTmpChg = mBaseAmt * IIf(IsDBNull(lSlabRow.Item("BlockCharge")), 0, lSlabRow.Item("BlockCharge"))
                                End If
                            Else
                                mTmpChg = (mBaseAmt * lSlabRow.Item("Percentage")) / 100
                            End If
                            ' Fixed and the limits apply only when the base after Free is
                            ' positive; a Minimum or Maximum of 0 or less is ignored.
                            mTmpChg = mTmpChg + lSlabRow.Item("Fixed")
                            mFixedAdded = mFixedAdded + lSlabRow.Item("Fixed")
                            If mTmpChg < lSlabRow.Item("Minimum") Then
                                If lSlabRow.Item("Minimum") > 0 Then
                                    mTmpChg = lSlabRow.Item("Minimum")
                                End If
                            ElseIf mTmpChg > lSlabRow.Item("Maximum") Then
                                If lSlabRow.Item("Maximum") > 0 Then
                                    mTmpChg = lSlabRow.Item("Maximum")
                                End If
                            End If
                        End If
                    End If
                    ' A month that matched a slab adds its own clamped charge, so the limits apply
                    ' per month and not to the total.
                    mChg = mChg + mTmpChg
                End If
NextMonth:
                ' Later windows always start on the 1st, so only the first window may begin
                ' mid-month.
                mLoopSDt = mLoopSDt.AddMonths(1)
                mLoopSDt = New Date(mLoopSDt.Year, mLoopSDt.Month, 1)
                mLoopEDt = New Date(mLoopSDt.Year, mLoopSDt.Month, Date.DaysInMonth(mLoopSDt.Year, mLoopSDt.Month))
                If mLoopEDt > CDate(pEndDt) Then
                    mLoopEDt = pEndDt
                End If
            Loop
            mTmpChg = mChg
            If IsCalForPeriodical = 1 Then
                ' The report uses the slab row of the last month processed, or the first row if
                ' none was picked. lBaseType is likewise the last month's base.
                If lSlabRow Is Nothing Then lSlabRow = pRsSlab.Rows(0)
                PrintList(pAcNo, mvarAcName, mvarOpDt, lBaseType, pAmt, lSlabRow.Item("Fixed"), lSlabRow.Item("Flat"), mTmpChg,
                lSlabRow.Item("PatternNo"), lSlabRow.Item("SubPatternNo"), lSlabRow.Item("Minimum"), lSlabRow.Item("Maximum"))

                With rsFinalOutPut
                    ' Only a call made for charge calculation writes to the last output row; any
                    ' other call overwrites the first row.
                    If pIsForChgcalc = True Then
                        mCnt = .Rows.Count - 1
                    Else
                        mCnt = 0
                    End If
                    .Rows(mCnt).Item("EffFrom") = lSlabRow.Item("EffFrom")
                    .Rows(mCnt).Item("EffTo") = lSlabRow.Item("EffTo")
                    .Rows(mCnt).Item("SlabFrom") = lSlabRow.Item("SlabFrom")
                    .Rows(mCnt).Item("SlabTo") = lSlabRow.Item("SlabTo")
                    .Rows(mCnt).Item("FlatCharge") = lSlabRow.Item("Flat")
                    .Rows(mCnt).Item("Fixed") = lSlabRow.Item("Fixed")
                    ' mFixedAdded adds up Fixed for each month it was applied, so
                    ' CalculatedCharges leaves out every one of them.
                    .Rows(mCnt).Item("CalculatedCharges") = mChg - mFixedAdded
                    .Rows(mCnt).Item("MinCharges") = lSlabRow.Item("Minimum")
                    .Rows(mCnt).Item("MaxCharges") = lSlabRow.Item("Maximum")
                    .Rows(mCnt).Item("FinalApplChg") = mChg
                End With

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForMthsBelowMinBalForSingleVch", gModuleName)
        End Try
        ' mTmpChg was set to the total in mChg after the loop, so the sum over all months is
        ' returned.
        Return mTmpChg
    End Function

End Class
