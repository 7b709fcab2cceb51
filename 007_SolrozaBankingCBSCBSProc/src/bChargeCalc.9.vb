' Works out a flat-pattern charge for one account from a table of charge slabs. When a periodical
' calculation is running, it also records the chosen slab and the result in the output table.
' FChGForFlat asks fFindSlabOnAmt for the slab whose effective-to date covers the period end,
' using amount zero, and then turns that slab's columns into a charge. fFindSlabOnAmt returns a
' 1-based row position or -1, so the caller subtracts one before indexing. Errors in both are
' rethrown through LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS.Fly.Enums
Imports Solroza.Banking.CBS.CBSProc.DBExecutor
Imports Solroza.Banking.CBS.Fly
Imports System.Configuration

Partial Public Class bChargeCalc
    Inherits BusinessCommon

    Private Function FChGForFlat(pAcNo As Double, pRsSlab As Data.DataTable, _
                         pStartDt As Object, pEndDt As Object) As Decimal

        Dim mRowCnt As Short
        Dim mBlockNo As Double
        Dim mPerUnitCalculated As Double
        Dim mCalculatedCharges As Decimal
        Dim mFinalApplCharges As Decimal
        Dim rrPerSlab As Data.DataRow

        Try
            mCalculatedCharges = 0
            mBlockNo = 0


            ' Amount zero makes the search ignore SlabFrom, so the first row whose EffTo is on or
            ' after pEndDt and whose SlabTo is not negative is chosen. A result of -1 leaves the
            ' charge at zero.
            mRowCnt = fFindSlabOnAmt(0, pEndDt, pRsSlab)
            If mRowCnt <> -1 Then
                rrPerSlab = pRsSlab.Rows(mRowCnt - 1)
                ' A positive Flat value is the whole charge, and Fixed, Minimum and Maximum are
                ' not applied to it.
                If Not IsDBNull(rrPerSlab.Item("Flat")) AndAlso rrPerSlab.Item("Flat") > 0 Then
                    mCalculatedCharges = rrPerSlab.Item("Flat")
                Else
                    ' Without a flat amount, the charge is built from units: mBlockNo is divided
                    ' by BlockNo when BlockNo is positive, and any Free units are then subtracted.
                    If rrPerSlab.Item("BlockNo") > 0 Then
                        mPerUnitCalculated = mBlockNo / rrPerSlab.Item("BlockNo")
                        mPerUnitCalculated = mPerUnitCalculated - IIf(IsDBNull(rrPerSlab.Item("Free")), 0, rrPerSlab.Item("Free"))
                    Else

                        mPerUnitCalculated = mBlockNo
                        mPerUnitCalculated = mPerUnitCalculated - IIf(IsDBNull(rrPerSlab.Item("Free")), 0, rrPerSlab.Item("Free"))
                    End If

                    If rrPerSlab.Item("PerUnitCharge") > 0 Then
                        mPerUnitCalculated = mBlockNo
                        mCalculatedCharges = mPerUnitCalculated * IIf(IsDBNull(rrPerSlab.Item("PerUnitCharge")), _
                            0, rrPerSlab.Item("PerUnitCharge"))
                    End If

                    ' A positive Percentage takes precedence over BlockCharge and replaces any
                    ' per-unit amount. Nothing is recalculated when the unit count is not
                    ' positive.
                    If mPerUnitCalculated > 0 Then
                        If IsDBNull(rrPerSlab.Item("Percentage")) OrElse rrPerSlab.Item("Percentage") <= 0 Then
                            If rrPerSlab.Item("BlockNo") > 0 Then
                                mCalculatedCharges = mPerUnitCalculated * IIf(IsDBNull(rrPerSlab.Item("BlockCharge")), 0, _
                                    rrPerSlab.Item("BlockCharge"))
                            End If
                        Else
                            mCalculatedCharges = mPerUnitCalculated * rrPerSlab.Item("Percentage") / 100
                        End If
                    End If

                    ' Fixed is added before the limits are applied, so it counts toward the
                    ' minimum and the maximum.
                    mCalculatedCharges = mCalculatedCharges + rrPerSlab.Item("Fixed")

                    ' A Minimum or Maximum of zero or less means no limit. Example: a calculated 3
                    ' plus Fixed 5 gives 8. With Minimum 10 the charge becomes 10, and with
                    ' Minimum 0 it stays 8.
                    If mCalculatedCharges < rrPerSlab.Item("Minimum") Then
                        If rrPerSlab.Item("Minimum") > 0 Then
                            mCalculatedCharges = rrPerSlab.Item("Minimum")
                        End If
                    ElseIf mCalculatedCharges > rrPerSlab.Item("Maximum") Then
                        If rrPerSlab.Item("Maximum") > 0 Then
                            mCalculatedCharges = rrPerSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If
            mFinalApplCharges = mCalculatedCharges
            ' Slab details are reported only in periodical mode and only when a slab was found.
            If IsCalForPeriodical = 1 AndAlso rrPerSlab IsNot Nothing Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(mBlockNo), 0, CDec(rrPerSlab.Item("Fixed")), CDec(IIf(IsDBNull(rrPerSlab.Item("Flat")), 0, rrPerSlab.Item("Flat"))), mFinalApplCharges, _
                    CStr(rrPerSlab.Item("PatternNo")), CStr(rrPerSlab.Item("SubPatternNo")), CDec(rrPerSlab.Item("Minimum")), _
                    CDec(rrPerSlab.Item("Maximum")))
                ' Every value here is written into the last row of rsFinalOutPut, after PrintList
                ' has run.
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = rrPerSlab.Item("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = rrPerSlab.Item("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = rrPerSlab.Item("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = rrPerSlab.Item("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = rrPerSlab.Item("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = rrPerSlab.Item("Fixed")
                    ' This excludes Fixed where Fixed was added. For example, a final charge of 55 with Fixed 5 is
                    ' reported as 50.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = IIf(Not IsDBNull(rrPerSlab.Item("Flat")) AndAlso rrPerSlab.Item("Flat") > 0, _
                        mFinalApplCharges, mFinalApplCharges - rrPerSlab.Item("Fixed"))
                    .Rows(.Rows.Count - 1)("MinCharges") = rrPerSlab.Item("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = rrPerSlab.Item("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = mFinalApplCharges
                End With
            End If

            Return mFinalApplCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForFlat", gModuleName)
        End Try
    End Function

    Private Function fFindSlabOnAmt(pAmt As Decimal, pEffTo As Object, RsSlab As Data.DataTable, Optional IsForFlatCharge As Boolean = True) As Short
        Dim mRow As Data.DataRow = Nothing
        Dim mDone As Boolean
        Dim mCnt As Short
        mCnt = 1
        mDone = False
        Try

            ' Rows are scanned in table order and the first match wins, so row order decides
            ' between overlapping slabs. mCnt counts from 1.
            For Each mRow In (RsSlab.Rows)
                If CDate(mRow("EffTo")) >= CDate(pEffTo) Then
                    ' The empty Then branch makes the match test: SlabTo is at least the amount,
                    ' and either SlabFrom is at most the amount or the amount is zero.
                    If Not ((CDec(mRow("SlabTo")) >= pAmt And (CDec(mRow("SlabFrom")) <= pAmt Or pAmt = 0))) Then
                    Else
                        mDone = True
                        fFindSlabOnAmt = mCnt
                        Exit For
                    End If
                End If
                mCnt = mCnt + 1
            Next
            ' When the configured bankshortname equals the value compared here, the single-row
            ' fallback is skipped and an unmatched search stays -1.
            If (System.Configuration.ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "MHC" Then

            Else
                ' Otherwise, a table with exactly one slab returns row 1 even when its dates or
                ' range did not match.
                If RsSlab.Rows.Count = 1 Then
                    mDone = True
                    fFindSlabOnAmt = 1
                End If
            End If
            If mDone = False Then
                fFindSlabOnAmt = -1
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindSlabOnAmt", gModuleName)
        End Try
    End Function


End Class
