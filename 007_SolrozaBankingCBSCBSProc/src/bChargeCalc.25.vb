' Works out a withdrawal charge for one account from a table of charge slabs. It picks the slab
' that covers the amount and, when given a yearly entry count, first limits the amount to entries
' past the free allowance. It then applies a flat, per-unit, block or percentage rate, plus Fixed,
' Minimum and Maximum adjustments. When the instance is flagged for periodical calculation, the
' figures also go to PrintList and into a new row of the shared rsFinalOutPut table, which must
' already have every column written here.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bChargeCalc
    Inherits BusinessCommon
    ''' <summary>
    ''' Returns 0 when no slab matches. The charge is worked out from the matched slab; the report
    ''' row shows the first row of pRsSlab.
    ''' </summary>
    Private Function FChGForAllWithdrawEntry(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As _
     DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal _
     pChgBaseType As Object = Nothing, Optional ByVal pBrGrade As Integer = Nothing, Optional ByVal pApplAmtType As _
     Integer = Nothing, Optional ByVal pPLAcNo As Double = Nothing, Optional ByVal pYearlyFolioEnt As _
     Integer = Nothing) As Decimal
        Dim dCalc As dChargeCalc = New dChargeCalc 'dal object
        Dim ChargeAmt As Decimal
        ' FixedAdded stays zero on paths that never add Fixed (a flat slab or a non-positive
        ' chargeable amount), so CalculatedCharges equals the final charge there.
        Dim FixedAdded As Decimal ' Fixed amount included in the charge

        Try
            Dim ChargeableAmt As Double, loanBalAmt As Double, RowIndex As Short
            Dim NewRowsFinOutPutApplied As DataRow

            loanBalAmt = CType(pAmt, Double)
            ' The returned index is used as one-based, since every slab read uses RowIndex - 1; -1
            ' means no slab covers the amount.
            RowIndex = fFindSlabOnAmt(loanBalAmt, pEndDt, pRsSlab, True)
            If RowIndex <> -1 Then
                ' The amount becomes Free plus the lesser of pAmt and the entries beyond Free, so
                ' the later Free subtraction leaves only entries past the allowance. With Free 10
                ' and 15 entries, pAmt 8 gives 15 - 8 = 7 < 10, so the amount becomes 5 then 15
                ' (chargeable 5); pAmt 3 gives 13 (chargeable 3).
                If (pYearlyFolioEnt <> 0) Then
                    If (pYearlyFolioEnt > Val(pRsSlab.Rows(RowIndex - 1).Item("Free") & "")) Then
                        If (pYearlyFolioEnt - loanBalAmt < Val(pRsSlab.Rows(RowIndex - 1).Item("Free") & "")) Then
                            loanBalAmt = pYearlyFolioEnt - Val(pRsSlab.Rows(RowIndex - 1).Item("Free") & "")
                        End If
                        loanBalAmt = loanBalAmt + Val(pRsSlab.Rows(RowIndex - 1).Item("Free") & "")
                    Else
                        ' At or under the free allowance no slab is used, and the charge stays
                        ' zero.
                        RowIndex = -1
                    End If
                End If

                If RowIndex <> -1 Then
                    ' A positive Flat amount wins outright; no Fixed, Minimum or Maximum is
                    ' applied to it.
                    If Not IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("Flat")) AndAlso pRsSlab.Rows(RowIndex - 1).Item("Flat") > 0 Then
                        ChargeAmt = CType(pRsSlab.Rows(RowIndex - 1).Item("Flat"), Decimal)
                    Else
                        ' With a positive BlockNo the amount is counted in blocks before Free is
                        ' taken off, so 25000 with BlockNo 1000 and Free 3 gives 25 - 3 = 22
                        ' chargeable blocks.
                        If pRsSlab.Rows(RowIndex - 1).Item("BlockNo") > 0 Then
                            ChargeableAmt = loanBalAmt / pRsSlab.Rows(RowIndex - 1).Item("BlockNo")
                            ChargeableAmt = ChargeableAmt - IIf(IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("Free")), 0, pRsSlab.Rows(RowIndex - 1).Item("Free"))
                        Else
                            ChargeableAmt = loanBalAmt : ChargeableAmt = ChargeableAmt - IIf(IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("Free")), 0, pRsSlab.Rows(RowIndex - 1).Item("Free"))
                        End If

                        ' The per-unit charge uses the full amount, not the amount net of Free,
                        ' and stands unless a block or percentage rate below replaces it.
                        If pRsSlab.Rows(RowIndex - 1).Item("PerUnitCharge") > 0 Then
                            ChargeAmt = loanBalAmt * IIf(IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("PerUnitCharge")), 0, pRsSlab.Rows(RowIndex - 1).Item("PerUnitCharge"))
                        End If

                        ' When nothing remains after Free, the charge keeps whatever the per-unit
                        ' step set (or zero), with no Fixed and no limits.
                        If ChargeableAmt > 0 Then
                            If IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("Percentage")) OrElse pRsSlab.Rows(RowIndex - 1).Item("Percentage") <= 0 Then
                                If pRsSlab.Rows(RowIndex - 1).Item("BlockNo") > 0 Then
                                    ' Continuing the block example, BlockCharge 2 gives 22 * 2 =
                                    ' 44; without a positive BlockNo the per-unit result is kept.
                                    ChargeAmt = ChargeableAmt * IIf(IsDBNull(pRsSlab.Rows(RowIndex - 1).Item("BlockCharge")), 0, pRsSlab.Rows(RowIndex - 1).Item("BlockCharge")) 'ChargeCalculationFor Slab
                                End If
                            Else
                                ' For example, 25000 with Free 5000 and Percentage 1 gives 20000 *
                                ' 1 / 100 = 200.
                                ChargeAmt = ChargeableAmt * pRsSlab.Rows(RowIndex - 1).Item("Percentage") / 100
                            End If
                            ' Fixed is added before the limits are checked, so Fixed 10 turns 200
                            ' into 210 and 44 into 54.
                            ChargeAmt = ChargeAmt + pRsSlab.Rows(RowIndex - 1).Item("Fixed")
                            FixedAdded = pRsSlab.Rows(RowIndex - 1).Item("Fixed")
                            ' Minimum is checked first, and each bound applies only when positive;
                            ' with Minimum 50 and Maximum 500, both 210 and 54 stand.
                            If ChargeAmt < pRsSlab.Rows(RowIndex - 1).Item("Minimum") Then
                                If pRsSlab.Rows(RowIndex - 1).Item("Minimum") > 0 Then ChargeAmt = pRsSlab.Rows(RowIndex - 1).Item("Minimum")
                            ElseIf ChargeAmt > pRsSlab.Rows(RowIndex - 1).Item("Maximum") Then
                                If pRsSlab.Rows(RowIndex - 1).Item("Maximum") > 0 Then ChargeAmt = pRsSlab.Rows(RowIndex - 1).Item("Maximum")
                            End If
                        End If
                    End If
                End If
            End If
            ' This step reads Rows(0), so pRsSlab needs at least one row even when no slab matched
            ' or the charge is zero.
            If Me.IsCalForPeriodical = 1 Then
                ' PrintList receives the amount rounded to an integer, after any yearly-entry
                ' adjustment, alongside the original pAmt.
                PrintList(pAcNo, Me.mvarAcName, Me.mvarOpDt, CInt(loanBalAmt), pAmt, CDec(pRsSlab.Rows(0).Item("Fixed")), CDec(IIf(IsDBNull(pRsSlab.Rows(0).Item("Flat")), 0, pRsSlab.Rows(0).Item("Flat"))), ChargeAmt, CStr(pRsSlab.Rows(0).Item("PatternNo")), CStr(pRsSlab.Rows(0).Item("SubPatternNo")), CDec(pRsSlab.Rows(0).Item("Minimum")), CDec(pRsSlab.Rows(0).Item("Maximum")))

                With rsFinalOutPut
                    NewRowsFinOutPutApplied = .NewRow
                    NewRowsFinOutPutApplied("PatternNo") = pRsSlab.Rows(0).Item("PatternNo") & ""
                    NewRowsFinOutPutApplied("SubPatternNo") = pRsSlab.Rows(0).Item("SubPatternNo") & ""
                    NewRowsFinOutPutApplied("brGrade") = pBrGrade
                    NewRowsFinOutPutApplied("ApplAmtType") = pApplAmtType
                    NewRowsFinOutPutApplied("Acno") = pAcNo
                    NewRowsFinOutPutApplied("PLAcNo") = pPLAcNo

                    ' The period label uses the Startdate member, not pStartDt.
                    NewRowsFinOutPutApplied("ChargeDesc") = "Withdrawal Charges For The Period Of " & MonthName(Month(CDate(Startdate))) & "-" & Year(CDate(Startdate))
                    NewRowsFinOutPutApplied("ChargesNo") = 0
                    NewRowsFinOutPutApplied("EffFrom") = pRsSlab.Rows(0).Item("EffFrom")
                    NewRowsFinOutPutApplied("EffTo") = pRsSlab.Rows(0).Item("EffTo")
                    NewRowsFinOutPutApplied("SlabFrom") = pRsSlab.Rows(0).Item("SlabFrom")
                    NewRowsFinOutPutApplied("SlabTo") = pRsSlab.Rows(0).Item("SlabTo")
                    NewRowsFinOutPutApplied("FlatCharge") = pRsSlab.Rows(0).Item("Flat")
                    NewRowsFinOutPutApplied("Fixed") = pRsSlab.Rows(0).Item("Fixed")
                    ' This stores the final amount minus any Fixed added to it, so it reflects
                    ' any Minimum or Maximum limit applied.
                    NewRowsFinOutPutApplied("CalculatedCharges") = ChargeAmt - FixedAdded
                    NewRowsFinOutPutApplied("MinCharges") = pRsSlab.Rows(0).Item("Minimum")
                    NewRowsFinOutPutApplied("MaxCharges") = pRsSlab.Rows(0).Item("Maximum")
                    ' FinalApplChg holds the charge including Fixed and any limit, the same value
                    ' the function returns.
                    NewRowsFinOutPutApplied("FinalApplChg") = ChargeAmt
                    .Rows.Add(NewRowsFinOutPutApplied)
                    NewRowsFinOutPutApplied = Nothing
                End With
            End If

        Catch ex As Exception
            ' Any failure, including an empty slab table, is wrapped with the function and module
            ' names and rethrown, so callers never receive a partial charge.
            Throw LANVOVEXError(ex, "FChGForAllWithdrawEntry", gModuleName)
        End Try

        ' ChargeAmt starts at zero, so the free-allowance path also returns 0, as does a
        ' non-positive chargeable amount with no per-unit rate.
        FChGForAllWithdrawEntry = ChargeAmt
    End Function
End Class
