' Works out a slab-based charge for an account and then posts the charges held in rsFinalOutPut as
' vouchers. FChGForFlat picks a slab row through fFindSlabOnAmt and turns it into one amount: a
' flat charge, or a block or percentage charge plus Fixed, clamped to Minimum and Maximum. For
' periodical runs it also copies the slab details onto the last row of rsFinalOutPut. ApplyCharge
' walks rsFinalOutPut, adds service tax and debits each party. It credits the PL account per row
' or as one total per branch, and routes charges it cannot debit into rsPendingChg, which is saved
' once at the end.
Imports System.Configuration
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the charge for one account from the slab table; it returns 0 when no slab matches.
    ''' </summary>
    Private Function FChGForFlat(ByVal pAcNo As Double, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object) As Decimal
        Dim rsSlab1 As DataRow
        Dim vCharge As Decimal
        Dim vNoOfBlock As Double
        Dim vNoOfDays As Double = 0
        Dim vSlabSno As Short

        Try

            ' Amount 0 is passed, and with pAmt = 0 the SlabFrom test is skipped. So the first row
            ' effective up to pEndDt with SlabTo of at least 0 is taken.
            vSlabSno = fFindSlabOnAmt(0, pEndDt, pRsSlab)

            If vSlabSno <> -1 Then
                ' fFindSlabOnAmt returns a 1-based position, so 1 is subtracted to index Rows.
                rsSlab1 = pRsSlab.Rows(vSlabSno - 1)

                ' A positive Flat is the whole charge, and neither Fixed nor the minimum and
                ' maximum are applied to it. A null or zero Flat falls through to the block
                ' calculation.
                If Not IsDBNull(rsSlab1("Flat")) AndAlso rsSlab1("Flat") > 0 Then
                    vCharge = rsSlab1("Flat")
                Else


                    'Block calculation
                    If rsSlab1("BlockNo") > 0 Then        '191125
                        ' vNoOfDays is not changed in this method, so the block count starts from
                        ' 0 here. Subtracting Free, for example 2, leaves -2, and the block and
                        ' percentage step at the count test is then skipped.
                        vNoOfBlock = vNoOfDays / rsSlab1("BlockNo") '191125 divided by ><
                        vNoOfBlock = vNoOfBlock - IIf(IsDBNull(rsSlab1("Free")), 0, rsSlab1("Free"))   '191125 min ><

                    Else
                        vNoOfBlock = vNoOfDays
                        vNoOfBlock = vNoOfBlock - IIf(IsDBNull(rsSlab1("Free")), 0, rsSlab1("Free"))   '191125 min ><
                    End If

                    'Per Unit charge calc
                    If rsSlab1("PerUnitCharge") > 0 Then        '191125
                        ' A per-unit rate resets the count to vNoOfDays, ignoring Free and
                        ' BlockNo, before pricing it.
                        vNoOfBlock = vNoOfDays          '191125
                        vCharge = vNoOfBlock * IIf(IsDBNull(rsSlab1("PerUnitCharge")), 0, rsSlab1("PerUnitCharge"))    '191125 divided by multiply ><
                    End If

                    ' The percentage or block-charge step runs only for a positive count. When it
                    ' runs, it overwrites any per-unit charge set just above.
                    If vNoOfBlock > 0 Then
                        'per100 charge calcu    
                        If IsDBNull(rsSlab1("Percentage")) OrElse rsSlab1("Percentage") <= 0 Then   '191125
                            If rsSlab1("BlockNo") > 0 Then        '191125
                                vCharge = vNoOfBlock * IIf(IsDBNull(rsSlab1("BlockCharge")), 0, rsSlab1("BlockCharge"))     '191125 divided by multiply ><
                            End If
                        Else
                            ' Percentage is applied to the count, for example 3 blocks at 5 give
                            ' 0.15.
                            vCharge = vNoOfBlock * rsSlab1("Percentage") / 100
                        End If
                    End If


                    ' Fixed is added on every non-flat path, even when the count left the charge
                    ' at 0.
                    vCharge = vCharge + rsSlab1("Fixed")

                    'check for the min charges
                    If vCharge < rsSlab1("Minimum") Then
                        ' A Minimum or Maximum of 0 means no bound. With Fixed 10 and Minimum 25
                        ' the charge becomes 25. A charge of 150 with Maximum 100 becomes 100, and
                        ' with Maximum 0 it stays 150.
                        If rsSlab1("Minimum") > 0 Then
                            vCharge = rsSlab1("Minimum")
                        End If
                    Else
                        If vCharge > rsSlab1("Maximum") Then
                            If rsSlab1("Maximum") > 0 Then
                                vCharge = rsSlab1("Maximum")
                            End If
                        End If
                    End If

                End If
            End If

            '17oct18 starts
            'For Periodicals this part was earlier done in FCE12

            If IsCalForPeriodical = 1 AndAlso rsSlab1 IsNot Nothing Then
                ' Runs only when a slab row was found. The writes below target the last row of
                ' rsFinalOutPut, so that table must hold at least one row after PrintList.
                PrintList(pAcNo, mvarAcName, mvarOpDt, vNoOfDays, _
                    0, rsSlab1("Fixed"), rsSlab1("Flat"), vCharge, _
                    rsSlab1("PatternNo"), rsSlab1("SubPatternNo"), rsSlab1("Minimum"), rsSlab1("Maximum"))

                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = rsSlab1("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = rsSlab1("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = rsSlab1("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = rsSlab1("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = rsSlab1("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = rsSlab1("Fixed")
                    ' This is the final charge less Fixed where Fixed was added. For example,
                    ' Fixed 10 and a final charge of 50 give 40.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = IIf(Not IsDBNull(rsSlab1("Flat")) AndAlso rsSlab1("Flat") > 0, _
                        vCharge, vCharge - rsSlab1("Fixed"))
                    .Rows(.Rows.Count - 1)("MinCharges") = rsSlab1("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = rsSlab1("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = vCharge

                End With
            End If
            '17oct18 ends
            FChGForFlat = vCharge
        Catch ex As Exception
            ' Any error is rethrown wrapped with the method and module name, so callers never
            ' receive a partial charge.
            Throw LANVOVEXError(ex, "FChGForFlat", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the first row whose EffTo is on or after pEffTo and whose
    ''' SlabFrom to SlabTo range holds pAmt, or -1. For example, with EffTo values 31-Mar and 30-Jun
    ''' and pEffTo 15-Apr, the first row fails the date test and a match on the second returns 2.
    ''' </summary>
    Private Function fFindSlabOnAmt(ByVal pAmt As Decimal, ByVal pEffTo As Object, ByVal RsSlab As DataTable, Optional ByVal IsForFlatCharge As Boolean = True) As Short
        Dim i As Short = 1
        Dim fFound As Boolean = False
        Try
            For Each SR As DataRow In RsSlab.Rows
                ' And and Or evaluate every operand, so a null EffTo, SlabTo or SlabFrom raises a
                ' cast error that reaches the Catch.
                If CDate(SR("EffTo")) >= CDate(pEffTo) Then
                    'select based on amt between slabFrom & SlabTo
                    If (CDec(SR("SlabTo")) >= pAmt And (CDec(SR("SlabFrom")) <= pAmt Or pAmt = 0)) Then
                        ' The first match ends the scan, so the row order of the table decides
                        ' between overlapping slabs.
                        fFound = True
                        fFindSlabOnAmt = i
                        Exit For
                    End If
                End If
                i = i + 1
            Next

            ' The bank short name setting is joined with "" so a missing key becomes an empty
            ' string. For MELLETIA a single-row table must still match on date and amount; for any
            ' other bank a single-row table is always chosen, even if its dates or amounts do not
            ' fit.
            If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MELLETIA" Then
                'No need to activate the parameter for melletia
            Else
                '21-06-2017 changes
                If RsSlab.Rows.Count = 1 Then
                    fFound = True
                    fFindSlabOnAmt = 1
                End If

            End If

            ' The -1 result makes FChGForFlat skip the calculation and return 0.
            If Not fFound Then fFindSlabOnAmt = -1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindSlabOnAmt", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Posts every row of rsFinalOutPut. pCheckBalance and the UpToBalance setting choose how a
    ''' debit is limited, and pGenerateSingleVoucherForPL merges PL credits into one voucher per
    ''' branch.
    ''' </summary>
    Private Sub ApplyCharge(ByVal pStDt As Object, ByVal pEndDt As Object, ByVal pStBrCode As Integer, ByVal pEndBrCode As Integer, Optional ByVal pCheckBalance As Boolean = False, Optional ByVal pGenerateSingleVoucherForPL As Boolean = False)
        Dim vRecCount As Integer
        Dim vBrCode As Integer
        Dim vCharge As Decimal
        Dim vCurrBrCode As Integer
        Dim vPLAcNo As Double
        Dim vStaxAmt As Decimal
        Dim vMsg As String
        Dim objAcMaster As bAccountMaster
        Dim objChargeCalc As dChargeCalc
        Dim objPendingChg As dPendingCharges
        Dim objDailyTrn As bDailyTransactions
        Dim vStaxDesc As String
        Dim vClearBal As Decimal = 0
        Dim vPLTotal As Decimal = 0
        Dim vOrgCharge As Decimal = 0
        Dim vAvlBal As Decimal = 0
        Dim vSetNo As Integer = 0
        Dim vScrollNo As Integer = 0
        Dim vTrnNo As Long = 0
        Dim blnPending As Boolean
        Dim vNarration As String
        Dim vTotalCharge As Decimal
        Dim drOut As DataRow

        Try
            ' Nothing is posted or saved when PartyEffect is false.
            If Not PartyEffect Then
                Exit Sub
            End If

            objDailyTrn = New bDailyTransactions
            objChargeCalc = New dChargeCalc
            objPendingChg = New dPendingCharges
            objAcMaster = New bAccountMaster

            ' The pending table is loaded before the loop, so the rows added during the loop are
            ' all saved together at the end.
            rsPendingChg = objChargeCalc.GetPendingRs()
            vlngPendingAuto = 0
            vlngPendingAuto = objPendingChg.GetNextAutoForPendingCharges()

            For Each drOut In rsFinalOutPut.Rows
                vStaxDesc = ""
                vStaxAmt = 0
                vCharge = IIf(IsDBNull(drOut("FinalApplChg")), 0, drOut("FinalApplChg"))
                ' Tax is worked out against the PL account and working date, rounded, and added
                ' into FinalApplChg. Both the party debit and the PL credit therefore include it.
                If vCharge <> 0 AndAlso blnStaxApplicable Then
                    vStaxAmt = GetServicetaxNew(mvarStaxType, mvarStaxPattern, drOut("PLAcNo"), mvarWorkingDate, IIf(IsDBNull(drOut("FinalApplChg")), 0, drOut("FinalApplChg")), vStaxDesc, False, 0, False, 0)
                    vStaxAmt = RoundOff(vStaxAmt, 1)
                    drOut("FinalApplChg") = IIf(IsDBNull(drOut("FinalApplChg")), 0, drOut("FinalApplChg")) + vStaxAmt
                End If

                vCharge = IIf(IsDBNull(drOut("FinalApplChg")), 0, drOut("FinalApplChg"))
                ' For charge type 158 only the local vCharge is zeroed when the check passes. The
                ' row is then skipped by the positive-charge test, while its FinalApplChg keeps
                ' its value.
                If vCharge <> 0 AndAlso drOut("ChargesNo") = 158 AndAlso CheckFDBalanceForMinimumBalanceCharges(drOut("AcNo")) Then
                    vCharge = 0
                End If

                ' The first row sets the branch, so no flush happens before any posting.
                If vCurrBrCode = 0 Then
                    vCurrBrCode = gBranchCode(drOut("AcNo"))
                End If

                ' On a change of branch, the PL total of the previous branch is credited as one
                ' voucher under the vBrCode of its last posted row. Set and scroll numbers are
                ' then reset so the new branch starts its own voucher set. The narration takes
                ' ChargeDesc from the new branch's row.
                If vCurrBrCode <> gBranchCode(drOut("AcNo")) Then
                    If pGenerateSingleVoucherForPL AndAlso vPLTotal > 0 Then
                        If StartChargeNo = 153 Then
                            vNarration = "Cr PL for chg.type MICR Charges"
                        Else
                            vNarration = "Cr PL for chg.type " & drOut("ChargeDesc")
                        End If
                        sSaveDailyTrn(vPLTotal, 3, vNarration, vPLAcNo, 15, vBrCode, blnPending, vSetNo, vScrollNo, 0, "", 0)
                    End If
                    vPLTotal = 0
                    vSetNo = 0
                    vScrollNo = 0
                End If
                vCurrBrCode = gBranchCode(drOut("AcNo"))

                ' The merged PL credit uses the PL account of the most recent row with a nonzero
                ' PLAcNo.
                If pGenerateSingleVoucherForPL AndAlso drOut("PLAcNo") <> 0 Then
                    vPLAcNo = drOut("PLAcNo")
                End If

                ' Zero and negative charges are neither posted nor sent to pending.
                If vCharge > 0 Then
                    vRecCount = vRecCount + 1
                    vMsg = "Generating Vouchers For A/c " & drOut("AcNo") & "...... Total Records " & vRecCount & "\" & rsFinalOutPut.Rows.Count
                    RaiseEvent InfoMsg(vMsg)

                    vTotalCharge = vTotalCharge + drOut("FinalApplChg")
                    vNarration = Left("Dr party for chg.type " & drOut("ChargeDesc"), 100)
                    ' The branch code is the first four characters of the account number.
                    vBrCode = Left(drOut("Acno"), 4)

                    If pCheckBalance Then
                        ' The test is strict, so a charge equal to the balance goes to pending.
                        ' For example, a balance of 100 against a charge of 100 is not debited.
                        If drOut("FinalApplChg") < GetAccountBalance(drOut("AcNo")) Then
                            vTrnNo = 0
                            If sSaveDailyTrn(drOut("FinalApplChg"), 6, vNarration, drOut("Acno"), 15, vBrCode, blnPending, vSetNo, vScrollNo, vTrnNo, vStaxDesc, vStaxAmt) Then
                                AddRecToIncomeLekage(1, vBrCode, ApplyDate, vTrnNo, Val(drOut("AcNo") & ""), Val(drOut("PLAcNo") & ""), EnumClass.TransactionNatureEnum.TransferDebit, vNarration, drOut("ChargesNo"), drOut("PatternNo"), drOut("SubPatternNo"), drOut("FinalApplChg"), drOut("FinalApplChg"), drOut("FinalApplChg"), 0)
                                ' The PL side is credited per row, or, when one voucher per branch
                                ' is wanted, only added into vPLTotal.
                                If Not pGenerateSingleVoucherForPL Then
                                    If drOut("PLAcNo") > 0 Then
                                        vNarration = "Cr PL for chg.type " & drOut("ChargeDesc") & " For A/c " & drOut("ACNo")
                                        If sSaveDailyTrn(drOut("FinalApplChg"), 3, vNarration, drOut("PLAcNo"), 15, vBrCode, blnPending, vSetNo, vScrollNo, 0, "", 0) Then
                                            vClearBal = objAcMaster.GetClearBalance(drOut("AcNo"))
                                            ' Called only after the PL credit is saved, with the
                                            ' clear balance read after the debit.
                                            sChargesApplayAcWithZeroBal(drOut("Acno"), drOut("ChargesNo"), drOut("FinalApplChg"), vClearBal)
                                        End If
                                    End If
                                Else
                                    vPLTotal = vPLTotal + drOut("FinalApplChg")
                                End If
                            ElseIf blnPending Then
                                AddRecToPendingCharges(vBrCode, drOut)
                            End If
                        Else
                            AddRecToPendingCharges(vBrCode, drOut)
                        End If
                    ElseIf UpToBalance = 1 Then
                        ' The debit is capped at the balance less the amount to be kept. For
                        ' example, a balance of 500, keeping 100, against a charge of 450 debits
                        ' 400 and leaves 50 pending. With nothing above the amount to be kept, the
                        ' whole charge goes to pending.
                        vAvlBal = GetAccountBalance(drOut("AcNo"))
                        vAvlBal = vAvlBal - mvarUpToBalanceAmt
                        ' The full charge is kept so the leakage record and the pending remainder
                        ' can be worked out after FinalApplChg is capped.
                        vOrgCharge = drOut("FinalApplChg")
                        If vOrgCharge > vAvlBal AndAlso vAvlBal > 0 Then
                            drOut("FinalApplChg") = vAvlBal
                        End If
                        If vAvlBal <= 0 Then
                            AddRecToPendingCharges(vBrCode, drOut)
                        ElseIf sSaveDailyTrn(drOut("FinalApplChg"), 6, vNarration, drOut("Acno"), 15, vBrCode, blnPending, vSetNo, vScrollNo, vTrnNo, vStaxDesc, vStaxAmt) Then
                            ' The leakage record receives the original charge and the capped
                            ' amount actually debited.
                            AddRecToIncomeLekage(1, vBrCode, ApplyDate, vTrnNo, Val(drOut("AcNo") & ""), Val(drOut("PLAcNo") & ""), EnumClass.TransactionNatureEnum.TransferDebit, vNarration, drOut("ChargesNo"), drOut("PatternNo"), drOut("SubPatternNo"), vOrgCharge, drOut("FinalApplChg"), vOrgCharge, 0)
                            If Not pGenerateSingleVoucherForPL Then
                                If drOut("PLAcNo") > 0 Then
                                    vNarration = "Cr PL for chg.type " & drOut("ChargeDesc") & " For A/c " & drOut("ACNo")
                                    If sSaveDailyTrn(drOut("FinalApplChg"), 3, vNarration, drOut("PLAcNo"), 15, vBrCode, blnPending, vSetNo, vScrollNo, 0, "", 0) Then
                                        vClearBal = objAcMaster.GetClearBalance(drOut("AcNo"))
                                        sChargesApplayAcWithZeroBal(drOut("Acno"), drOut("ChargesNo"), vOrgCharge, vClearBal)
                                    End If
                                End If
                            Else
                                vPLTotal = vPLTotal + drOut("FinalApplChg")
                            End If
                            ' FinalApplChg is overwritten with the unpaid remainder before the row
                            ' is queued, so the pending record holds only that part.
                            If vOrgCharge - drOut("FinalApplChg") > 0 Then
                                drOut("FinalApplChg") = vOrgCharge - drOut("FinalApplChg")
                                AddRecToPendingCharges(vBrCode, drOut)
                            End If
                        ElseIf blnPending Then
                            AddRecToPendingCharges(vBrCode, drOut)
                        End If
                    ElseIf sSaveDailyTrn(drOut("FinalApplChg"), 6, vNarration, drOut("Acno"), 15, vBrCode, blnPending, vSetNo, vScrollNo, vTrnNo, vStaxDesc, vStaxAmt) Then
                        AddRecToIncomeLekage(1, vBrCode, ApplyDate, vTrnNo, Val(drOut("AcNo") & ""), Val(drOut("PLAcNo") & ""), EnumClass.TransactionNatureEnum.TransferDebit, vNarration, drOut("ChargesNo"), drOut("PatternNo"), drOut("SubPatternNo"), drOut("FinalApplChg"), drOut("FinalApplChg"), drOut("FinalApplChg"), 0)
                        If Not pGenerateSingleVoucherForPL Then
                            If drOut("PLAcNo") > 0 Then
                                vNarration = "Cr PL for chg.type " & drOut("ChargeDesc") & " For A/c " & drOut("ACNo")
                                If sSaveDailyTrn(drOut("FinalApplChg"), 3, vNarration, drOut("PLAcNo"), 15, vBrCode, blnPending, vSetNo, vScrollNo, 0, "", 0) Then
                                    vClearBal = objAcMaster.GetClearBalance(drOut("AcNo"))
                                    sChargesApplayAcWithZeroBal(drOut("Acno"), drOut("ChargesNo"), drOut("FinalApplChg"), vClearBal)
                                End If
                            End If
                        Else
                            vPLTotal = vPLTotal + drOut("FinalApplChg")
                        End If
                    ElseIf blnPending Then
                        AddRecToPendingCharges(vBrCode, drOut)
                    End If
                End If
            Next

            ' This flushes the PL total of the last branch, which the branch-change check inside
            ' the loop never reaches.
            If pGenerateSingleVoucherForPL AndAlso vPLTotal > 0 Then
                If StartChargeNo = 153 Then
                    vNarration = "Cr PL for chg.type MICR Charges"
                ElseIf rsFinalOutPut.Rows.Count > 0 Then
                    vNarration = "Cr PL for chg.type " & rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1)("ChargeDesc")
                Else
                    vNarration = "Cr PL for chg.type Min. Balance Calc Special "
                End If
                sSaveDailyTrn(vPLTotal, 3, vNarration, vPLAcNo, 15, vBrCode, blnPending, vSetNo, vScrollNo, 0, "", 0)
            End If

            ' All pending rows are written in one call, and this is skipped if any earlier step
            ' threw.
            objChargeCalc.InsertUpdateRecord(rsPendingChg)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyCharge", gModuleName)
        Finally
            ' Only the references are dropped here; no transaction is undone on failure.
            objDailyTrn = Nothing
            objChargeCalc = Nothing
            objPendingChg = Nothing
        End Try
    End Sub

End Class
