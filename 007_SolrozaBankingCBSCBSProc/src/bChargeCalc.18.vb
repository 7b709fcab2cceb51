' Computes service tax on a charge from slab-based tax patterns and builds the breakup and voucher
' strings that describe it, and runs a period charge calculation over ranges of branches and
' account types. The tax function reads the sub-pattern's tax setup and uses the first slab valid
' on the working date whose amount range covers the charge. It computes the tax and splits off
' add-on shares, and its Finally block replaces the "¥" placeholder with the final net charge. The
' period routine reads class-level ranges, dates and flags (StartBranch, EndBranch, StartAcType,
' EndAcType, Startdate, EndDate, PartyEffect, rsFinalOutPut) that must be set before it is called.
' For each branch and account type it builds a temp table and processes each account, then calls
' ApplyCharge at the end.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSCommon
Imports System.Web
Imports System.Web.HttpContext
Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the total tax, meaning the head portion plus all add-ons. pInOutComm_Chg is
    ''' normalised on entry and, in included-tax mode or on the request-driven reverse path, reduced
    ''' by the tax so the caller gets back the net charge. pServiceTaxApplicable and pOutTaxCalcInd
    ''' are only set when an active sub-pattern record exists.
    ''' </summary>
    Private Function GetServiceTaxApplicableAUCB(ByVal pChargesNo As Integer, ByVal pRetPLAcno As Double, ByVal pPatternNo As String, ByVal pSubPatternNo As String, _
                                                       ByVal pWorkingDate As Object, ByRef pInOutComm_Chg As Decimal, ByRef pOutTaxCalcInd As Byte, ByRef pOutSTaxBreakUp As String, ByRef pOutSTaxVoucherInfo As String, _
                                                       Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByRef pChargesRoundOff As Decimal = 0, Optional ByVal pDefChg_CommAmt As Decimal = 0) As Decimal
        Dim lccTaxAbleAmt As Decimal
        Dim lTaxGlAcno As Double
        Dim lTotalTaxAmt As Decimal
        Dim lOutSTaxAddonBreakUp As String = ""
        Dim lOutSTaxAddOnItems As String
        Dim lOutSTaxVouchInfoAddOn As String
        Dim lFlat As Decimal
        Dim lAddOnTaxAmount As Decimal
        Dim lTaxPercentage As Single
        Dim lAddOnTaxPercentage As Single
        Dim lExemption As Single
        Dim lPercentage As Single
        Dim lRoundOff As Decimal
        Dim lSTaxCode As Short
        Dim lSTaxPatCode As Short
        Dim lBsTaxMaster As bsTaxMaster
        Dim lbChargesSubPatternSTaxMst As bChargesSubPatternSTaxMst
        Dim lbSTaxAddOns As dSTaxAddOns
        Dim lbSTaxPatterns As dSTaxPatterns
        Dim lVoucherLogAddOns As String
        Dim lVoucherLog As String
        Dim lrsSTaxAddOns As Data.DataTable
        Dim lrsSTaxPatterns As Data.DataTable
        Try
            ' The charge is normalised before slab matching, and all later steps use the adjusted
            ' value. With no round-off step it is truncated to two decimals, so 12.349 becomes
            ' 12.34. Zero and negative charges are left unchanged.
            If pInOutComm_Chg > 0 Then
                If pChargesRoundOff = 0 Then
                    pInOutComm_Chg = System.Math.Floor(pInOutComm_Chg * 100) / 100
                Else
                    pInOutComm_Chg = AmountRoundOff(pInOutComm_Chg, pChargesRoundOff, False)
                End If
            End If
            lccTaxAbleAmt = 0
            ' The result starts at 0, so every early exit (no sub-pattern, status 2, no matching
            ' slab, zero percentage) returns no tax.
            GetServiceTaxApplicableAUCB = 0
            ' Starting empty means the Finally replace and the caller see an empty voucher string
            ' whenever no slab applies.
            pOutSTaxVoucherInfo = ""
            lbChargesSubPatternSTaxMst = New bChargesSubPatternSTaxMst
            'Service Tax Addon
            If lbChargesSubPatternSTaxMst.GetRecord(pPatternNo, pSubPatternNo) Then
                ' A status of 2 skips tax entirely, and pServiceTaxApplicable then keeps whatever
                ' value the caller passed in.
                If lbChargesSubPatternSTaxMst.Status <> 2 Then
                    pServiceTaxApplicable = True
                    pOutTaxCalcInd = lbChargesSubPatternSTaxMst.TaxCalcInd
                    lSTaxCode = lbChargesSubPatternSTaxMst.STaxCode
                    lSTaxPatCode = lbChargesSubPatternSTaxMst.STaxPatCode
                    lbSTaxPatterns = New dSTaxPatterns
                    lrsSTaxPatterns = lbSTaxPatterns.GetListByTaxCode_PatternCode(lSTaxCode, lSTaxPatCode)
                    If lrsSTaxPatterns.Rows.Count <> 0 Then
                        ' Rows with a null ValidTo are skipped. The first row still valid on the
                        ' working date whose FromRS..ToRS range includes the charge, with both
                        ' ends inclusive, decides the result. Exit Function follows it, so any
                        ' later matching rows are ignored.
                        For Each objrow As Data.DataRow In lrsSTaxPatterns.Rows
                            If Not IsDBNull(objrow("ValidTo")) Then
                                If CDate(objrow("ValidTo")) >= CDate(pWorkingDate) AndAlso (CDec(objrow("ToRS")) >= pInOutComm_Chg And CDec(objrow("FromRS")) <= pInOutComm_Chg) Then
                                    ' Null columns in the slab row count as zero.
                                    lFlat = IIf(IsDBNull(objrow("Flat")), 0, objrow("Flat"))
                                    lPercentage = IIf(IsDBNull(objrow("Percentage")), 0, objrow("Percentage"))
                                    lRoundOff = IIf(IsDBNull(objrow("Round")), 0, objrow("Round"))
                                    lExemption = IIf(IsDBNull(objrow("Exemption")), 0, objrow("Exemption"))
                                    ' A positive flat amount overrides the percentage, so a flat
                                    ' value of 5 gives a tax of 5 whatever the charge is.
                                    ' Exemption and rounding are still applied to it afterwards.
                                    If lFlat > 0 Then
                                        lTotalTaxAmt = lFlat
                                    Else
                                        ' Leaves with a zero result and an empty breakup and
                                        ' voucher string, because the Finally block only replaces
                                        ' the placeholder in empty strings.
                                        If lPercentage = 0 Then
                                            lTotalTaxAmt = 0
                                            lccTaxAbleAmt = 0
                                            Exit Function
                                        End If
                                        ' TaxCalcInd 1 means the tax is charged on top of the
                                        ' charge. The reverse formula is used only when a default
                                        ' charge amount is passed and the current web request has
                                        ' Autho, IsView or PrintPage equal to 1, or IsDel above 0.
                                        ' Outside a web request HttpContext.Current is Nothing, so
                                        ' the forward formula is used.
                                        If lbChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                            'Charges Calculated Above or Before Tax
                                            If pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso (HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0) Then
                                                ' The charge is taken back out of the gross, e.g.
                                                ' 110 at 10%: 110 * 100 / 110 = 100, then 10.
                                                lTotalTaxAmt = (pInOutComm_Chg * 100) / (100 + lPercentage)
                                                lTotalTaxAmt = (lTotalTaxAmt * lPercentage) / 100
                                            Else
                                                ' Forward calculation: a charge of 100 at 10% gives
                                                ' a tax of 10.
                                                lTotalTaxAmt = (pInOutComm_Chg * lPercentage) / 100
                                            End If
                                        Else
                                            ' Here the tax is already inside the charge: 110 at
                                            ' 10% gives 110 * 10 / 110 = 10.
                                            lTotalTaxAmt = (pInOutComm_Chg * lPercentage) / (100 + lPercentage)
                                        End If
                                    End If
                                    ' The exemption is a percentage of the tax that is removed, so
                                    ' a tax of 10 with a 20% exemption becomes 8.
                                    If lExemption > 0 Then
                                        lTotalTaxAmt = lTotalTaxAmt - (lTotalTaxAmt * lExemption / 100)
                                    End If
                                    ' Uses the same two-decimal truncation as the charge when the
                                    ' slab gives no round-off step.
                                    If lRoundOff = 0 Then
                                        lTotalTaxAmt = Math.Floor(lTotalTaxAmt * 100) / 100
                                    Else
                                        lTotalTaxAmt = AmountRoundOff(lTotalTaxAmt, lRoundOff, False)
                                    End If
                                    ' Each breakup segment has the form "label^value|", and this
                                    ' first segment records which calculation mode was used.
                                    If lbChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                        lOutSTaxAddonBreakUp = "Tax Calc Method ^Tax Calculated Above Charges^|"
                                    Else
                                        lOutSTaxAddonBreakUp = "Tax Calc Method ^Tax Is Included In The Charges^|"
                                    End If
                                    lBsTaxMaster = New bsTaxMaster
                                    ' The tax head's GL account is used for the head voucher
                                    ' segment and stays 0 if the tax master record is not found.
                                    If lBsTaxMaster.GetRecord(lbChargesSubPatternSTaxMst.STaxCode) Then
                                        lTaxGlAcno = lBsTaxMaster.GlAcNo
                                    End If
                                    lBsTaxMaster = Nothing
                                    ' The charge is reduced by the tax only in included-tax mode
                                    ' or on the reverse path. In included-tax mode, for example,
                                    ' 110 becomes 100. In plain on-top mode the caller keeps the
                                    ' charge it passed in.
                                    If lbChargesSubPatternSTaxMst.TaxCalcInd = 1 Then
                                        If pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso (HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0) Then
                                            pInOutComm_Chg = pInOutComm_Chg - lTotalTaxAmt
                                        End If
                                    Else
                                        pInOutComm_Chg = pInOutComm_Chg - lTotalTaxAmt
                                    End If
                                    ' This second AmountRoundOff call uses the default for its
                                    ' third argument. The charge has already been reduced using
                                    ' the value computed before this call.
                                    If lRoundOff > 0 Then
                                        lTotalTaxAmt = AmountRoundOff(lTotalTaxAmt, lRoundOff)
                                    End If
                                    ' The "¥" placeholder stands for the net charge, which is only
                                    ' known after the add-ons are processed and is filled in by
                                    ' the Finally block.
                                    lOutSTaxAddonBreakUp = lOutSTaxAddonBreakUp & "Actual Charges Amount ^^¥|"
                                    ' The first voucher segment repeats the charge number three
                                    ' times, then holds the amount placeholder, a 0 and the PL
                                    ' account.
                                    lVoucherLog = pChargesNo & "^" & pChargesNo & "^" & pChargesNo & "^¥^0^" & pRetPLAcno
                                    lbSTaxAddOns = New dSTaxAddOns
                                    lrsSTaxAddOns = lbSTaxAddOns.GetListByTax_PatternCode(lSTaxCode, lSTaxPatCode)
                                    ' With no add-on rows the whole tax stays on the tax head and
                                    ' no add-on segments are written.
                                    If lrsSTaxAddOns.Rows.Count = 0 Then lVoucherLogAddOns = ""
                                    ' Each add-on takes the share Rate / Percentage of the tax. A
                                    ' tax of 10 at 10% with an add-on rate of 2 gives 2.00, and an
                                    ' add-on exemption of 50 then halves it to 1. Add-on amounts
                                    ' accumulate in the function result, separate from
                                    ' lTotalTaxAmt.
                                    For Each objAddOnRow As Data.DataRow In lrsSTaxAddOns.Rows
                                        lAddOnTaxAmount = 0
                                        lAddOnTaxPercentage = IIf(IsDBNull(objAddOnRow("Rate")), 0, objAddOnRow("Rate"))
                                        lTaxPercentage = IIf(IsDBNull(objAddOnRow("Exemption")), 0, objAddOnRow("Exemption"))
                                        If lAddOnTaxPercentage > 0 AndAlso lPercentage > 0 Then
                                            lAddOnTaxAmount = Math.Round((lTotalTaxAmt * lAddOnTaxPercentage) / lPercentage, 2)
                                            If lTaxPercentage > 0 And lAddOnTaxPercentage > 0 Then
                                                lAddOnTaxAmount = lAddOnTaxAmount - (lAddOnTaxAmount * lTaxPercentage / 100)
                                            End If
                                            ' Until the loop ends, the function result holds only
                                            ' the running sum of the add-on amounts.
                                            GetServiceTaxApplicableAUCB = GetServiceTaxApplicableAUCB + lAddOnTaxAmount
                                            If lbChargesSubPatternSTaxMst.TaxCalcInd = 1 AndAlso pDefChg_CommAmt > 0 AndAlso HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso (HttpContext.Current.Request("Autho") = 1 Or HttpContext.Current.Request("IsView") = 1 Or HttpContext.Current.Request("PrintPage") = 1 Or HttpContext.Current.Request("IsDel") > 0) Then
                                                ' On the reverse path each add-on is also removed
                                                ' from the charge, and the check below stops the
                                                ' charge from going below zero.
                                                pInOutComm_Chg = pInOutComm_Chg - lAddOnTaxAmount
                                            End If
                                            If pInOutComm_Chg < 0 Then
                                                pInOutComm_Chg = 0
                                            End If
                                        End If
                                        ' Add-ons whose amount is zero, for example those with a
                                        ' zero or null rate, write no breakup item and no voucher
                                        ' segment.
                                        If lAddOnTaxAmount > 0 Then
                                            lTaxGlAcno = IIf(IsDBNull(objAddOnRow("GlAcNo")), 0, objAddOnRow("GlAcNo"))
                                            lOutSTaxAddOnItems = lOutSTaxAddOnItems & _
                                                                "AddOn Tax " & _
                                                                 "^" & objAddOnRow("Descr") & _
                                                                 "^" & lAddOnTaxAmount & _
                                                                 "|"
                                            ' Each add-on voucher segment holds six
                                            ' caret-separated fields: item code, pattern code,
                                            ' charge number, amount, GL account and PL account.
                                            lVoucherLogAddOns = lVoucherLogAddOns & _
                                                                        objAddOnRow("TaxAddONItemCode") & _
                                                                        "^" & lbChargesSubPatternSTaxMst.STaxPatCode & _
                                                                        "^" & pChargesNo & _
                                                                        "^" & lAddOnTaxAmount & _
                                                                        "^" & lTaxGlAcno & _
                                                                        "^" & pRetPLAcno & _
                                                                        "|"
                                        End If
                                    Next
                                    ' The head keeps what remains after the add-ons, so 10 - 2 = 8
                                    ' and the head plus the add-ons still add up to the full tax.
                                    lTotalTaxAmt = lTotalTaxAmt - GetServiceTaxApplicableAUCB
                                    ' The breakup shows the head or pattern names with the head
                                    ' amount to two decimals, followed by the add-on items.
                                    lOutSTaxAddonBreakUp = lOutSTaxAddonBreakUp & "Tax Head/Pattern Name ^" & lbChargesSubPatternSTaxMst.DispTaxCodeDescr & "/" & lbChargesSubPatternSTaxMst.DispTaxPatCodeDescr & "^" & Format(lTotalTaxAmt, "0.00") & "|" & lOutSTaxAddOnItems
                                    lOutSTaxVouchInfoAddOn = lbChargesSubPatternSTaxMst.STaxCode & "^" & lbChargesSubPatternSTaxMst.STaxPatCode & "^" & pChargesNo & "^" & lTotalTaxAmt & "^" & lTaxGlAcno & "^" & pRetPLAcno
                                    ' The result becomes head plus add-ons again, 8 + 2 = 10 in
                                    ' the example, and is then rounded with the slab's step when
                                    ' one is given.
                                    GetServiceTaxApplicableAUCB = lTotalTaxAmt + GetServiceTaxApplicableAUCB
                                    If lRoundOff > 0 Then
                                        GetServiceTaxApplicableAUCB = AmountRoundOff(GetServiceTaxApplicableAUCB, lRoundOff)
                                    End If
                                    ' The voucher info is built as charge segment | head segment |
                                    ' add-on segments.
                                    pOutSTaxVoucherInfo = lVoucherLog & "|" & lOutSTaxVouchInfoAddOn & "|" & lVoucherLogAddOns
                                    Exit Function
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

            ' Wraps the exception with this method's name and the module name before rethrowing
            ' it.
            Throw LANVOVEXError(ex, "GetServiceTaxApplicableAUCB", gModuleName)
        Finally
            ' Finally also runs after each Exit Function, so the placeholder always receives the
            ' final pInOutComm_Chg. pOutSTaxBreakUp is always assigned and is empty when no slab
            ' matched.
            lOutSTaxAddonBreakUp = Replace(lOutSTaxAddonBreakUp, "¥", pInOutComm_Chg)
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
            pOutSTaxBreakUp = lOutSTaxAddonBreakUp
            lbChargesSubPatternSTaxMst = Nothing
            lrsSTaxPatterns = Nothing
            lbSTaxPatterns = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing. It relies on class-level ranges and dates and on the per-account and
    ''' ApplyCharge routines to do the actual charging. When pForSingleAcNo is non-zero, each branch
    ''' and account-type query is narrowed to that account.
    ''' </summary>
    Function SplfCalculateChargesForPeriod(Optional ByRef pForSingleAcNo As Double = 0, Optional ByVal blnFollowBaseTypeRules As Boolean = True, Optional pCalBasisValue As Object = Nothing, Optional pTerminalId As Integer = 1, Optional pCheckBalance As Boolean = False, Optional ByVal pGenerateSingleVoucherForPL As Boolean = False) As Object
        Dim lTempTableName As String
        Dim lDate As Date
        Dim lbChargeCalc As dChargeCalc = New dChargeCalc
        Dim lbAccType As dAccountType
        Dim lbGradeAcType As dBrGradeAcTypeCharges
        Dim lbBranch As dBranchMaster
        Dim lMessage As String
        Dim lTAcno As Double
        Dim lFAcno As Double
        Dim lName As String
        Dim rsMaster As Data.DataTable
        Dim rsAcType As Data.DataTable
        Dim lbAccounts As dAccounts
        Dim rsBranch As Data.DataTable
        Dim i As Integer
        Try
            lbBranch = New dBranchMaster
            lbAccType = New dAccountType
            lbAccounts = New dAccounts
            lbGradeAcType = New dBrGradeAcTypeCharges
            ' Both ranges come from class-level fields and are read once, then crossed in the
            ' nested loops below.
            rsBranch = lbBranch.GetRangeOfRecords(StartBranch, EndBranch)
            rsAcType = lbAccType.GetRangeOfRecords(StartAcType, EndAcType)
            For Each objRowBranch As Data.DataRow In rsBranch.Rows
                For Each objAcType As Data.DataRow In rsAcType.Rows
                    ' Zero means every account of this type in this branch is processed.
                    If pForSingleAcNo = 0 Then
                        rsMaster = lbAccounts.GetRangeOfRecordsForAcMst(objAcType("Code"), objRowBranch("Code"))
                    Else
                        rsMaster = lbAccounts.GetRangeOfRecordsForAcMst(objAcType("Code"), objRowBranch("Code"), pForSingleAcNo)
                    End If
                    ' The temp table name includes the terminal id, so different terminals work on
                    ' separate tables. Its prefix depends on the database type.
                    If lbChargeCalc.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        lTempTableName = "##Charges" & pTerminalId
                    Else
                        lTempTableName = "Charges" & pTerminalId
                    End If
                    ' The two account numbers come from the same branch and type with the flag
                    ' True and False. They are passed with Startdate to build the temp table
                    ' before any account in the range is processed.
                    lTAcno = GetAccountNumberFromACType(objRowBranch("code"), objAcType("Code"), True)
                    lFAcno = GetAccountNumberFromACType(objRowBranch("code"), objAcType("Code"), False)
                    lbChargeCalc.CreateTempTableForMinBal(lTempTableName, lTAcno, lFAcno, Startdate)
                    ' The counter restarts for each branch and type pair, so the progress message
                    ' counts within one account type.
                    i = 0
                    For Each objDrow As Data.DataRow In rsMaster.Rows
                        lName = IIf(IsDBNull(objDrow("Name")), "", objDrow("Name"))
                        lDate = objDrow("OpeningDate")
                        i = i + 1
                        lMessage = "Processing Record " & i & "\" & rsMaster.Rows.Count & " For A/c type " & objAcType("AlphaCode")
                        ' Each account is charged individually, with the type's
                        ' ChargeReceivedAccount and the progress message passed along.
                        CalculateChargesOnMinimumBalanceSPL(objDrow("AcNo"), pTerminalId, objAcType("ChargeReceivedAccount"), lMessage)
                    Next
                    'Main Process for AccountType Over
                Next
            Next
            ' Charges are posted only when PartyEffect is set and rsFinalOutPut has been filled
            ' during processing.
            If PartyEffect Then
                If rsFinalOutPut Is Nothing Then
                Else
                    ApplyCharge(Startdate, EndDate, StartBranch, EndBranch, pCheckBalance, pGenerateSingleVoucherForPL)
                End If
            End If
            Return Nothing
        Catch ex As Exception

            ' Wraps the exception with this method's name and the module name before rethrowing
            ' it.
            Throw LANVOVEXError(ex, "SplfCalculateChargesForPeriod", gModuleName)
        Finally
            ' Only the Oracle-path table is dropped here. lTempTableName holds the name built in
            ' the last loop iteration.
            If lbChargeCalc.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                lbChargeCalc.DropTempTableExist(lTempTableName, False)
            End If
            lbBranch = Nothing
            lbAccType = Nothing
            lbAccounts = Nothing
        End Try
    End Function
End Class
