' Works out a bank charge for an account from a charge pattern and sub-pattern held in the data
' layer, then adds service tax. GetRunTimeChgForPatternSubPattern reads the sub-pattern rule row,
' its slab rows and the account's charge rows through dChargeCalc. It then picks a slab for the
' supplied slab value and prices it as a flat amount, a per-unit or block charge, or a percentage,
' with a fixed add-on and minimum/maximum limits. TrnChgForFlat handles non-periodical charges: it
' reads the charge master and the account charge row, may record a row in rsFinalOutPut, hands a
' one-month window to FChGForFlat and rounds the result. Most lookup failures return 0 with
' ErrorStr set, while unexpected exceptions are rethrown wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ' 
    'Purpose    : To Calculate Charges for Particular Account and Charge on SubPattern Basis
    'Return     : Returns Slab Base Charges After Calculating Charges Calculations as per SubPattern's Rule
    'Modification : 06/02/2006
    '--------------------------------------------------------------------------------
    Public Function GetRunTimeChgForPatternSubPattern(ByVal pAcNo As Double, ByVal pChargesNo As Integer, ByVal pPatternNo As String, ByVal pSubPatternNo As String, ByRef pRetPLAcno As Double, Optional ByRef pSlabValue As Object = 0, Optional ByRef pBlockValue As Object = 0, Optional ByRef pBranchCode As Integer = 0, Optional ByRef pGetFixednFlatOnly As Boolean = False, Optional ByRef pGetForAcTypeZero As Boolean = False, Optional ByRef pDefChg_CommAmt As Decimal = 0.0, Optional ByRef pOutServiceTax As Decimal = 0.0, Optional ByRef pOutServiceTaxInfo As String = "", Optional ByRef pOutServiceTaxVouchInfo As String = "", Optional ByRef StopCharges As Decimal = 0.0, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal pNoofBook As Integer = 0, Optional ByVal decAmount As Decimal = 0) As Decimal
        Dim objChargeCalc As dChargeCalc
        Dim ldstGetPatSubPatTypeRule As DataTable
        Dim ldstGetPatSubPatSlabs As DataTable
        Dim ldstGetAcNoBrGradeAcTypeChg As DataTable
        Try
            Dim lintUnConsumedUnits As Object
            Dim lintBlockUnits As Object

            Dim lpatternNo As Object = pPatternNo
            Dim lsubPatternNo As Object = pSubPatternNo
            Dim lintBaseType As EnumClass.ChgCalcBasisEnum
            Dim lintRoundOpt As Short
            Dim lsngPercentage As Single
            Dim lintApplyAmtType As Short
            Dim lintSlabIndex As Short
            Dim lAmountonApplyAmt As Boolean
            Dim lsrGetAcNoBrGradeAcTypeChg As DataRow
            Dim ldtEnqTransfer As Object
            Dim lServiceTaxAmount As Decimal
            Dim NextInterestCreditDate As Object
            Dim RoundOffVal As Decimal

            Dim ldblChgAmt As Decimal
            ' The working date from FetchWorkingDate(0) is used both as the date for slab lookup
            ' and as the transaction date for the service tax calculation.
            ldtEnqTransfer = FetchWorkingDate(0)
            NextInterestCreditDate = ldtEnqTransfer

            objChargeCalc = New dChargeCalc

            ' The first row of the rule table drives the rest: ApplyAmtType decides whether a slab
            ' is looked up, Exempted can zero the charge, and RoundOff is passed to the service
            ' tax step.
            ldstGetPatSubPatTypeRule = objChargeCalc.GetPatSubPatTypeRule(lpatternNo, lsubPatternNo, lintBaseType, lsngPercentage, lintRoundOpt, lintApplyAmtType)

            ' Without a rule row nothing can be priced, so 0 is returned with ErrorStr set to
            ' Msg0209; only ErrorStr tells this apart from a real zero charge.
            If ldstGetPatSubPatTypeRule Is Nothing OrElse ldstGetPatSubPatTypeRule.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0209")
                Return 0.0
            End If
            'Change date 11/10/2006
            If Not (IsDBNull(ldstGetPatSubPatTypeRule.Rows(0)("Exempted"))) Then
                ' An exempted sub-pattern returns 0 before any slab, PL account or service tax
                ' work, so pRetPLAcno and the other ByRef outputs keep whatever values the caller
                ' passed in.
                If ldstGetPatSubPatTypeRule.Rows(0)("Exempted") = 1 Then
                    GetRunTimeChgForPatternSubPattern = 0
                    Exit Function
                End If
            End If

            ' Slab rows are required even when the charge turns out flat; an empty result returns
            ' 0 with Msg0210.
            ldstGetPatSubPatSlabs = objChargeCalc.GetPatSubPatSlabs(lpatternNo, pSubPatternNo)
            If ldstGetPatSubPatSlabs Is Nothing OrElse ldstGetPatSubPatSlabs.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0210")
                Return 0.0
            End If

            ' A branch code of 0 makes the lookup use gBranchCode for the account instead. The
            ' result is checked only when pAcNo is positive, so an account number of 0 does not
            ' need charge rows.
            ldstGetAcNoBrGradeAcTypeChg = objChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, IIf(pBranchCode = 0, gBranchCode(pAcNo), pBranchCode), 0, 0)

            If pAcNo > 0 Then
                If ldstGetAcNoBrGradeAcTypeChg Is Nothing OrElse ldstGetAcNoBrGradeAcTypeChg.Rows.Count = 0 Then
                    ErrorStr = "No Charges Found For Particular Account Type"
                    Return 0.0
                End If
            End If

            ' ApplyAmtType 1 and 5 set lAmountonApplyAmt, which leaves lintSlabIndex at 0, so the
            ' whole slab pricing block below is skipped and only the default commission and
            ' service tax can apply. Type 6, type 7 and any other value go through slab lookup on
            ' pSlabValue.
            If (ldstGetPatSubPatTypeRule.Rows(0)("ApplyAmtType") = 1) Then 'Balance At Start Day
                lAmountonApplyAmt = True
            ElseIf (ldstGetPatSubPatTypeRule.Rows(0)("ApplyAmtType") = 5) Then 'Pro Rata
                lAmountonApplyAmt = True
            ElseIf (ldstGetPatSubPatTypeRule.Rows(0)("ApplyAmtType") = 6) Then
                lAmountonApplyAmt = False
            ElseIf (ldstGetPatSubPatTypeRule.Rows(0)("ApplyAmtType") = 7) Then
                lAmountonApplyAmt = False 'Changed on Date 23/02/2006
                Dim lintRetAmtType As Boolean = False
                ' For type 7 the slab is looked up here and then again in the block below, because
                ' lAmountonApplyAmt is also False for it.
                lintSlabIndex = fFindSlabOnAmt(pSlabValue, NextInterestCreditDate, ldstGetPatSubPatSlabs, True)
            Else
                lAmountonApplyAmt = False
            End If
            ' fFindSlabOnAmt gives a 1-based slab position, hence Rows(index - 1). A result of -1
            ' means no slab matched, and the jump to ExitRun skips the PL account lookup and
            ' pricing, leaving the charge at 0.
            If lAmountonApplyAmt = False Then
                If Not IsNothing(pSlabValue) Then
                    lintSlabIndex = fFindSlabOnAmt(pSlabValue, NextInterestCreditDate, ldstGetPatSubPatSlabs, True)
                    If lintSlabIndex = -1 Then GoTo ExitRun
                    lsrGetAcNoBrGradeAcTypeChg = ldstGetPatSubPatSlabs.Rows(lintSlabIndex - 1)
                End If
            End If

            ' With pGetForAcTypeZero set, the PL account is looked up with account number 0
            ' instead of pAcNo.
            If pGetForAcTypeZero Then
                pRetPLAcno = GetPlAcNoForChg(pChargesNo, 0, pBranchCode)
            Else
                pRetPLAcno = GetPlAcNoForChg(pChargesNo, pAcNo, pBranchCode)
            End If


            ' A zero pBlockValue falls back to pSlabValue and is written back to the caller
            ' through ByRef, so the unit count defaults to the same value used to pick the slab.
            If lAmountonApplyAmt = False Then
                If pBlockValue = 0 Then
                    pBlockValue = pSlabValue
                End If
                lintBlockUnits = pBlockValue

            End If
            If lintSlabIndex > 0 Then
                lsrGetAcNoBrGradeAcTypeChg = ldstGetPatSubPatSlabs.Rows(lintSlabIndex - 1)
                ' A positive Flat amount wins outright: per-unit, block, percentage, Fixed and the
                ' limits are not applied. A nonzero pNoofBook multiplies it, so Flat 50 with 3
                ' books gives 150.
                If Not (IsDBNull(lsrGetAcNoBrGradeAcTypeChg("Flat"))) AndAlso (lsrGetAcNoBrGradeAcTypeChg("Flat") > 0) Then
                    If pNoofBook <> 0 Then
                        GetRunTimeChgForPatternSubPattern = pNoofBook * lsrGetAcNoBrGradeAcTypeChg("Flat")
                    Else
                        GetRunTimeChgForPatternSubPattern = lsrGetAcNoBrGradeAcTypeChg("Flat")
                    End If
                Else
                    ' Units still to charge are the block value divided by BlockNo, less the Free
                    ' allowance; without a positive BlockNo, the raw value less Free is used. For
                    ' example, block value 250, BlockNo 100 and Free 1 give 2.5 - 1 = 1.5.
                    If lsrGetAcNoBrGradeAcTypeChg("BlockNo") > 0 Then
                        lintUnConsumedUnits = lintBlockUnits / lsrGetAcNoBrGradeAcTypeChg("BlockNo")
                        lintUnConsumedUnits = lintUnConsumedUnits - IIf(IsDBNull(lsrGetAcNoBrGradeAcTypeChg("Free")), 0, lsrGetAcNoBrGradeAcTypeChg("Free"))
                    Else
                        lintUnConsumedUnits = lintBlockUnits
                        lintUnConsumedUnits = lintUnConsumedUnits - IIf(IsDBNull(lsrGetAcNoBrGradeAcTypeChg("Free")), 0, lsrGetAcNoBrGradeAcTypeChg("Free"))
                    End If
                    ' The per-unit charge uses the full block value, not the units left after
                    ' Free. A block or percentage result computed below replaces it rather than
                    ' adding to it.
                    If lsrGetAcNoBrGradeAcTypeChg("PerUnitCharge") > 0 Then
                        If pNoofBook <> 0 Then
                            GetRunTimeChgForPatternSubPattern = pNoofBook * lintBlockUnits * IIf(IsDBNull(lsrGetAcNoBrGradeAcTypeChg("PerUnitCharge")), 0, lsrGetAcNoBrGradeAcTypeChg("PerUnitCharge"))
                        Else
                            GetRunTimeChgForPatternSubPattern = lintBlockUnits * IIf(IsDBNull(lsrGetAcNoBrGradeAcTypeChg("PerUnitCharge")), 0, lsrGetAcNoBrGradeAcTypeChg("PerUnitCharge"))
                        End If
                    End If
                    ' pGetFixednFlatOnly forces this step even when the Free allowance covers
                    ' every unit, so Fixed and the Minimum limit still apply.
                    If lintUnConsumedUnits > 0 Or pGetFixednFlatOnly = True Then
                        If IsDBNull(lsrGetAcNoBrGradeAcTypeChg("Percentage")) OrElse lsrGetAcNoBrGradeAcTypeChg("Percentage") <= 0 Then
                            'Condition Changed for 'Blockcharges' on Date 12/10/2006
                            If lsrGetAcNoBrGradeAcTypeChg("BlockNo") > 0 Then
                                ' The block count is passed through Ceil before it is multiplied
                                ' by BlockCharge; a null BlockCharge gives 0.
                                lintUnConsumedUnits = Ceil(lintUnConsumedUnits, 1)
                                GetRunTimeChgForPatternSubPattern = lintUnConsumedUnits * IIf(IsDBNull(lsrGetAcNoBrGradeAcTypeChg("BlockCharge")), 0, lsrGetAcNoBrGradeAcTypeChg("BlockCharge"))
                            End If

                        Else
                            ' When getBankNature() is 11 and an amount is supplied, the percentage
                            ' is taken on decAmount times the units instead of on the units alone.
                            If getBankNature() = 11 And decAmount > 0 Then
                                GetRunTimeChgForPatternSubPattern = ((decAmount * lintUnConsumedUnits) * lsrGetAcNoBrGradeAcTypeChg("Percentage")) / 100
                            Else
                                ' For example, block value 5000, BlockNo 0, Free 0 and Percentage
                                ' 2 give 5000 * 2 / 100 = 100.
                                GetRunTimeChgForPatternSubPattern = (lintUnConsumedUnits * lsrGetAcNoBrGradeAcTypeChg("Percentage")) / 100
                            End If
                        End If
                        ' Fixed is then added and the total is held within limits: continuing the
                        ' example, Fixed 10 gives 110, and a Minimum of 150 raises it to 150. A
                        ' Minimum or Maximum of 0 or less sets no limit.
                        GetRunTimeChgForPatternSubPattern = GetRunTimeChgForPatternSubPattern + lsrGetAcNoBrGradeAcTypeChg("Fixed")
                        If GetRunTimeChgForPatternSubPattern < lsrGetAcNoBrGradeAcTypeChg("Minimum") Then
                            If lsrGetAcNoBrGradeAcTypeChg("Minimum") > 0 Then GetRunTimeChgForPatternSubPattern = lsrGetAcNoBrGradeAcTypeChg("Minimum")
                        ElseIf GetRunTimeChgForPatternSubPattern > lsrGetAcNoBrGradeAcTypeChg("Maximum") Then
                            If lsrGetAcNoBrGradeAcTypeChg("Maximum") > 0 Then GetRunTimeChgForPatternSubPattern = lsrGetAcNoBrGradeAcTypeChg("Maximum")
                        End If

                    End If
                End If
            End If
ExitRun:
            ' A positive pDefChg_CommAmt overrides any computed charge, including the 0 left when
            ' no slab matched.
            If pDefChg_CommAmt > 0 Then GetRunTimeChgForPatternSubPattern = pDefChg_CommAmt
            ' RoundOff, taken as 0 when null, is only passed on to the service tax calculation;
            ' the charge itself is not rounded here.
            If IsDBNull(ldstGetPatSubPatTypeRule.Rows(0)("RoundOff")) Then
                RoundOffVal = 0
            Else
                RoundOffVal = ldstGetPatSubPatTypeRule.Rows(0)("RoundOff")
            End If
            ' Bank nature 20 uses the AUCB variant of the service tax calculation. Both variants
            ' receive the pre-tax charge and the default commission.
            If getBankNature() = 20 Then
                lServiceTaxAmount = GetServiceTaxApplicableAUCB(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, ldtEnqTransfer, GetRunTimeChgForPatternSubPattern, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, RoundOffVal, pDefChg_CommAmt)
            Else
                lServiceTaxAmount = GetServiceTaxApplicable(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, ldtEnqTransfer, GetRunTimeChgForPatternSubPattern, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, RoundOffVal, pDefChg_CommAmt)
            End If
            ' The tax is reported separately through pOutServiceTax and also added into the
            ' returned amount, so the return value includes tax.
            pOutServiceTax = lServiceTaxAmount
            GetRunTimeChgForPatternSubPattern = GetRunTimeChgForPatternSubPattern + lServiceTaxAmount
            ' StopCharges is the tax-inclusive charge multiplied by pSlabValue. It is written only
            ' when the total is positive; otherwise the caller's value stays.
            If GetRunTimeChgForPatternSubPattern > 0 Then
                ldblChgAmt = GetRunTimeChgForPatternSubPattern
                StopCharges = ldblChgAmt * pSlabValue
            End If
        Catch ex As Exception
            ' Lookup failures above return 0 with ErrorStr set, so only unexpected exceptions
            ' reach this point; they are rethrown wrapped with the method and module names.
            Throw LANVOVEXError(ex, "GetRunTimeChgForPatternSubPattern", gModuleName)
        Finally
            objChargeCalc = Nothing
            ldstGetPatSubPatTypeRule = Nothing
            ldstGetPatSubPatSlabs = Nothing
            ldstGetAcNoBrGradeAcTypeChg = Nothing
        End Try
    End Function
    '--------------------------------------------------------------------------------
    '
    'Purpose    : To get Transaction Charge For Flat
    'Return     : Return a Double
    'Remarks    : 
    'Modification : 03/02/2006
    '--------------------------------------------------------------------------------
    Public Function TrnChgForFlat(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, _
                                ByVal pChargeNo As Integer, ByVal pTrnDate As Object, ByRef pPLAcno As Double, _
                                    Optional ByRef pOutServiceTax As Decimal = 0.0, _
                                    Optional ByRef pOutServiceTaxInfo As String = "", _
                                    Optional ByRef pOutServiceTaxVouchInfo As String = "") As Decimal
        ' Computes a one-month flat transaction charge and its service tax for a non-periodical
        ' charge. Unlike GetRunTimeChgForPatternSubPattern, the returned amount excludes tax,
        ' which is returned only through pOutServiceTax.
        Try
            Dim lObjChgMstr As bChargesMaster
            Dim ldbChargeCalc As dChargeCalc
            Dim lDtRulesTbl As DataTable
            Dim lDtSlabsTbl As DataTable
            Dim ldtGetAcNoBrGradeAcTypeChg As DataTable
            Dim lSubPattern As String
            Dim lintApplyAmtType As Short
            Dim lPatternNo As Object
            Dim llngPatSub As Short
            Dim lintBaseType As EnumClass.ChgCalcBasisEnum
            Dim lintBaseTypeNo As Short
            Dim lintRoundOpt As Short
            Dim lsngPercentage As Single
            Dim lRecoverDateAccording As Object
            Dim lcurrentDate, NextInterestCreditDate As Object

            Dim ldblChgAmt As Decimal
            ' sCreateFinalRs is called first on every run, before the charge master check, so it
            ' runs even when no charge is computed.
            sCreateFinalRs()
            ldbChargeCalc = New dChargeCalc
            lObjChgMstr = New bChargesMaster
            ' If the charge master record cannot be read, nothing below runs and the function
            ' returns the Decimal default of 0 without setting ErrorStr.
            If lObjChgMstr.GetRecord(pChargeNo) Then
                '-----------------------------------
                ' For Those Which are Not Periodical
                '-----------------------------------
                If (IsDBNull(lObjChgMstr.IsPeriodical)) Or lObjChgMstr.IsPeriodical = "1" Then
                    ' Periodical charges, and charges whose IsPeriodical is null, are not charged
                    ' here; the function returns 0 with no error.
                    Exit Function
                End If
                ' The account's charge rows are fetched with a branch argument of 0, not with a
                ' resolved branch code.
                ldtGetAcNoBrGradeAcTypeChg = ldbChargeCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
                ErrorStr = ""
                ' ErrorStr is cleared first, so Msg0211 is not appended to an earlier message. A
                ' Nothing result and an empty table are handled alike: the ErrorProcess event is
                ' raised with the message and 0 is returned.
                If ldtGetAcNoBrGradeAcTypeChg Is Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    TrnChgForFlat = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                End If
                If ldtGetAcNoBrGradeAcTypeChg.Rows.Count = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    TrnChgForFlat = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                End If
                ' Only the first charge row is used. A null PatternNo becomes an empty string, and
                ' a null PLAcNo becomes 0, which is also returned through pPLAcno.
                lPatternNo = IIf(IsDBNull(ldtGetAcNoBrGradeAcTypeChg.Rows(0)("PatternNo")), "", ldtGetAcNoBrGradeAcTypeChg.Rows(0)("PatternNo"))
                pPLAcno = IIf(IsDBNull(ldtGetAcNoBrGradeAcTypeChg.Rows(0)("PLAcNo")), 0, ldtGetAcNoBrGradeAcTypeChg.Rows(0)("PLAcNo"))
                lDtSlabsTbl = ldbChargeCalc.GetPatSubPatSlabs(lPatternNo, pSubPatNo)
                lSubPattern = pSubPatNo
                lDtRulesTbl = ldbChargeCalc.GetPatSubPatTypeRule(lPatternNo, lSubPattern, lintBaseType, lsngPercentage, lintRoundOpt, _
                                                lintApplyAmtType)
                ' ApplyAmtType is read only when slabs exist and BaseType only when rules exist;
                ' each defaults to 0 otherwise.
                If lDtSlabsTbl.Rows.Count <> 0 Then
                    llngPatSub = lDtRulesTbl.Rows(0)("ApplyAmtType")
                Else
                    llngPatSub = 0
                End If
                If (lDtRulesTbl.Rows.Count <> 0) Then
                    lintBaseTypeNo = IIf(IsDBNull(lDtRulesTbl.Rows(0)("BaseType")), 0, lDtRulesTbl.Rows(0)("BaseType"))
                Else
                    lintBaseTypeNo = 0
                End If
                ' pTrnDate must convert with CDate; it is used both as the start of the charging
                ' window and as the current date.
                lRecoverDateAccording = CDate(pTrnDate)
                lcurrentDate = CDate(pTrnDate)
                ' When IsCalForPeriodical is 1 and the account's Frequency is null or 1, no flat
                ' charge is taken and the result stays 0.
                If (IsDBNull(ldtGetAcNoBrGradeAcTypeChg.Rows(0)("Frequency")) OrElse _
                    ldtGetAcNoBrGradeAcTypeChg.Rows(0)("Frequency") = 1) And _
                    IsCalForPeriodical = 1 Then
                    TrnChgForFlat = 0
                    '-------------------
                    'Changed on Date 09/03/2006
                Else
                    Dim lstartdate As Object
                    Dim lToDate As Object
                    lstartdate = CDate(lRecoverDateAccording)
                    ' The window runs one calendar month from the transaction date. DateAdd moves
                    ' a day that does not exist in the next month to that month's last day, so the
                    ' 31st moved into a 30-day month lands on the 30th.
                    lToDate = DateAdd(DateInterval.Month, 1, lstartdate)
                    Dim rsFinalOutPutTemp As DataTable
                    ' In periodical calculation mode, a summary row is appended to the shared
                    ' rsFinalOutPut table; the branch code goes into brGrade. Setting the local to
                    ' Nothing drops only the local reference, not the added row.
                    If IsCalForPeriodical = 1 Then
                        rsFinalOutPutTemp = rsFinalOutPut
                        Dim rowTemp As DataRow
                        rowTemp = rsFinalOutPutTemp.NewRow
                        rowTemp("PatternNo") = lPatternNo
                        rowTemp("SubPatternNo") = pSubPatNo
                        rowTemp("brGrade") = pBranchCode
                        If lDtRulesTbl.Rows.Count <> 0 Then
                            rowTemp("ApplAmtType") = lDtRulesTbl.Rows(0)("ApplyAmtType")
                        Else
                            rowTemp("ApplAmtType") = 0
                        End If
                        rowTemp("Acno") = pAcNo
                        rowTemp("PLAcNo") = ldtGetAcNoBrGradeAcTypeChg.Rows(0)("PLAcNo")
                        rsFinalOutPutTemp.Rows.Add(rowTemp)
                        rsFinalOutPutTemp = Nothing
                    End If
                    ' FChGForFlat prices the first one-month window from the slab rows of this
                    ' pattern and sub-pattern; this is the amount returned.
                    ldblChgAmt = FChGForFlat(pAcNo, lDtSlabsTbl, lstartdate, lToDate)
                    NextInterestCreditDate = CDate(lToDate)
                    lstartdate = CDate(lToDate)
                    lToDate = DateAdd(DateInterval.Month, 1, lstartdate)
                    If (CDate(lToDate) > CDate(lcurrentDate)) AndAlso (CDate(lstartdate) < CDate(lcurrentDate)) Then
                        lToDate = CDate(lcurrentDate)
                    End If
                End If
                ' Math.Round uses its default round-half-to-even rule, so 12.345 becomes 12.34 and
                ' 12.355 becomes 12.36.
                TrnChgForFlat = Math.Round(ldblChgAmt, 2)
                ' Service tax is computed on the rounded charge, with RoundOff and default
                ' commission both 0 and the transaction date as the tax date.
                pOutServiceTax = GetServiceTaxApplicable(pChargeNo, pPLAcno, lPatternNo, lSubPattern, pTrnDate, TrnChgForFlat, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, False, 0, 0)
            End If
        Catch ex As Exception
            ' Any failure, including a pTrnDate that CDate cannot convert, is rethrown wrapped
            ' with the method and module names.
            Throw LANVOVEXError(ex, "TrnChgForFlat", gModuleName)
        End Try
    End Function

End Class
