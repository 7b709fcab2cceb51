' Works out period charges for an account from a DataTable of charge slabs, for cash deposits,
' cash withdrawals and all withdrawals. Each function gets a base figure (a count, a supplied
' value or a total amount), then picks a slab row with fFindSlabOnAmt. It applies that row's Flat
' rate, or its block, per-unit or percentage rules plus Fixed, bounded by Minimum and Maximum.
' When the shared IsCalForPeriodical flag is 1, it appends an output row through PrintList and
' then fills that newest row of rsFinalOutPut. Any exception is rethrown through LANVOVEXError
' with the function name and gModuleName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Partial Public Class bChargeCalc
    Inherits BusinessCommon
    'This is main class for calculation of various charges
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargeCalc"

    ''' <summary>
    ''' Returns 0 when no slab matches, because mFinalCharges is never assigned in that case.
    ''' pBaseType is not read in this function.
    ''' </summary>
    Private Function FChGForCashDeposit(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        'This function is used to calculate No of Deposit charges
        Try

            Dim objChargeCalc As New dChargeCalc()
            Dim NoOfCashDeposit As Double
            Dim lBlockNo As Double
            Dim mFinalCharges As Decimal
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge
            Dim lSlabNo As Short
            Dim rsTempSlab As DataRow

            'Find Actual No of Deposit in given Date Range
            If IsNothing(pChgBaseType) Then
                NoOfCashDeposit = FindNoOfCashDeposits(pAcNo, pStartDt, pEndDt)
            Else
                ' A DBNull or zero pChgBaseType falls back to counting deposits in the date range.
                ' Any other value is used directly as the deposit count.
                If IsDBNull(pChgBaseType) = True OrElse pChgBaseType = 0 Then
                    NoOfCashDeposit = FindNoOfCashDeposits(pAcNo, pStartDt, pEndDt)
                Else
                    NoOfCashDeposit = CDbl(pChgBaseType)
                End If
            End If
            ' The slab is chosen by the transaction amount pAmt, not by the deposit count.
            lSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            If lSlabNo <> -1 Then
                ' fFindSlabOnAmt gives a 1-based slab number, or -1 for no match. With -1,
                ' rsTempSlab stays Nothing, so the periodic row below is skipped as well.
                rsTempSlab = pRsSlab.Rows(lSlabNo - 1)
                'If flat given the get the flat ,and exit Function
                If Not IsDBNull(rsTempSlab.Item("Flat")) AndAlso rsTempSlab.Item("Flat") > 0 Then
                    ' A positive Flat value replaces every other rule, including Fixed, Minimum
                    ' and Maximum, and mFixedAdded stays 0.
                    mFinalCharges = rsTempSlab.Item("Flat")
                Else
                    'find Block of Each deposit
                    If rsTempSlab.Item("BlockNo") > 0 Then
                        ' lBlockNo is a Double, so partial blocks count. For example, 25 deposits
                        ' with BlockNo 10 and Free 1 give 2.5 - 1 = 1.5 chargeable blocks.
                        lBlockNo = NoOfCashDeposit / rsTempSlab.Item("BlockNo")
                        lBlockNo = lBlockNo - IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    Else
                        ' With no block size, each unit is a block, so 8 deposits with Free 3
                        ' leave 5 chargeable units.
                        lBlockNo = NoOfCashDeposit
                        lBlockNo -= IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    End If
                    If rsTempSlab.Item("PerUnitCharge") > 0 Then
                        ' The per-unit charge multiplies the full count, without taking off Free
                        ' units. For example, 8 deposits at PerUnitCharge 2 give 16.
                        mFinalCharges = NoOfCashDeposit * IIf(IsDBNull(rsTempSlab.Item("PerUnitCharge")), 0, rsTempSlab.Item("PerUnitCharge"))
                    End If
                    ' When free units cover the whole count, no charge beyond a per-unit amount is
                    ' made, not even Fixed or Minimum.
                    If lBlockNo > 0 Then
                        ' This value replaces the per-unit charge whenever BlockNo is positive or
                        ' Percentage is positive. With neither, the per-unit amount from above is
                        ' kept.
                        If IsDBNull(rsTempSlab.Item("Percentage")) OrElse rsTempSlab.Item("Percentage") <= 0 Then
                            If rsTempSlab.Item("BlockNo") > 0 Then
                                ' Continuing the block example, 1.5 blocks at BlockCharge 50 give
                                ' 75.
                                mFinalCharges = lBlockNo * IIf(IsDBNull(rsTempSlab.Item("BlockCharge")), 0, rsTempSlab.Item("BlockCharge"))
                            End If
                        Else
                            'Apply percentage charges
                            mFinalCharges = lBlockNo * rsTempSlab.Item("Percentage") / 100
                        End If
                        ' Fixed is added before the limits are applied, so Minimum and Maximum
                        ' bound the total that includes Fixed. For example, 75 + Fixed 10 = 85,
                        ' and a Minimum of 100 then raises it to 100.
                        mFinalCharges += rsTempSlab.Item("Fixed")
                        mFixedAdded = rsTempSlab.Item("Fixed")
                        ' Maximum is tested only when the charge is not below Minimum. A zero
                        ' Minimum or Maximum leaves that side unbounded.
                        If mFinalCharges < rsTempSlab.Item("Minimum") Then
                            If rsTempSlab.Item("Minimum") > 0 Then mFinalCharges = rsTempSlab.Item("Minimum")
                        Else
                            If mFinalCharges > rsTempSlab.Item("Maximum") AndAlso rsTempSlab.Item("Maximum") > 0 Then mFinalCharges = rsTempSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If

            If IsCalForPeriodical = 1 AndAlso rsTempSlab IsNot Nothing Then
                ' A periodic row is listed only when a slab matched. CInt rounds a fractional
                ' count to the nearest even integer.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(NoOfCashDeposit), pAmt, rsTempSlab.Item("Fixed"), rsTempSlab.Item("Flat"), mFinalCharges, rsTempSlab.Item("PatternNo"), rsTempSlab.Item("SubPatternNo"), rsTempSlab.Item("Minimum"), rsTempSlab.Item("Maximum"))
                ' PrintList must run first, because every assignment below targets the last row of
                ' rsFinalOutPut, which is taken to be the row just added.
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1).Item("EffFrom") = rsTempSlab.Item("EffFrom")
                    .Rows(.Rows.Count - 1).Item("EffTo") = rsTempSlab.Item("EffTo")
                    .Rows(.Rows.Count - 1).Item("SlabFrom") = rsTempSlab.Item("SlabFrom")
                    .Rows(.Rows.Count - 1).Item("SlabTo") = rsTempSlab.Item("SlabTo")
                    .Rows(.Rows.Count - 1).Item("FlatCharge") = rsTempSlab.Item("Flat")
                    .Rows(.Rows.Count - 1).Item("Fixed") = rsTempSlab.Item("Fixed")
                    ' CalculatedCharges leaves out any Fixed added, while FinalApplChg keeps it.
                    .Rows(.Rows.Count - 1).Item("CalculatedCharges") = mFinalCharges - mFixedAdded
                    .Rows(.Rows.Count - 1).Item("MinCharges") = rsTempSlab.Item("Minimum")
                    .Rows(.Rows.Count - 1).Item("MaxCharges") = rsTempSlab.Item("Maximum")
                    .Rows(.Rows.Count - 1).Item("FinalApplChg") = mFinalCharges
                End With
            End If
            ' The returned value includes Fixed and the Minimum/Maximum limits, and matches
            ' FinalApplChg in the periodic row.
            Return mFinalCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForCashDeposit", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Works like FChGForCashDeposit, except that pChgBaseType can switch the base to the total
    ''' cash-withdrawal amount, which then also selects the slab.
    ''' </summary>
    Private Function FChGForCashWithdrawal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        'This function is used to calculate No of Withdrawal charges
        Try

            Dim lNoOfCashWithdrawal As Double
            Dim lBlockNo As Double
            Dim mFinalCharges As Decimal
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge
            Dim rsTempSlab As DataRow
            Dim lSlabNo As Short

            'Find Actual No of Withdrawal in given Date Range
            If IsNothing(pChgBaseType) Then
                lNoOfCashWithdrawal = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            Else
                If IsDBNull(pChgBaseType) = True OrElse pChgBaseType = 0 Then
                    lNoOfCashWithdrawal = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
                ElseIf pChgBaseType = ChgCalBaseTypeEnum.CashWDTotAmount Then
                    lNoOfCashWithdrawal = FindTotalCashWithdrawals(pAcNo, pStartDt, pEndDt, False)
                Else
                    ' Any other non-zero pChgBaseType is taken as the withdrawal count itself.
                    lNoOfCashWithdrawal = pChgBaseType
                End If
            End If
            ' In total-amount mode the slab is matched on the withdrawn total. Otherwise it is
            ' matched on pAmt, as for deposits.
            If Not IsDBNull(pChgBaseType) AndAlso pChgBaseType = ChgCalBaseTypeEnum.CashWDTotAmount Then
                lSlabNo = fFindSlabOnAmt(lNoOfCashWithdrawal, pEndDt, pRsSlab, True)
            Else
                lSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If

            If lSlabNo <> -1 Then
                rsTempSlab = pRsSlab.Rows(lSlabNo - 1)
                'If flat given the get the flat ,and exit Function
                If Not IsDBNull(rsTempSlab.Item("Flat")) AndAlso rsTempSlab.Item("Flat") > 0 Then
                    mFinalCharges = rsTempSlab.Item("Flat")
                Else
                    'find Block of Each Withdrawal
                    If rsTempSlab.Item("BlockNo") > 0 Then
                        ' In total-amount mode, blocks are amount bands. For example, a total of
                        ' 25000 with BlockNo 5000 and Free 2 gives 5 - 2 = 3 blocks, and at
                        ' BlockCharge 20 that is 60.
                        lBlockNo = lNoOfCashWithdrawal / rsTempSlab.Item("BlockNo")
                        lBlockNo = lBlockNo - IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    Else
                        lBlockNo = lNoOfCashWithdrawal
                        lBlockNo -= IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    End If
                    If rsTempSlab.Item("PerUnitCharge") > 0 Then
                        ' In total-amount mode, the per-unit charge multiplies the whole amount,
                        ' not a count.
                        mFinalCharges = lNoOfCashWithdrawal * IIf(IsDBNull(rsTempSlab.Item("PerUnitCharge")), 0, rsTempSlab.Item("PerUnitCharge"))
                    End If
                    If lBlockNo > 0 Then
                        If IsDBNull(rsTempSlab.Item("Percentage")) OrElse rsTempSlab.Item("Percentage") <= 0 Then
                            If rsTempSlab.Item("BlockNo") > 0 Then
                                mFinalCharges = lBlockNo * IIf(IsDBNull(rsTempSlab.Item("BlockCharge")), 0, rsTempSlab.Item("BlockCharge"))
                            End If
                        Else
                            'Apply percentage charges
                            mFinalCharges = lBlockNo * rsTempSlab.Item("Percentage") / 100
                        End If
                        ' As for deposits, Fixed is counted inside the Minimum/Maximum limits, and
                        ' it is added only when some blocks remain after Free.
                        mFinalCharges += rsTempSlab.Item("Fixed")
                        mFixedAdded = rsTempSlab.Item("Fixed")
                        If mFinalCharges < rsTempSlab.Item("Minimum") Then
                            If rsTempSlab.Item("Minimum") > 0 Then mFinalCharges = rsTempSlab.Item("Minimum")
                        Else
                            If mFinalCharges > rsTempSlab.Item("Maximum") AndAlso rsTempSlab.Item("Maximum") > 0 Then mFinalCharges = rsTempSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If
            If IsCalForPeriodical = 1 AndAlso rsTempSlab IsNot Nothing Then
                ' Fixed, Flat, pattern numbers and limits passed to PrintList come from the
                ' table's first slab row. The assignments below then write the matched slab's
                ' values into the same output row. CInt raises OverflowException for a total
                ' beyond the Integer range, and the Catch rethrows it.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(lNoOfCashWithdrawal), pAmt, pRsSlab.Rows(0).Item("Fixed"), pRsSlab.Rows(0).Item("Flat"), mFinalCharges, pRsSlab.Rows(0).Item("PatternNo"), pRsSlab.Rows(0).Item("SubPatternNo"), pRsSlab.Rows(0).Item("Minimum"), pRsSlab.Rows(0).Item("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1).Item("EffFrom") = rsTempSlab.Item("EffFrom")
                    .Rows(.Rows.Count - 1).Item("EffTo") = rsTempSlab.Item("EffTo")
                    .Rows(.Rows.Count - 1).Item("SlabFrom") = rsTempSlab.Item("SlabFrom")
                    .Rows(.Rows.Count - 1).Item("SlabTo") = rsTempSlab.Item("SlabTo")
                    .Rows(.Rows.Count - 1).Item("FlatCharge") = rsTempSlab.Item("Flat")
                    .Rows(.Rows.Count - 1).Item("Fixed") = rsTempSlab.Item("Fixed")
                    ' CalculatedCharges is the final charge less any Fixed added. For example, a
                    ' Minimum of 100 with Fixed 10 records 90.
                    .Rows(.Rows.Count - 1).Item("CalculatedCharges") = mFinalCharges - mFixedAdded
                    .Rows(.Rows.Count - 1).Item("MinCharges") = rsTempSlab.Item("Minimum")
                    .Rows(.Rows.Count - 1).Item("MaxCharges") = rsTempSlab.Item("Maximum")
                    .Rows(.Rows.Count - 1).Item("FinalApplChg") = mFinalCharges
                End With
            End If
            ' Returns 0 when no slab matched, or when Flat is absent and no per-unit, block or
            ' percentage rule produced a charge.
            Return mFinalCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForCashWithdrawal", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Charges on the total withdrawn in the date range, which FindTotalCashWithdrawals gives with
    ''' its last argument True. Neither pBaseType nor pChgBaseType changes the result.
    ''' </summary>
    Private Function FChGForAllWithdrawal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Try

            Dim lNoOfCashWithdrawal As Double
            Dim lBlockNo As Double
            Dim mFinalCharges As Decimal
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge
            Dim rsTempSlab As DataRow
            Dim lSlabNo As Short
            'Find total Withdrawal amount in given Date Range
            lNoOfCashWithdrawal = FindTotalCashWithdrawals(pAcNo, pStartDt, pEndDt, True)
            ' The slab is always matched on the period total. pAmt is used only for the periodic
            ' output row.
            lSlabNo = fFindSlabOnAmt(lNoOfCashWithdrawal, pEndDt, pRsSlab, True)
            If lSlabNo <> -1 Then
                rsTempSlab = pRsSlab.Rows(lSlabNo - 1)
                'If flat given the get the flat ,and exit Function
                If Not IsDBNull(rsTempSlab.Item("Flat")) AndAlso rsTempSlab.Item("Flat") > 0 Then
                    mFinalCharges = rsTempSlab.Item("Flat")
                Else
                    'find Block of Each Withdrawal
                    If rsTempSlab.Item("BlockNo") > 0 Then
                        ' Here a block is an amount band of the total. For example, 30000
                        ' withdrawn with BlockNo 10000 and Free 1 gives 2 chargeable blocks.
                        lBlockNo = lNoOfCashWithdrawal / rsTempSlab.Item("BlockNo")
                        lBlockNo = lBlockNo - IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    Else
                        ' With no block size, Free is an amount taken off the total. For example,
                        ' 50000 with Free 10000 at Percentage 0.5 gives 40000 × 0.5 / 100 = 200
                        ' before Fixed.
                        lBlockNo = lNoOfCashWithdrawal
                        lBlockNo -= IIf(IsDBNull(rsTempSlab.Item("Free")), 0, rsTempSlab.Item("Free"))
                    End If
                    ' The per-unit rate applies to the whole withdrawn amount, and is replaced
                    ' below when BlockNo or Percentage is positive.
                    If rsTempSlab.Item("PerUnitCharge") > 0 Then
                        mFinalCharges = lNoOfCashWithdrawal * IIf(IsDBNull(rsTempSlab.Item("PerUnitCharge")), 0, rsTempSlab.Item("PerUnitCharge"))
                    End If
                    If lBlockNo > 0 Then
                        If IsDBNull(rsTempSlab.Item("Percentage")) OrElse rsTempSlab.Item("Percentage") <= 0 Then
                            If rsTempSlab.Item("BlockNo") > 0 Then
                                mFinalCharges = lBlockNo * IIf(IsDBNull(rsTempSlab.Item("BlockCharge")), 0, rsTempSlab.Item("BlockCharge"))
                            End If
                        Else
                            'Apply percentage charges
                            mFinalCharges = lBlockNo * rsTempSlab.Item("Percentage") / 100
                        End If
                        ' As in the other two functions, Fixed is added only when some of the
                        ' total remains after Free, and it is counted inside the limits.
                        mFinalCharges += rsTempSlab.Item("Fixed")
                        mFixedAdded = rsTempSlab.Item("Fixed")
                        If mFinalCharges < rsTempSlab.Item("Minimum") Then
                            If rsTempSlab.Item("Minimum") > 0 Then mFinalCharges = rsTempSlab.Item("Minimum")
                        Else
                            If mFinalCharges > rsTempSlab.Item("Maximum") AndAlso rsTempSlab.Item("Maximum") > 0 Then mFinalCharges = rsTempSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If
            If IsCalForPeriodical = 1 AndAlso rsTempSlab IsNot Nothing Then
                ' The count column receives CInt of the withdrawn total, and the slab details
                ' again come from the table's first row.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(lNoOfCashWithdrawal), pAmt, pRsSlab.Rows(0).Item("Fixed"), pRsSlab.Rows(0).Item("Flat"), mFinalCharges, pRsSlab.Rows(0).Item("PatternNo"), pRsSlab.Rows(0).Item("SubPatternNo"), pRsSlab.Rows(0).Item("Minimum"), pRsSlab.Rows(0).Item("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1).Item("EffFrom") = rsTempSlab.Item("EffFrom")
                    .Rows(.Rows.Count - 1).Item("EffTo") = rsTempSlab.Item("EffTo")
                    .Rows(.Rows.Count - 1).Item("SlabFrom") = rsTempSlab.Item("SlabFrom")
                    .Rows(.Rows.Count - 1).Item("SlabTo") = rsTempSlab.Item("SlabTo")
                    .Rows(.Rows.Count - 1).Item("FlatCharge") = rsTempSlab.Item("Flat")
                    .Rows(.Rows.Count - 1).Item("Fixed") = rsTempSlab.Item("Fixed")
                    .Rows(.Rows.Count - 1).Item("CalculatedCharges") = mFinalCharges - mFixedAdded
                    .Rows(.Rows.Count - 1).Item("MinCharges") = rsTempSlab.Item("Minimum")
                    .Rows(.Rows.Count - 1).Item("MaxCharges") = rsTempSlab.Item("Maximum")
                    .Rows(.Rows.Count - 1).Item("FinalApplChg") = mFinalCharges
                End With
            End If
            ' The result is the limited charge including Fixed, or 0 when no slab matched.
            Return mFinalCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForAllWithdrawal", gModuleName)
        End Try
    End Function

End Class
