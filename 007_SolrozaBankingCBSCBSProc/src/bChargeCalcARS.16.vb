' Works out service tax and any add-on taxes on a charge amount and reports the charge net of
' those taxes. A sub-pattern tax record, looked up by pattern and sub-pattern, gives the tax head,
' the tax pattern and the calculation method. The first pattern row that is valid on the working
' date and whose amount slab contains the charge sets the base tax, which is either flat or a
' percentage. Each add-on row then adds a tax on that base tax. Alongside the total it returns,
' the code builds caret/pipe break-up and voucher strings, and the Finally block fills their
' charge placeholder with the final net charge.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports System.Web

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns the total of the base tax and all add-on taxes, or 0 when no record, pattern row or
    ''' percentage applies. pInOutComm_Chg is read as the gross charge and written back as the net
    ''' charge. pServiceTaxApplicable keeps the caller's value unless an active record is found.
    ''' </summary>
    Private Function GetServiceTaxApplicable(ByVal pChargesNo As Integer, ByVal pRetPLAcno As Double, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByVal pWorkingDate As Object, ByRef pInOutComm_Chg As Decimal, ByRef pOutTaxCalcInd As Byte, ByRef pOutSTaxBreakUp As String, ByRef pOutSTaxVoucherInfo As String, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByRef pChargesRoundOff As Decimal = 0, Optional ByVal pDefChg_CommAmt As Decimal = 0) As Decimal

        '***************
        'Check whether Service Tax is applicable for the charge code
        '***************

        Dim oChargesSubPatternSTaxMst As bChargesSubPatternSTaxMst
        Dim dTPattern As dSTaxPatterns
        Dim dTAddOns As dSTaxAddOns
        Dim rTPattern As DataRow
        Dim rTPTemp As DataTable
        Dim rTATemp As DataTable
        Dim rTAddOns As DataRow
        Dim bTaxMaster As bsTaxMaster

        ' Holds the amount of the add-on currently being worked out; it is reset for each add-on
        ' row.
        Dim LocAddOnPercChg As Decimal

        Dim TaxPercChg As Decimal
        Dim LocTaxPercChg As Decimal
        ' Stays 0 for the base tax when the tax master record is not found, and is later
        ' overwritten by each add-on's own account.
        Dim LocTaxGlAcno As Double
        Dim LocBreakUp As String = ""

        Dim GetTaxCodeNo As Short
        Dim GetTaxPatternNo As Short

        Dim LocFlat As Decimal
        Dim LocExemPerc As Single
        Dim LocPerc As Single
        ' The pattern row's rounding unit is used for the base tax and for every add-on.
        Dim LocRound As Decimal

        Try
            ' Only positive charges are rounded; zero or negative amounts pass through unchanged.
            If pInOutComm_Chg > 0 Then
                If pChargesRoundOff = 0 Then
                    ' With no round-off unit the charge is cut to two decimals, for example 12.349
                    ' becomes Floor(1234.9)/100 = 12.34.
                    pInOutComm_Chg = Math.Floor(pInOutComm_Chg * 100) / 100
                Else
                    pInOutComm_Chg = AmountRoundOff(pInOutComm_Chg, pChargesRoundOff, False)
                End If

            End If

            LocTaxPercChg = 0
            TaxPercChg = 0

            ' Cleared first so that an early exit leaves an empty voucher string for the Finally
            ' block to process.
            pOutSTaxVoucherInfo = ""

            'Get the Pattern from Main table based on the Charge Code
            oChargesSubPatternSTaxMst = New bChargesSubPatternSTaxMst
            ' If no record is found, no tax is computed and the method returns 0.
            If oChargesSubPatternSTaxMst.GetRecord(pPatternNo, pSubPatternNo) Then
                'Pattern Available
                If oChargesSubPatternSTaxMst.Status <> 2 Then
                    ' Records with status 2 are skipped, so they produce no tax.
                    pServiceTaxApplicable = True
                    pOutTaxCalcInd = oChargesSubPatternSTaxMst.TaxCalcInd
                    GetTaxCodeNo = oChargesSubPatternSTaxMst.STaxCode
                    GetTaxPatternNo = oChargesSubPatternSTaxMst.STaxPatCode

                    'Get the Tax Percentage based on the Tax Head and Pattern
                    dTPattern = New dSTaxPatterns
                    ' Each returned row is one amount slab for this tax head and pattern.
                    rTPTemp = dTPattern.GetListByTaxCode_PatternCode(GetTaxCodeNo, GetTaxPatternNo)
                    If rTPTemp.Rows.Count <> 0 Then
                        'Condition Found
                        For Each rTPattern In rTPTemp.Rows
                            ' Rows with a null ValidTo are never used, and only the end of
                            ' validity is checked against the working date.
                            If Not IsDBNull(rTPattern("ValidTo")) Then
                                If CDate(rTPattern("ValidTo")) >= CDate(pWorkingDate) Then
                                    ' Both ends of the slab are inclusive; a charge of 1000
                                    ' matches a row with FromRS 0 and ToRS 1000.
                                    If CDec(rTPattern("ToRS")) >= pInOutComm_Chg And CDec(rTPattern("FromRS")) <= pInOutComm_Chg Then
                                        'Get the Percentage
                                        LocFlat = IIf(IsDBNull(rTPattern("Flat")), 0, rTPattern("Flat"))
                                        ' Null Flat, Percentage, Round and Exemption columns are
                                        ' read as zero.
                                        LocPerc = IIf(IsDBNull(rTPattern("Percentage")), 0, rTPattern("Percentage"))
                                        LocRound = IIf(IsDBNull(rTPattern("Round")), 0, rTPattern("Round"))
                                        LocExemPerc = IIf(IsDBNull(rTPattern("Exemption")), 0, rTPattern("Exemption"))

                                        'Calculation based on the Flat or Percentage
                                        If LocFlat > 0 Then
                                            ' A flat amount is used as the tax itself whatever the
                                            ' calculation method, although exemption and rounding
                                            ' still apply to it.
                                            LocTaxPercChg = LocFlat
                                        Else
                                            ' With neither a flat amount nor a percentage the
                                            ' method returns 0, yet pServiceTaxApplicable has
                                            ' already been set to True and no break-up is built.
                                            If LocPerc = 0 Then
                                                LocTaxPercChg = 0
                                                TaxPercChg = 0
                                                Exit Try
                                            Else
                                                ' For TaxCalcInd 1 the tax is added on top of the
                                                ' charge; otherwise the charge already includes it,
                                                ' so 118 at 18% gives 118*18/118 = 18.
                                                If oChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                                    'Tax Calculated Above Charges
                                                    'This condition is checked when Service Tax Percentage being changed in Authorization, Print, View or Cancellation
                                                    If pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso ((HttpContext.Current.Request("Autho") = 1) Or (HttpContext.Current.Request("IsView") = 1) Or (HttpContext.Current.Request("PrintPage") = 1) Or HttpContext.Current.Request("IsDel") > 0) Then
                                                        ' In authorisation, view, print or delete requests
                                                        ' with a default amount, the charge passed in
                                                        ' already holds the tax, so it is first reduced to
                                                        ' its base: 118*100/118 = 100, then 100*18/100 = 18.
                                                        LocTaxPercChg = pInOutComm_Chg * 100 / (100 + LocPerc)

                                                        'Taking the Charges after deducting the Service Tax to recalculate Service Tax
                                                        LocTaxPercChg = LocTaxPercChg * LocPerc / 100

                                                    Else
                                                        ' A normal entry taxes the charge directly: 100 at
                                                        ' 18% gives 18.
                                                        LocTaxPercChg = pInOutComm_Chg * LocPerc / 100
                                                    End If
                                                Else
                                                    'Tax Is Included In The Charges
                                                    LocTaxPercChg = pInOutComm_Chg * LocPerc / (100 + LocPerc)
                                                End If
                                            End If
                                        End If

                                        'Exemption Calculation. When Exemption Percentage is > 0, deduct the Service Tax based on the Exemption Percentage
                                        If LocExemPerc > 0 Then
                                            ' A 50% exemption on 18 leaves 18 - 9 = 9.
                                            LocTaxPercChg = LocTaxPercChg - (LocTaxPercChg * LocExemPerc / 100)
                                        End If

                                        If LocRound = 0 Then
                                            ' Truncated rather than rounded, so 0.359 becomes
                                            ' 0.35.
                                            LocTaxPercChg = Math.Floor(LocTaxPercChg * 100) / 100
                                        Else
                                            LocTaxPercChg = AmountRoundOff(LocTaxPercChg, LocRound, False)
                                        End If

                                        ' The running total starts with the base tax; add-ons are
                                        ' added to it below.
                                        TaxPercChg = LocTaxPercChg

                                        If oChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                            LocBreakUp = "Tax Calc Method ^Tax Calculated Above Charges^|"
                                        Else
                                            LocBreakUp = "Tax Calc Method ^Tax Is Included In The Charges^|"
                                        End If

                                        bTaxMaster = New bsTaxMaster
                                        ' The base tax line posts to the tax master's GL account
                                        ' when that record exists.
                                        If bTaxMaster.GetRecord(oChargesSubPatternSTaxMst.STaxCode) Then
                                            LocTaxGlAcno = bTaxMaster.GlAcNo
                                        End If
                                        bTaxMaster = Nothing

                                        ' The charge is reduced by the tax only when the tax is
                                        ' included, or when an above-charge tax was backed out of
                                        ' it in one of the request modes checked above; 118 - 18
                                        ' then leaves 100.
                                        If oChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                            If pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso ((HttpContext.Current.Request("Autho") = 1) Or (HttpContext.Current.Request("IsView") = 1) Or (HttpContext.Current.Request("PrintPage") = 1) Or HttpContext.Current.Request("IsDel") > 0) Then
                                                pInOutComm_Chg = pInOutComm_Chg - LocTaxPercChg
                                            End If
                                        Else
                                            pInOutComm_Chg = pInOutComm_Chg - LocTaxPercChg
                                        End If

                                        ' The placeholder in this entry is replaced in Finally
                                        ' with the final net charge.
                                        LocBreakUp = LocBreakUp & "Actual Charges Amount ^^¥|"

                                        ' The first voucher entry is the charge itself, with the
                                        ' charge number repeated, a placeholder amount, GL 0 and
                                        ' the profit-and-loss account.
                                        pOutSTaxVoucherInfo = pChargesNo & "^" & pChargesNo & "^" & pChargesNo & "^¥^0^" & pRetPLAcno & "|"

                                        LocBreakUp = LocBreakUp & "Tax Head/Pattern Name ^" & oChargesSubPatternSTaxMst.DispTaxCodeDescr & "/" & oChargesSubPatternSTaxMst.DispTaxPatCodeDescr & "^" & Format(LocTaxPercChg, "0.00") & "|"
                                        ' Each voucher entry has six caret-separated fields: item
                                        ' code, pattern code, charge number, amount, tax GL
                                        ' account and P&L account.
                                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & oChargesSubPatternSTaxMst.STaxCode & "^" & oChargesSubPatternSTaxMst.STaxPatCode & "^" & pChargesNo & "^" & LocTaxPercChg & "^" & LocTaxGlAcno & "^" & pRetPLAcno & "|"

                                        'Get the AddOn Tax
                                        dTAddOns = New dSTaxAddOns
                                        ' With no add-ons the method exits here, so later pattern
                                        ' rows are never examined.
                                        rTATemp = dTAddOns.GetListByTax_PatternCode(GetTaxCodeNo, GetTaxPatternNo)
                                        If rTATemp.Rows.Count = 0 Then
                                            Exit Try
                                        Else
                                            ' Add-ons are charged on the rounded base tax, not on
                                            ' the charge amount.
                                            For Each rTAddOns In rTATemp.Rows
                                                ' Reset so that a zero-rate add-on is not recorded
                                                ' with the previous row's amount.
                                                LocAddOnPercChg = 0

                                                ' LocPerc and LocExemPerc are reused here; the base
                                                ' tax no longer needs their values.
                                                LocPerc = IIf(IsDBNull(rTAddOns("Rate")), 0, rTAddOns("Rate"))
                                                LocExemPerc = IIf(IsDBNull(rTAddOns("Exemption")), 0, rTAddOns("Exemption"))

                                                If LocPerc > 0 Then
                                                    If oChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                                        ' A base tax of 18 with a 2% add-on gives 0.36.
                                                        LocAddOnPercChg = LocTaxPercChg * LocPerc / 100
                                                    Else
                                                        ' In the included method, 18*2/102 is about 0.3529,
                                                        ' which truncates to 0.35.
                                                        LocAddOnPercChg = LocTaxPercChg * LocPerc / (100 + LocPerc)
                                                    End If

                                                    If LocExemPerc > 0 And LocPerc > 0 Then
                                                        LocAddOnPercChg = LocAddOnPercChg - (LocAddOnPercChg * LocExemPerc / 100)
                                                    End If

                                                    If LocRound = 0 Then
                                                        LocAddOnPercChg = Math.Floor(LocAddOnPercChg * 100) / 100
                                                    Else
                                                        LocAddOnPercChg = AmountRoundOff(LocAddOnPercChg, LocRound, False)
                                                    End If
                                                    ' Each rounded add-on amount is added to the
                                                    ' returned total.
                                                    TaxPercChg = TaxPercChg + LocAddOnPercChg

                                                    If oChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                                        If pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso ((HttpContext.Current.Request("Autho") = 1) Or (HttpContext.Current.Request("IsView") = 1) Or (HttpContext.Current.Request("PrintPage") = 1) Or HttpContext.Current.Request("IsDel") > 0) Then
                                                            ' Follows the same rule as the base tax, so the net
                                                            ' charge is reduced only in the listed request
                                                            ' modes.
                                                            pInOutComm_Chg = pInOutComm_Chg - LocAddOnPercChg
                                                        End If
                                                    Else
                                                        pInOutComm_Chg = pInOutComm_Chg - LocAddOnPercChg
                                                    End If

                                                    ' Repeated deductions could push the net charge
                                                    ' below zero, so it is held at 0.
                                                    If pInOutComm_Chg < 0 Then
                                                        pInOutComm_Chg = 0
                                                    End If
                                                End If

                                                If LocAddOnPercChg > 0 Then
                                                    ' Each add-on posts to its own row's GL account, and
                                                    ' a null account is read as 0.
                                                    LocTaxGlAcno = IIf(IsDBNull(rTAddOns("GlAcNo")), 0, rTAddOns("GlAcNo"))

                                                    LocBreakUp = LocBreakUp & "AddOn Tax " & "^" & rTAddOns("Descr") & "^" & LocAddOnPercChg & "|"
                                                    ' Add-on voucher entries use the add-on item code in
                                                    ' place of the tax code.
                                                    pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & rTAddOns("TaxAddONItemCode") & "^" & oChargesSubPatternSTaxMst.STaxPatCode & "^" & pChargesNo & "^" & LocAddOnPercChg & "^" & LocTaxGlAcno & "^" & pRetPLAcno & "|"
                                                End If

                                            Next
                                            ' After the first matching slab is processed the loop
                                            ' stops, so at most one pattern row contributes tax.
                                            Exit Try
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    End If

                End If
            End If
        Catch ex As Exception
            ' The error is wrapped and rethrown; the Finally block still runs first.
            Throw LANVOVEXError(ex, "GetServiceTaxApplicable", gModuleName)
        Finally
            ' Finally runs on every exit, including each Exit Try, so the placeholder always
            ' receives the final net charge. In the included example it becomes 100.
            pOutSTaxBreakUp = Replace(LocBreakUp, "¥", pInOutComm_Chg)
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
            ' The return value is set here so that early exits return whatever total has been
            ' reached.
            GetServiceTaxApplicable = TaxPercChg

            ' References are released on every path.
            oChargesSubPatternSTaxMst = Nothing
            rTPTemp = Nothing
            dTPattern = Nothing
        End Try

    End Function

End Class
