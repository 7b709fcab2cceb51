' Works out the service tax on a charge or commission amount for a charge pattern and sub-pattern,
' adds any add-on taxes, and returns the total tax. The sub-pattern record gives the tax code, the
' pattern code and the calculation method. The tax-pattern slab that is valid on the working date
' and covers the amount sets the base rate, and each add-on row for the same codes is computed
' from that base tax. Depending on the method and on flags in the current web request, the tax is
' taken out of the by-reference amount. Caret-and-pipe breakup and voucher texts are built along
' the way and finished in the Finally block.
Option Strict Off
Option Explicit On

Imports System.Web
Imports Solroza.Banking.CBS.BFunctions
Imports Solroza.Banking.CBSSysTables
Imports Solroza.Banking.CBSVBCommon
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChargeCalc

    Inherits BusinessCommon


    ''' <summary>
    ''' Returns the base tax plus add-on taxes, or 0 when no sub-pattern, slab or rate applies.
    ''' pInOutComm_Chg comes back rounded and, in the cases noted below, with the tax taken out.
    ''' pDefChg_CommAmt defaults to Nothing, which is 0 for a Decimal, so callers that omit it never
    ''' take the request-flag branches.
    ''' </summary>
    Private Function GetServiceTaxApplicable(ByVal pChargesNo As Integer, _
                                              ByVal pRetPLAcno As Double, _
                                              ByVal pPatternNo As String, _
                                              ByVal pSubPatternNo As String, _
                                              ByVal pWorkingDate As Object, _
                                              ByRef pInOutComm_Chg As Decimal, _
                                              ByRef pOutTaxCalcInd As Byte, _
                                              ByRef pOutSTaxBreakUp As String, _
                                              ByRef pOutSTaxVoucherInfo As String, _
                                              Optional ByRef pServiceTaxApplicable As Boolean = False, _
                                              Optional ByRef pChargesRoundOff As Decimal = 0, _
                                              Optional ByVal pDefChg_CommAmt As Decimal = Nothing) As Decimal
        Dim NewSTax As Decimal
        Dim NewTotalSTax As Decimal
        Dim NewSTaxAmnt As Decimal
        Dim NewGLAcno As Double
        Dim NewRoundOff As Decimal
        Dim NewSTaxBreakUp As String = ""
        Dim NewTaxCode As Short
        Dim NewPatCode As Short
        Dim bobjTaxMstr As bsTaxMaster
        Dim bobjSTaxSubPattern As bChargesSubPatternSTaxMst
        Dim bobjActPattern As dSTaxAddOns
        Dim bobjActTaxPattern As dSTaxPatterns
        Dim lDTActPatterns As DataTable
        Dim lDTTaxPattern As DataTable
        Dim lDRTax As DataRow
        Dim lDRAct As DataRow
        Dim NewFlat As Decimal
        Dim NewPercentage As Single
        Dim NewExcempt As Single

        Try
            ' The amount is rounded before slab matching, so the FromRS/ToRS comparison and every
            ' later figure use the rounded value. With no round-off unit the value is truncated to
            ' two decimals: 123.456 becomes floor(12345.6)/100 = 123.45.
            If pInOutComm_Chg > 0 Then
                If pChargesRoundOff = 0 Then
                    pInOutComm_Chg = Math.Floor(pInOutComm_Chg * 100) / 100
                Else
                    pInOutComm_Chg = AmountRoundOff(pInOutComm_Chg, pChargesRoundOff, False)
                End If
            End If

            NewSTax = 0
            NewTotalSTax = 0
            pOutSTaxVoucherInfo = ""

            bobjSTaxSubPattern = New bChargesSubPatternSTaxMst()

            ' A sub-pattern whose status is Only_Deleted_Records is treated like a missing one. In
            ' both cases the function returns 0 and pServiceTaxApplicable keeps the caller's
            ' value.
            If bobjSTaxSubPattern.GetRecord(pPatternNo, pSubPatternNo) = True Then
                If bobjSTaxSubPattern.Status <> GetRecordConditionEnum.Only_Deleted_Records Then

                    ' This is set as soon as a live sub-pattern is found, even if no slab matches
                    ' later and the returned tax is 0.
                    pServiceTaxApplicable = True

                    pOutTaxCalcInd = bobjSTaxSubPattern.TaxCalcInd
                    NewTaxCode = bobjSTaxSubPattern.STaxCode
                    NewPatCode = bobjSTaxSubPattern.STaxPatCode
                    bobjActTaxPattern = New dSTaxPatterns()
                    lDTTaxPattern = bobjActTaxPattern.GetListByTaxCode_PatternCode(NewTaxCode, NewPatCode)
                    If lDTTaxPattern.Rows.Count <> 0 Then
                        For Each lDRTax In lDTTaxPattern.Rows
                            ' A slab is used only if ValidTo is not null and is on or after the
                            ' working date, and FromRS <= amount <= ToRS. Rows with a null ValidTo
                            ' are skipped. The first qualifying row wins because the loop ends
                            ' with Exit For.
                            If Not IsDBNull(lDRTax("ValidTo")) Then
                                If CDate(lDRTax("ValidTo")) >= CDate(pWorkingDate) Then
                                    If CDec(lDRTax("ToRS")) >= pInOutComm_Chg And CDec(lDRTax("FromRS")) <= pInOutComm_Chg Then
                                        NewFlat = IIf(IsDBNull(lDRTax("Flat")), 0, lDRTax("Flat"))
                                        NewPercentage = IIf(IsDBNull(lDRTax("Percentage")), 0, lDRTax("Percentage"))
                                        NewRoundOff = IIf(IsDBNull(lDRTax("Round")), 0, lDRTax("Round"))
                                        NewExcempt = IIf(IsDBNull(lDRTax("Exemption")), 0, lDRTax("Exemption"))
                                        ' A positive flat amount takes precedence over the
                                        ' percentage and ignores the calculation method. The flat
                                        ' tax is still deducted from the amount in the
                                        ' tax-included case.
                                        If NewFlat > 0 Then
                                            NewSTax = NewFlat
                                        ElseIf NewPercentage <> 0 Then
                                            If bobjSTaxSubPattern.TaxCalcInd = TaxCalcMethod.TaxAboveItsAChargesAmt Then
                                                If pDefChg_CommAmt > 0 Then
                                                    If (HttpContext.Current IsNot Nothing) Then
                                                        If (HttpContext.Current.Request IsNot Nothing) Then
                                                            ' With any of the Autho=1, IsView=1, PrintPage=1 or
                                                            ' IsDel>0 request values, the amount is treated as
                                                            ' already holding the tax. For 118 at 18%, the base
                                                            ' is 118*100/118 = 100 and the tax is 100*18/100 =
                                                            ' 18. Otherwise the tax is added on top: 100 at 18%
                                                            ' gives 18.
                                                            If HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0 Then
                                                                NewSTax = pInOutComm_Chg * 100 / (100 + NewPercentage)
                                                                NewSTax = NewSTax * NewPercentage / 100
                                                            Else
                                                                NewSTax = pInOutComm_Chg * NewPercentage / 100
                                                            End If
                                                        Else
                                                            NewSTax = pInOutComm_Chg * NewPercentage / 100
                                                        End If
                                                    Else
                                                        NewSTax = pInOutComm_Chg * NewPercentage / 100
                                                    End If
                                                Else
                                                    NewSTax = pInOutComm_Chg * NewPercentage / 100
                                                End If
                                            Else
                                                ' Tax-included method: the tax is extracted from the
                                                ' gross amount. 118 at 18% gives 118*18/118 = 18,
                                                ' and the amount later drops to 100.
                                                NewSTax = (pInOutComm_Chg * NewPercentage / (100 + NewPercentage))
                                            End If

                                        Else
                                            NewSTax = 0
                                            NewTotalSTax = 0
                                            ' No flat amount and no percentage means no tax. Exit
                                            ' Function still runs the Finally block, so the
                                            ' function returns 0 and the breakup text is empty.
                                            Exit Function
                                        End If
                                        ' Exemption is a percentage of the computed tax that is
                                        ' waived. A tax of 18 with a 50 exemption becomes 9.
                                        If NewExcempt > 0 Then
                                            NewSTax = NewSTax - (NewSTax * NewExcempt / 100)
                                        End If
                                        ' The slab's Round value rounds the tax here and is reused
                                        ' for every add-on amount below. A zero value truncates to
                                        ' two decimals.
                                        If NewRoundOff = 0 Then
                                            NewSTax = Math.Floor(NewSTax * 100) / 100
                                        Else
                                            NewSTax = AmountRoundOff(NewSTax, NewRoundOff, False)
                                        End If
                                        NewTotalSTax = NewSTax

                                        If bobjSTaxSubPattern.TaxCalcInd = TaxCalcMethod.TaxAboveItsAChargesAmt Then
                                            NewSTaxBreakUp = "Tax Calc Method ^Tax Calculated Above Charges^|"
                                        Else
                                            NewSTaxBreakUp = "Tax Calc Method ^Tax Is Included In The Charges^|"
                                        End If
                                        bobjTaxMstr = New bsTaxMaster()
                                        ' If the tax master record is not found, NewGLAcno keeps
                                        ' its default of 0 and the voucher line carries 0 as the
                                        ' GL account.
                                        If bobjTaxMstr.GetRecord(bobjSTaxSubPattern.STaxCode) = True Then
                                            NewGLAcno = bobjTaxMstr.GlAcNo
                                        End If
                                        bobjTaxMstr = Nothing

                                        ' The amount is reduced by the tax only when it is already
                                        ' gross: always for the tax-included method, and for the
                                        ' above-charges method only under the same request-flag
                                        ' test as the rate calculation. Otherwise the caller's
                                        ' amount stays net.
                                        If bobjSTaxSubPattern.TaxCalcInd = TaxCalcMethod.TaxAboveItsAChargesAmt Then
                                            If pDefChg_CommAmt > 0 Then
                                                If (HttpContext.Current IsNot Nothing) Then
                                                    If (HttpContext.Current.Request IsNot Nothing) Then
                                                        If HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0 Then
                                                            pInOutComm_Chg = pInOutComm_Chg - NewSTax
                                                        Else

                                                        End If
                                                    Else

                                                    End If
                                                Else

                                                End If
                                            Else

                                            End If
                                        Else
                                            pInOutComm_Chg = pInOutComm_Chg - NewSTax

                                        End If
                                        ' The ¥ marker stands in for the final charge amount. The
                                        ' Finally block replaces it after every deduction, so the
                                        ' first breakup line and the first voucher record show the
                                        ' net charge.
                                        NewSTaxBreakUp = NewSTaxBreakUp & "Actual Charges Amount ^" & "^" & "¥|"
                                        ' Each voucher record has six caret-separated fields
                                        ' ending in a pipe: a code, a pattern code, the charge
                                        ' number, an amount, a GL account and the PL account. The
                                        ' first record is the charge itself, with the charge
                                        ' number in its first three fields and GL 0.
                                        pOutSTaxVoucherInfo = pChargesNo & "^" & pChargesNo & "^" & pChargesNo & "^¥^0^" & pRetPLAcno & "|"

                                        NewSTaxBreakUp = NewSTaxBreakUp & _
                                                                "Tax Head/Pattern Name ^" & _
                                                                bobjSTaxSubPattern.DispTaxCodeDescr & "/" & _
                                                                bobjSTaxSubPattern.DispTaxPatCodeDescr & "^" & _
                                                                Format(NewSTax, "0.00") & "|"


                                        ' The base-tax voucher record uses the tax and pattern
                                        ' codes, the rounded tax and the GL account from the tax
                                        ' master.
                                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & bobjSTaxSubPattern.STaxCode & "^" & _
                                                                        bobjSTaxSubPattern.STaxPatCode & "^" & _
                                                                        pChargesNo & "^" & _
                                                                        NewSTax & "^" & _
                                                                        NewGLAcno & "^" & _
                                                                        pRetPLAcno & "|"

                                        bobjActPattern = New dSTaxAddOns()
                                        lDTActPatterns = bobjActPattern.GetListByTax_PatternCode(NewTaxCode, NewPatCode)
                                        ' With no add-on rows, Exit Function returns just the base
                                        ' tax. The breakup and voucher texts built so far are
                                        ' still finished by the Finally block.
                                        If lDTActPatterns.Rows.Count = 0 Then
                                            Exit Function
                                        End If
                                        For Each lDRAct In lDTActPatterns.Rows
                                            NewSTaxAmnt = 0
                                            ' NewPercentage and NewExcempt are reused for each
                                            ' add-on's own rate and exemption. This is safe
                                            ' because the base tax is already fixed.
                                            NewPercentage = IIf(IsDBNull(lDRAct("Rate")), 0, lDRAct("Rate"))
                                            NewExcempt = IIf(IsDBNull(lDRAct("Exemption")), 0, lDRAct("Exemption"))
                                            If NewPercentage > 0 Then


                                                ' Add-ons are computed from the base tax, not from
                                                ' the charge. With a base of 18 at 2%, the
                                                ' above-charges method gives 0.36 and the
                                                ' tax-included method gives 18*2/102 = 0.3529,
                                                ' truncated to 0.35.
                                                If bobjSTaxSubPattern.TaxCalcInd = TaxCalcMethod.TaxAboveItsAChargesAmt Then
                                                    NewSTaxAmnt = (NewSTax * NewPercentage / 100)
                                                Else
                                                    NewSTaxAmnt = (NewSTax * NewPercentage / (100 + NewPercentage))
                                                End If

                                                If NewExcempt > 0 And NewPercentage > 0 Then
                                                    NewSTaxAmnt = NewSTaxAmnt - (NewSTaxAmnt * NewExcempt / 100)
                                                End If

                                                If NewRoundOff = 0 Then
                                                    NewSTaxAmnt = Math.Floor(NewSTaxAmnt * 100) / 100
                                                Else
                                                    NewSTaxAmnt = AmountRoundOff(NewSTaxAmnt, NewRoundOff, False)
                                                End If
                                                NewTotalSTax = NewTotalSTax + NewSTaxAmnt
                                                ' Each add-on is deducted from the amount under the
                                                ' same rules as the base tax.
                                                If bobjSTaxSubPattern.TaxCalcInd = TaxCalcMethod.TaxAboveItsAChargesAmt Then
                                                    If pDefChg_CommAmt > 0 Then
                                                        If (HttpContext.Current IsNot Nothing) Then
                                                            If (HttpContext.Current.Request IsNot Nothing) Then
                                                                If HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0 Then
                                                                    pInOutComm_Chg = pInOutComm_Chg - NewSTaxAmnt
                                                                Else

                                                                End If
                                                            Else

                                                            End If
                                                        Else

                                                        End If
                                                    Else

                                                    End If

                                                Else
                                                    pInOutComm_Chg = pInOutComm_Chg - NewSTaxAmnt
                                                End If
                                                ' The amount is clamped at zero only inside the
                                                ' add-on loop. A base-tax deduction alone is not
                                                ' clamped.
                                                If pInOutComm_Chg < 0 Then
                                                    pInOutComm_Chg = 0
                                                End If
                                            End If
                                            ' Only add-ons with a positive amount reach the
                                            ' breakup and voucher texts, and only they replace
                                            ' NewGLAcno, which is set from the add-on row's own
                                            ' GlAcNo.
                                            If NewSTaxAmnt > 0 Then
                                                NewGLAcno = IIf(IsDBNull(lDRAct("GlAcNo")), 0, lDRAct("GlAcNo"))
                                                NewSTaxBreakUp = NewSTaxBreakUp & "AddOn Tax " & "^" & lDRAct("Descr") & "^" & NewSTaxAmnt & "|"
                                                pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & lDRAct("TaxAddONItemCode") & "^" & bobjSTaxSubPattern.STaxPatCode & "^" & pChargesNo & "^" & NewSTaxAmnt & "^" & NewGLAcno & "^" & pRetPLAcno & "|"
                                            End If
                                        Next
                                        ' Stops after the first qualifying slab, so overlapping
                                        ' slabs never add up.
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is wrapped and rethrown, but the Finally block still writes the output
            ' parameters and the return value first.
            Throw LANVOVEXError(ex, "GetServiceTaxApplicable", gModuleName)
        Finally
            ' The ¥ markers are replaced with the amount as it stands after all deductions. The
            ' return value and the breakup output are set here so that every Exit Function path
            ' delivers them.
            NewSTaxBreakUp = Replace(NewSTaxBreakUp, "¥", pInOutComm_Chg)
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
            GetServiceTaxApplicable = NewTotalSTax
            pOutSTaxBreakUp = NewSTaxBreakUp
            bobjSTaxSubPattern = Nothing
            lDTTaxPattern = Nothing
            bobjActTaxPattern = Nothing
        End Try

    End Function

End Class
