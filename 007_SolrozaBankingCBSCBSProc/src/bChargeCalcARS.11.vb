' Works out how a charge should be recovered from an account and computes the charge amount, with
' tax, from a charge pattern and sub-pattern. GetFunTypeForGivenPatnSubPat reads the account's
' charge row, the charge master and the pattern rule row, and maps them to a ChgCalFunction
' category. GetRunTimeChgForPatternSubPattern reads the same rule row plus the pattern's slab
' table, picks a slab, prices it and adds tax. Both read their data through a dChargeCalc
' instance. When data is missing they return a fallback value, with a message in ErrorStr in most
' cases, while exceptions are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass



Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

#Region "TableLevel function"

#Region "Charge Calculation"

    ''' <summary>
    ''' Classifies a charge by how it is recovered. It checks, in order, that the account has a
    ''' charge row, that the charge is applicable, that the account's branch exists and that the
    ''' pattern has a rule row. It then maps ApplyAmtType and BaseType to two flags and from them
    ''' picks the category. The PL account number and the raw apply and base types come back through
    ''' the ByRef parameters.
    ''' </summary>
    Public Function GetFunTypeForGivenPatnSubPat(ByVal pAcNo As Double, ByVal pChargesNo As Short, ByVal pBranchCode As Integer, ByRef pPatNo As String, ByRef pSubPatNo As String, ByRef pPLAcno As Double, Optional ByRef pRefApplyAmtType As Short = 0, Optional ByRef pRefBaseType As Short = 0) As ChgCalFunction
        Dim lTable As DataTable
        Dim lAcNoBrChgRS As DataTable
        Dim lChgMaster As bChargesMaster
        Dim lBrMaster As bBranchMaster
        Dim lAcMaster As bAccountMaster
        Dim lGetLastBal As Boolean

        Dim lChgPattern As Object

        Dim lBaseType As ChgCalcBasisEnum
        Dim lBasePercentage As Single
        Dim lApplyAmtType As Short
        Dim dcChgCalc As dChargeCalc
        Dim lTmpBaseType As Short
        Dim lAllowPartRecovery As Boolean

        Try
            lAcMaster = New bAccountMaster
            lChgMaster = New bChargesMaster
            lBrMaster = New bBranchMaster
            dcChgCalc = New dChargeCalc

            ' The three zero arguments ask for the account's charge row without a branch, grade or
            ' account type filter. Both an absent table and an empty one are reported with Msg0207
            ' through the ErrorProcess event.
            lAcNoBrChgRS = dcChgCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, 0, 0, 0)
            If lAcNoBrChgRS Is Nothing Then
                lChgPattern = 0
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NoAcNoRecordFound
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            ElseIf lAcNoBrChgRS.Rows.Count = 0 Then
                lChgPattern = 0
                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NoAcNoRecordFound
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0207")
                RaiseEvent ErrorProcess(ErrorStr)
                Exit Function
            Else
                lChgPattern = lAcNoBrChgRS.Rows(0).Item("PatternNo")
                If lChgMaster.GetRecord(pChargesNo) Then
                    ' A charge flagged as not applicable ends with NoAcNoRecordFound and Msg0208
                    ' in ErrorStr, but no ErrorProcess event is raised, unlike the no-record case
                    ' above.
                    If lChgMaster.IsApplicable = 0 And Not IsDBNull(lChgMaster.IsApplicable) Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0208") & "|"
                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.NoAcNoRecordFound
                        Exit Function
                    Else
                        ' If the branch derived from the account number has no record, the nested
                        ' If chain falls through without assigning the result, so the function
                        ' returns the default value of ChgCalFunction.
                        If lBrMaster.GetRecord(gBranchCode(pAcNo)) Then
                            ' A null PLAcNo in the account's charge row is returned as 0 rather
                            ' than left unchanged in the caller's variable.
                            If IsDBNull(lAcNoBrChgRS.Rows(0).Item("PLAcNo")) = True Then
                                pPLAcno = 0
                            Else
                                pPLAcno = lAcNoBrChgRS.Rows(0).Item("PLAcNo")
                            End If

                            ' pPatNo and pSubPatNo select the rule row. The call also fills the
                            ' ByRef locals, and two of these, the apply type and the temporary
                            ' base type, are passed back to the caller just below.
                            lTable = dcChgCalc.GetPatSubPatTypeRule(pPatNo, pSubPatNo, lBaseType, lBasePercentage, lApplyAmtType, lTmpBaseType)
                            If lTable Is Nothing Then
                                GetFunTypeForGivenPatnSubPat = ChgCalFunction.NoAcNoRecordFound
                                Exit Function
                            Else
                                If lTable.Rows.Count = 0 Then
                                    GetFunTypeForGivenPatnSubPat = ChgCalFunction.NoAcNoRecordFound
                                    Exit Function
                                Else
                                    pRefApplyAmtType = lApplyAmtType
                                    pRefBaseType = lTmpBaseType
                                    ' Outstanding, OD and UTRS amounts all count as recovering
                                    ' against the last balance. A BlockValue apply type returns
                                    ' PartialChgDueOnBlockValueArrear at once, so the base type
                                    ' and periodical checks never run for it.
                                    Select Case lTable.Rows(0).Item("ApplyAmtType")
                                        Case ChgApplyAmtTypeEnum.OutstandingAmt
                                            lGetLastBal = True
                                        Case ChgApplyAmtTypeEnum.ODAmt
                                            lGetLastBal = True
                                        Case ChgApplyAmtTypeEnum.UTRSAmt
                                            lGetLastBal = True
                                        Case ChgApplyAmtTypeEnum.BlockValue
                                            lGetLastBal = False
                                            lAllowPartRecovery = False
                                            GetFunTypeForGivenPatnSubPat = ChgCalFunction.PartialChgDueOnBlockValueArrear
                                            Exit Function
                                        Case Else
                                            lGetLastBal = False
                                    End Select

                                    ' Only CurrentLimitAmt and AdhocLimit allow part recovery.
                                    ' Every other base type listed, and any type not listed,
                                    ' leaves the flag False.
                                    Select Case lTable.Rows(0).Item("BaseType")
                                        Case ChgCalBaseTypeEnum.SancAmt
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.GrantAmt
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.CurrentLimitAmt
                                            lAllowPartRecovery = True
                                        Case ChgCalBaseTypeEnum.AccountBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.StockBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.DebitBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.InterestBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.LimitAmt
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.CurrentLimitDebkBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.LimitDebitBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.GovtExpr
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.DroppLinesWithdraw
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.DrawingPowerBal
                                            lAllowPartRecovery = False
                                        Case ChgCalBaseTypeEnum.AdhocLimit
                                            lAllowPartRecovery = True
                                    End Select

                                    ' A periodical charge takes priority over the recovery matrix.
                                    ' Otherwise the two flags pick one of four categories. For
                                    ' example, ApplyAmtType ODAmt with BaseType CurrentLimitAmt on
                                    ' a non-periodical charge gives PartialChgDueOnArrear.
                                    If lChgMaster.IsPeriodical = "1" Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.PeriodicalCharge
                                    ElseIf lAllowPartRecovery And lGetLastBal Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.PartialChgDueOnArrear
                                    ElseIf lAllowPartRecovery And Not lGetLastBal Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.PartialChgDueOnCurrLimit
                                    ElseIf Not lAllowPartRecovery And lGetLastBal Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.FullChgDueOnArrear
                                    ElseIf Not lAllowPartRecovery And Not lGetLastBal Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.FullChgDueOnCurrLimit
                                    End If

                                    If lTable.Rows(0).Item("ApplyAmtType") = ChgApplyAmtTypeEnum.BlockValue Then
                                        GetFunTypeForGivenPatnSubPat = ChgCalFunction.PartialChgDueOnBlockValueArrear
                                    End If

                                    Call GetBaseTypeForPatSubPat(pPatNo, pSubPatNo)

                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFunTypeForGivenPatnSubPat", gModuleName)
        Finally

            lAcMaster = Nothing
            lChgMaster = Nothing
            lBrMaster = Nothing
            dcChgCalc = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Computes the charge for one pattern and sub-pattern. It loads the rule row and slabs, picks
    ''' a slab from pSlabValue and prices it as a flat, per-unit, block or percentage amount. It
    ''' then applies the caller's default amount, adds tax from the service tax routine and returns
    ''' the total. Tax alone comes back in pOutServiceTax and the PL account in pRetPLAcno.
    ''' </summary>
    Public Function GetRunTimeChgForPatternSubPattern(ByVal pAcNo As Double, ByVal pChargesNo As Integer, _
                                                      ByVal pPatternNo As String, ByVal pSubPatternNo As String, _
                                                      ByRef pRetPLAcno As Double, _
                                                      Optional ByRef pSlabValue As Object = 0, _
                                                      Optional ByRef pBlockValue As Object = 0, _
                                                      Optional ByRef pBranchCode As Integer = 0, _
                                                      Optional ByRef pGetFixednFlatOnly As Boolean = False, _
                                                      Optional ByRef pGetForAcTypeZero As Boolean = False, _
                                                      Optional ByRef pDefChg_CommAmt As Decimal = 0, _
                                                      Optional ByRef pOutServiceTax As Decimal = 0, _
                                                      Optional ByRef pOutServiceTaxInfo As String = "", _
                                                      Optional ByRef pOutServiceTaxVouchInfo As String = "", Optional ByRef StopCharges As Decimal = 0, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal pNoofBook As Integer = 0, Optional ByVal decAmount As Decimal = 0) As Decimal
        Dim lRS As DataTable
        Dim lNewRS As DataTable
        Dim lAcNoBrChgRS As DataTable
        Dim lSlab, lBlkNo As Object

        Dim lChgAmount As Decimal
        Dim lAllowPartRecovery As Boolean
        Dim lBaseType As ChgCalcBasisEnum
        Dim lBasePercentage As Single
        Dim lApplyAmtType As Short
        Dim lChgPattern As Object
        Dim lSubChgPattern As Object
        Dim lBlockValue As Object
        Dim lMaxLmtNewChg As Object
        Dim lServiceTaxAmt As Decimal
        Dim ldefault As Decimal
        Dim dcChgCalc As dChargeCalc
        ' Holds the 1-based position of the chosen slab row. It stays 0 when no slab was looked
        ' up, and in that case the slab pricing is skipped.
        Dim lSlabNo As Short
        ' True only for Outstanding and OD apply types. These skip the slab lookup, so the charge
        ' stays 0 unless a default amount is supplied.
        Dim lRecAmt As Boolean
        Dim lSlabRow As DataRow
        Dim lTmpBaseType As Short
        Dim lSTaAmount As Decimal

        Try
            lChgPattern = pPatternNo
            lSubChgPattern = pSubPatternNo
            ' The value returned by FetchWorkingDate(0) is passed to fFindSlabOnAmt as its second
            ' argument and later to the service tax routine.
            lBlockValue = FetchWorkingDate(0)
            lMaxLmtNewChg = lBlockValue
            dcChgCalc = New dChargeCalc
            lRS = dcChgCalc.GetPatSubPatTypeRule(lChgPattern, lSubChgPattern, lBaseType, lBasePercentage, lApplyAmtType, lTmpBaseType)
            If lRS Is Nothing OrElse lRS.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0209")
                GetRunTimeChgForPatternSubPattern = 0
                Exit Function
            Else

                ' An exemption flag of 1 returns lChgAmount, which is still the Decimal default of
                ' 0 at this point, so an exempted pattern gets no charge and no tax.
                If Not (IsDBNull(lRS.Rows(0).Item("Exempted")) = True) Then
                    If lRS.Rows(0).Item("Exempted") = 1 Then
                        GetRunTimeChgForPatternSubPattern = lChgAmount
                        Exit Function
                    End If
                End If
            End If

            lNewRS = dcChgCalc.GetPatSubPatSlabs(lChgPattern, pSubPatternNo)
            If lNewRS Is Nothing OrElse lNewRS.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0210")
                GetRunTimeChgForPatternSubPattern = 0
                Exit Function
            Else
                ' A branch code of 0 falls back to the branch derived from the account number. The
                ' result must have rows only when pAcNo is positive, so account-less calls with
                ' pAcNo of 0 or below can still be priced.
                lAcNoBrChgRS = dcChgCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargesNo, IIf(pBranchCode = 0, gBranchCode(pAcNo), pBranchCode), 0, 0)
                If pAcNo > 0 Then
                    If lAcNoBrChgRS Is Nothing OrElse lAcNoBrChgRS.Rows.Count = 0 Then
                        ErrorStr = "No Charges Found For Particular Account Type"
                        GetRunTimeChgForPatternSubPattern = 0
                        Exit Function
                    End If
                End If

                Select Case lRS.Rows(0).Item("ApplyAmtType")
                    Case ChgApplyAmtTypeEnum.OutstandingAmt
                        lRecAmt = True
                    Case ChgApplyAmtTypeEnum.ODAmt
                        lRecAmt = True
                    Case ChgApplyAmtTypeEnum.UTRSAmt
                        lRecAmt = False
                    Case ChgApplyAmtTypeEnum.BlockValue
                        lRecAmt = False
                        lAllowPartRecovery = False
                        ' A BlockValue apply type looks up its slab here. Its lRecAmt is False, so
                        ' the same lookup is repeated below.
                        lSlabNo = fFindSlabOnAmt(pSlabValue, lMaxLmtNewChg, lNewRS, True)
                    Case Else
                        lRecAmt = False
                End Select

                If lRecAmt = False Then
                    If IsNothing(pSlabValue) = False Then
                        lSlabNo = fFindSlabOnAmt(pSlabValue, lMaxLmtNewChg, lNewRS, True)
                        ' -1 means no slab fits the value. The jump skips all slab pricing but
                        ' still applies the default amount, the round-off and tax.
                        If lSlabNo = -1 Then GoTo Not_applicable_slab_found
                        lSlabRow = lNewRS.Rows(lSlabNo - 1)
                    End If
                End If

                If pGetForAcTypeZero = True Then
                    pRetPLAcno = GetPlAcNoForChg(pChargesNo, 0, pBranchCode)
                Else
                    pRetPLAcno = GetPlAcNoForChg(pChargesNo, pAcNo, pBranchCode)
                End If

                If lRecAmt = False Then

                    ' When the caller gives no block value, the slab value itself becomes the
                    ' quantity being priced.
                    If pBlockValue = 0 Then
                        pBlockValue = pSlabValue
                    End If
                    lSlab = pBlockValue
                End If

                If lSlabNo > 0 Then
                    lSlabRow = lNewRS.Rows(lSlabNo - 1)
                    ' A positive Flat amount wins outright, multiplied by the number of books when
                    ' one is given. The block, per-unit and percentage rules are then ignored.
                    If Not (IsDBNull(lSlabRow.Item("Flat")) = True) AndAlso _
                        lSlabRow.Item("Flat") > 0 Then

                        If pNoofBook <> 0 Then
                            lChgAmount = pNoofBook * lSlabRow.Item("Flat")
                        Else
                            lChgAmount = lSlabRow.Item("Flat")
                        End If
                    Else
                        ' The block count is the quantity divided by BlockNo, less the Free
                        ' allowance. For example, a quantity of 2500 with BlockNo 1000 and Free 1
                        ' gives 1.5. With no BlockNo the whole quantity, less Free, is used.
                        If lSlabRow.Item("BlockNo") > 0 Then
                            lBlkNo = lSlab / lSlabRow.Item("BlockNo")
                            lBlkNo = lBlkNo - IIf(IsDBNull(lSlabRow.Item("Free")) = True, 0, lSlabRow.Item("Free"))
                        Else
                            lBlkNo = lSlab
                            lBlkNo = lBlkNo - IIf(IsDBNull(lSlabRow.Item("Free")) = True, 0, lSlabRow.Item("Free"))
                        End If


                        If lSlabRow.Item("PerUnitCharge") > 0 Then
                            ' When PerUnitCharge is positive, the per-unit amount is taken on the
                            ' raw slab value, so Free is not deducted from it. The block count
                            ' above is kept for the steps after this.
                            If pNoofBook <> 0 Then
                                lChgAmount = pNoofBook * lSlab * IIf(IsDBNull(lSlabRow.Item("PerUnitCharge")) = True, 0, lSlabRow.Item("PerUnitCharge"))
                            Else
                                lChgAmount = lSlab * IIf(IsDBNull(lSlabRow.Item("PerUnitCharge")) = True, 0, lSlabRow.Item("PerUnitCharge"))
                            End If

                        End If

                        ' This step prices by BlockCharge or Percentage and applies Fixed, Minimum
                        ' and Maximum. It runs only when some billable count is left after Free,
                        ' or when the caller forces it with pGetFixednFlatOnly. Otherwise any
                        ' per-unit amount stands as the charge.
                        If lBlkNo > 0 Or pGetFixednFlatOnly = True Then
                            If IsDBNull(lSlabRow.Item("Percentage")) = True _
                            OrElse lSlabRow.Item("Percentage") <= 0 Then
                                ' With no positive percentage, block pricing applies only when
                                ' BlockNo is positive. The count goes through Ceil and is
                                ' multiplied by BlockCharge, which counts as 0 when null.
                                If lSlabRow.Item("BlockNo") > 0 Then
                                    lBlkNo = Ceil(lBlkNo, 1)
                                    lChgAmount = lBlkNo * IIf(IsDBNull(lSlabRow.Item("BlockCharge")) = True, 0, lSlabRow.Item("BlockCharge"))
                                End If
                            Else
                                ' For public sector banks with a positive decAmount, the
                                ' percentage is also scaled by that amount. For example, a count
                                ' of 1 at 2% on an amount of 10000 gives 200.
                                If GetBankNature() = Enums.EnumClass.BankNatureEnum.PublicSectorBank And decAmount > 0 Then
                                    lChgAmount = ((decAmount * lBlkNo * lSlabRow.Item("Percentage")) / 100)

                                Else
                                    lChgAmount = ((lBlkNo * lSlabRow.Item("Percentage")) / 100)

                                End If
                            End If

                            ' Fixed is added on top of whatever the block, percentage or per-unit
                            ' step produced.
                            lChgAmount = lChgAmount + lSlabRow.Item("Fixed")

                            ' Minimum is checked first, and Maximum only when the amount is not
                            ' below Minimum. Each bound applies only if it is positive. For
                            ' example, 500 plus Fixed 10 gives 510, which a Minimum of 600 raises
                            ' to 600.
                            If lChgAmount < lSlabRow.Item("Minimum") Then
                                If lSlabRow.Item("Minimum") > 0 Then
                                    lChgAmount = lSlabRow.Item("Minimum")
                                End If
                            Else
                                If lChgAmount > lSlabRow.Item("Maximum") Then
                                    If lSlabRow.Item("Maximum") > 0 Then
                                        lChgAmount = lSlabRow.Item("Maximum")
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

Not_applicable_slab_found:

                ' A positive default amount from the caller replaces any computed charge,
                ' including when no slab was found.
                If pDefChg_CommAmt > 0 Then
                    lChgAmount = pDefChg_CommAmt
                End If


                ' A null RoundOff is passed on as 0, and the value is handed to the tax routine
                ' rather than applied here.
                If IsDBNull(lRS.Rows(0).Item("RoundOff")) = True Then
                    ldefault = 0
                Else
                    ldefault = lRS.Rows(0).Item("RoundOff")
                End If


                ' The bank nature selects which service tax routine is used. Both receive the same
                ' arguments and fill the tax info, voucher info and applicability outputs.
                Select Case GetBankNature()
                    Case Enums.EnumClass.BankNatureEnum.AndhraUttarPrdeshRURALBANK

                        lServiceTaxAmt = GetServiceTaxApplicableAUCB(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, lBlockValue, lChgAmount, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, ldefault, pDefChg_CommAmt)
                    Case Else

                        lServiceTaxAmt = GetServiceTaxApplicable(pChargesNo, pRetPLAcno, pPatternNo, pSubPatternNo, lBlockValue, lChgAmount, 0, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, pServiceTaxApplicable, ldefault, pDefChg_CommAmt)
                End Select
                pOutServiceTax = lServiceTaxAmt

                ' The returned total includes tax, so callers that need the net charge must
                ' subtract pOutServiceTax.
                lChgAmount = lChgAmount + lServiceTaxAmt
                ' StopCharges is set only when the total is positive. It is the total, tax
                ' included, multiplied by pSlabValue. For example, a total of 118 with a slab
                ' value of 3 gives 354.
                If lChgAmount > 0 Then
                    lSTaAmount = lChgAmount
                    StopCharges = lSTaAmount * pSlabValue
                End If
                GetRunTimeChgForPatternSubPattern = lChgAmount

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRunTimeChgForPatternSubPattern", gModuleName)
        Finally
            dcChgCalc = Nothing
            lRS = Nothing
            lNewRS = Nothing
            lAcNoBrChgRS = Nothing

        End Try
    End Function

#End Region

#End Region

End Class
