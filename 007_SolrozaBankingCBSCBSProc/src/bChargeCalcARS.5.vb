' Works out account charges: it counts the days an account's balance stayed below a minimum or a
' withdrawable limit, fetches an unutilised limit for a period, builds the result table, and
' computes slab-based charges for folio entries and leaves used. The counting and lookups are
' handed to dChargeCalc, while class members such as mMinBalWithAvgBal, CheckTrnExists,
' mvarCheckOnlyWithBal and IsCalForPeriodical decide which path runs. rsFinalOutPut is shared:
' sCreateFinalRs creates it empty, and FChGForFolioEntryLeaves reads its pattern columns for
' rounding and writes charge figures into one of its rows, so the table and that row must exist
' before a write-back. Every method rethrows failures through LANVOVEXError with its own name and
' gModuleName.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon
    'For Balance Certificate
    Private Function GetNoOfMthsBelowMinAmt(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object, Optional ByRef pWithBalLimit As Decimal = 0, Optional ByVal pPerMonthChgReq As Boolean = False, Optional ByVal blnIsForSngVch As Boolean = False, Optional ByVal vnMinAmt As Decimal = 0, Optional ByVal vnWithBalLmt As Decimal = 0, Optional ByVal vnClearbal As Decimal = 0) As Integer

        ' Despite the name, the function returns a number of days, not months: dChargeCalc counts
        ' the days in pStartDate to pEndDate on which the account fell below a threshold, and that
        ' count is returned. pWithBalLimit is set to vnWithBalLmt for the caller before either
        ' early exit.
        Dim mvarNoOfMths As Short

        Dim objAccount As dAccountMaster
        Dim ObjChargeCalc As dChargeCalc
        Dim mRs As DataTable
        Dim mstrSql As String
        Dim mStartOfMonthDate As Date
        Dim mvarLastDate As Date
        ' This Short count is summed over the loop and returned as days. A total above 32767
        ' overflows and is rethrown through LANVOVEXError.
        Dim mNoOfDaysBelowMinAmt As Short
        Dim mvarFirstDate As Date
        Try
            ObjChargeCalc = New dChargeCalc
            pWithBalLimit = vnWithBalLmt
            ' With neither a minimum amount nor a withdrawable-balance limit there is nothing to
            ' test against, so no days are counted.
            If vnMinAmt = 0 And vnWithBalLmt = 0 Then
                GetNoOfMthsBelowMinAmt = 0
                Exit Function
            End If
            ' When the class flag mMinBalWithAvgBal is set, the day count is skipped and 0 is
            ' returned.
            If mMinBalWithAvgBal Then
                Return 0
            End If
            ' pStartDate is an Object; under Option Strict Off it is converted to Date here, and a
            ' value that cannot convert raises an exception that the Catch wraps.
            mvarFirstDate = pStartDate

            mvarLastDate = DateAdd(DateInterval.Month, 1, mvarFirstDate)
            Do
                ' The branches choose the threshold and the check-only flag. If CheckTrnExists is
                ' true, the withdrawable limit is used with the flag False. Otherwise, if
                ' mvarCheckOnlyWithBal is true, the same limit is used with the flag True.
                ' Otherwise vnMinAmt is used with the flag, which is then False. For example,
                ' vnMinAmt 500 with both members false passes 500. In each branch blnIsForSngVch
                ' picks the single-voucher count; the alternative also receives mvarWorkingDate,
                ' the clear balance and the limit.
                If CheckTrnExists Then
                    If blnIsForSngVch Then
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, vnWithBalLmt, pStartDate, pEndDate, pPerMonthChgReq, False)
                    Else
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtNew(pAcNo, vnWithBalLmt, pStartDate, pEndDate, pPerMonthChgReq, False, mvarWorkingDate, vnClearbal, vnWithBalLmt)
                    End If
                ElseIf mvarCheckOnlyWithBal Then
                    If blnIsForSngVch Then
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, vnWithBalLmt, pStartDate, pEndDate, pPerMonthChgReq, mvarCheckOnlyWithBal)
                    Else
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtNew(pAcNo, vnWithBalLmt, pStartDate, pEndDate, pPerMonthChgReq, mvarCheckOnlyWithBal, mvarWorkingDate, vnClearbal, vnWithBalLmt)
                    End If
                Else
                    If blnIsForSngVch Then
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, vnMinAmt, pStartDate, pEndDate, pPerMonthChgReq, mvarCheckOnlyWithBal)
                    Else
                        mNoOfDaysBelowMinAmt = mNoOfDaysBelowMinAmt + ObjChargeCalc.GetNoOfDaysBelowMinAmtNew(pAcNo, vnMinAmt, pStartDate, pEndDate, pPerMonthChgReq, mvarCheckOnlyWithBal, mvarWorkingDate, vnClearbal, vnWithBalLmt)
                    End If
                End If

                ' Each count above already covers the whole period, pStartDate to pEndDate, so the
                ' loop ends after this pass; another pass would count the same days again.
                Exit Do

            Loop

            Return mNoOfDaysBelowMinAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfMthsBelowMinAmt", gModuleName)
        Finally
            ObjChargeCalc = Nothing
            objAccount = Nothing
        End Try

    End Function

    'This function is used to Get UnUsed leaves For period
    Private Function GetUnUtilisedLmtForPeriod(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pStDt As Object, ByVal pEndDt As Object) As Decimal
        ' The result comes straight from dChargeCalc.GetUnUtilLimitForPrd for the account, branch
        ' and period, and any failure is rethrown under this method's name.
        Dim ObjChargeCalc As dChargeCalc

        Try
            ObjChargeCalc = New dChargeCalc
            Return ObjChargeCalc.GetUnUtilLimitForPrd(pAcNo, pBranchCode, pStDt, pEndDt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUtilisedLmtForPeriod", gModuleName)
        Finally
            ObjChargeCalc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces rsFinalOutPut with a new table of 23 columns and no rows. FChGForFolioEntryLeaves
    ''' reads PatternNo and SubPatternNo and writes EffFrom, EffTo, SlabFrom, SlabTo, FlatCharge,
    ''' CalculatedCharges and FinalApplChg by name, so renaming a column here breaks those accesses
    ''' at run time.
    ''' </summary>
    Private Sub sCreateFinalRs()

        Try

            ' Assigning a new table discards any rows built earlier, so calling this between
            ' charge calculations resets the output.
            rsFinalOutPut = New DataTable

            With rsFinalOutPut
                .Columns.Add(New DataColumn("PatternNo", GetType(String)))                                                  '1
                .Columns.Add(New DataColumn("SubPatternNo", GetType(String)))                                               '2
                .Columns.Add(New DataColumn("EffFrom", GetType(Date)))                                                      '3
                .Columns.Add(New DataColumn("EffTo", GetType(Date)))                                                        '4
                .Columns.Add(New DataColumn("ApplAmtType", GetType(String)))                                                '5
                .Columns.Add(New DataColumn("SlabFrom", GetType(Decimal)))                                                  '6
                .Columns.Add(New DataColumn("SlabTo", GetType(Decimal)))                                                    '7
                .Columns.Add(New DataColumn("FlatCharge", GetType(Decimal)))                                                '8
                .Columns.Add(New DataColumn("Fixed", GetType(Decimal)))                                                     '9
                .Columns.Add(New DataColumn("BaseType", GetType(Integer)))                                                 '10
                .Columns.Add(New DataColumn("Free", GetType(Integer)))                                                     '11
                .Columns.Add(New DataColumn("PerUnitCharge", GetType(Decimal)))                                            '12
                .Columns.Add(New DataColumn("BlockNo", GetType(Integer)))                                                  '13
                .Columns.Add(New DataColumn("CalculatedCharges", GetType(Decimal)))                                        '14
                .Columns.Add(New DataColumn("MinCharges", GetType(Decimal)))                                               '15
                .Columns.Add(New DataColumn("MaxCharges", GetType(Decimal)))                                               '16
                .Columns.Add(New DataColumn("AcNo", GetType(Long)))                                                        '17
                .Columns.Add(New DataColumn("PLAcNo", GetType(Long)))                                                      '18
                .Columns.Add(New DataColumn("FinalApplChg", GetType(Decimal)))                                             '19
                .Columns.Add(New DataColumn("BrGrade", GetType(String)))                                                   '20
                .Columns.Add(New DataColumn("ChargeDesc", GetType(String)))                                                '21
                .Columns.Add(New DataColumn("ChargesNo", GetType(Integer)))                                                '22
                .Columns.Add(New DataColumn("BranchCode", GetType(Integer)))                                               '23
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sCreateFinalRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Computes one charge from a slab table for an account and period. It finds a base quantity,
    ''' picks a slab, turns the slab's settings into an amount, then clamps and rounds it. It can
    ''' also record the result in rsFinalOutPut. It returns 0 when charge 151 has no log rows or
    ''' when no slab matches.
    ''' </summary>
    Private Function FChGForFolioEntryLeaves(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pChargesNo As Short = 0, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pIsforFolioEntry As Boolean = False) As Decimal
        Dim vSlabno As Short
        Dim vSlabRow As DataRow
        Dim vBaseAmt As Double
        Dim vTotalAmt As Decimal
        Dim vFixedAdded As Decimal ' Fixed amount included in the charge
        Dim vBlocks As Double
        Dim vRoundOff As Decimal
        Dim vFree As Integer
        'Start ARS
        Dim objChgSubPattern As bChargesSubPattern
        Dim ObjChargeCalc As dChargeCalc
        Dim vblocksFloor As Integer
        Dim rsLogbookDetMaster As DataTable
        Dim oRow As DataRow
        Dim vNoOfLeavesUsed As Integer
        Dim peStmtLogType As Object = ""
        Dim ObjStmtLogDet As bStatementPrintLog
        'End ARS

        Try
            'Start ARS
            rsLogbookDetMaster = New DataTable
            ObjChargeCalc = New dChargeCalc
            ObjStmtLogDet = New bStatementPrintLog
            vBaseAmt = 0

            ' For charge 151 the base is the sum of column index 4 of the statement print log rows
            ' for the account, with null cells skipped. For example, 3, null and 5 give a base of
            ' 8. An empty log ends the method with a charge of 0.
            If pChargesNo = 151 Then
                rsLogbookDetMaster = ObjStmtLogDet.GetList(peStmtLogType, pAcNo)
                If rsLogbookDetMaster.Rows.Count = 0 Then GoTo exitFun
                For Each oRow In rsLogbookDetMaster.Rows
                    If IsDBNull(oRow(4)) Then
                    Else
                        vNoOfLeavesUsed = vNoOfLeavesUsed + CInt(oRow(4))
                    End If

                Next
                vBaseAmt = vNoOfLeavesUsed
            End If
            ' For other charges a base supplied in pChgBaseType is used as given. When it is
            ' Nothing, DBNull or 0, the base is looked up instead: base types 1 and 2 count
            ' account entries in the period, and type 3 counts leaves used. Any other base type
            ' leaves the base at 0.
            If pChargesNo <> 151 Then
                If IsNothing(pChgBaseType) Then
                    If pBaseType = 1 Or pBaseType = 2 Then
                        ' Charge 154 calls the entry count with False and an empty table name;
                        ' every other charge passes True and mStrTmptable.
                        If pChargesNo <> 154 Then 'segregation of FND charges from Cash/Transfer Deposits
                            vBaseAmt = ObjChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                        Else
                            vBaseAmt = ObjChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                        End If
                    ElseIf pBaseType = 3 Then
                        vBaseAmt = ObjChargeCalc.FindLeavesUsedInPeriod(pAcNo, pStartDt, pEndDt)
                    End If
                Else
                    ' OrElse stops at DBNull, so the comparison with 0 runs only for a non-null
                    ' value.
                    If IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                        If pBaseType = 1 Or pBaseType = 2 Then
                            If pChargesNo <> 154 Then
                                vBaseAmt = ObjChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                            Else
                                vBaseAmt = ObjChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                            End If
                        ElseIf pBaseType = 3 Then
                            vBaseAmt = ObjChargeCalc.FindLeavesUsedInPeriod(pAcNo, pStartDt, pEndDt)
                        End If
                    Else
                        vBaseAmt = pChgBaseType
                    End If
                End If
            End If   'ARS
            ' For folio entries the slab is chosen by the computed base; otherwise it is chosen by
            ' pAmt. A zero base is sent to the lookup as -1 and set back to 0 right after, so the
            ' charge itself still works from 0.
            If pIsforFolioEntry Then
                If vBaseAmt = 0 Then vBaseAmt = -1
                vSlabno = fFindSlabOnAmt(vBaseAmt, pEndDt, pRsSlab, True)
                If vBaseAmt = -1 Then vBaseAmt = 0
            Else
                vSlabno = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If
            ' -1 from the lookup means no slab; the jump skips the calculation and the write-back
            ' and returns 0.
            If vSlabno = -1 Then GoTo exitFun 'No slab found
            'Start of changes 07022012
            objChgSubPattern = New bChargesSubPattern

            ' The rounding rule comes from the sub-pattern named by a row of rsFinalOutPut: the
            ' last row when pIsForChgcalc is set, otherwise the first. With no table, no rows or
            ' no matching sub-pattern, vRoundOff stays 0.
            If Not rsFinalOutPut Is Nothing Then
                If rsFinalOutPut.Rows.Count > 0 Then


                    If pIsForChgcalc = True Then
                        If objChgSubPattern.GetRecord(rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1)("PatternNo"), rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1)("SubPatternNo"), Nothing) = True Then
                            vRoundOff = objChgSubPattern.RoundOff1
                        End If
                    Else
                        If objChgSubPattern.GetRecord(rsFinalOutPut.Rows(0)("PatternNo"), rsFinalOutPut.Rows(0)("SubPatternNo"), Nothing) = True Then
                            vRoundOff = objChgSubPattern.RoundOff1
                        End If
                    End If
                End If
            End If
            'End of changes 07022012
            vSlabRow = pRsSlab.Rows(vSlabno - 1)
            ' A positive Flat amount is the whole charge. Blocks, Free, Percentage, Fixed and the
            ' Minimum and Maximum limits are all skipped, though the result is still rounded
            ' below.
            If Not IsDBNull(vSlabRow("Flat")) AndAlso vSlabRow("Flat") > 0 Then
                vTotalAmt = vSlabRow("Flat")
            Else
                ' The base is split into blocks of BlockNo units, and a BlockNo of 0 or less makes
                ' each unit one block. Free blocks come off only when the count is positive, so
                ' the count can drop below zero; then no block or percentage charge is made.
                If vSlabRow("BlockNo") > 0 Then
                    vBlocks = vBaseAmt / vSlabRow("BlockNo")
                Else
                    vBlocks = vBaseAmt
                End If
                If vBlocks > 0 Then
                    vBlocks = vBlocks - IIf(IsDBNull(vSlabRow("Free")), 0, vSlabRow("Free"))
                End If

                ' A co-operative bank is charged only for whole blocks, and Fixed is added only
                ' when a part block remains. Example: base 25, BlockNo 10, Free 0, BlockCharge 5
                ' and Fixed 3 give 2.5 blocks. The 2 whole blocks cost 10, and the 0.5 left over
                ' adds Fixed, for 13. A base of 20 gives exactly 2 blocks, so the charge is 10
                ' with no Fixed.
                If GetBankNature() = BankNatureEnum.CoOperativeBank Then
                    If vBlocks >= 0 Then
                        If IsDBNull(vSlabRow("Percentage")) OrElse vSlabRow("Percentage") <= 0 Then
                            If vSlabRow("BlockNo") > 0 Then
                                vblocksFloor = Int(vBlocks)
                                vTotalAmt = vblocksFloor * IIf(IsDBNull(vSlabRow("BlockCharge")), 0, vSlabRow("BlockCharge")) 'calc on total aggregate no of leaves
                            End If
                        Else
                            ' In the percentage path vblocksFloor stays 0, so any positive block
                            ' count also brings in Fixed below.
                            vTotalAmt = (vBlocks * vSlabRow("Percentage")) / 100
                        End If
                    End If

                    If vBlocks - vblocksFloor > 0 Then
                        vTotalAmt = vTotalAmt + vSlabRow("Fixed")
                        vFixedAdded = vSlabRow("Fixed")
                    End If

                Else
                    ' For other banks the block count is passed through Ceil before the block
                    ' charge. Fixed is added in every case, even when no block or percentage
                    ' charge was made.
                    If vBlocks >= 0 Then
                        If IsDBNull(vSlabRow("Percentage")) OrElse vSlabRow("Percentage") <= 0 Then
                            If vSlabRow("BlockNo") > 0 Then
                                vBlocks = Ceil(vBlocks, 1)
                                vTotalAmt = vBlocks * IIf(IsDBNull(vSlabRow("BlockCharge")), 0, vSlabRow("BlockCharge"))
                            End If
                        Else
                            vTotalAmt = (vBlocks * vSlabRow("Percentage")) / 100
                        End If
                    End If
                    vTotalAmt = vTotalAmt + vSlabRow("Fixed")
                    vFixedAdded = vSlabRow("Fixed")
                End If

                ' Minimum and Maximum act only when positive, so a 0 in either turns that bound
                ' off. Example: a charge of 13 with Maximum 8 becomes 8; with Maximum 0 it stays
                ' 13.
                If vTotalAmt < vSlabRow("Minimum") Then
                    If vSlabRow("Minimum") > 0 Then vTotalAmt = vSlabRow("Minimum")
                ElseIf vTotalAmt > vSlabRow("Maximum") Then
                    If vSlabRow("Maximum") > 0 Then vTotalAmt = vSlabRow("Maximum")
                End If
            End If

            ' Rounding uses the sub-pattern rule found above, or 0 when none was found, and it
            ' applies to flat charges too.
            vTotalAmt = AmountRoundOff(vTotalAmt, vRoundOff, False)
            ' The result is listed and written back only when IsCalForPeriodical is 1. PrintList
            ' gets the pattern identifiers and the Fixed, Flat, Minimum and Maximum values from
            ' the first slab row.
            If IsCalForPeriodical = 1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, vBaseAmt, pAmt, pRsSlab.Rows(0)("Fixed"), pRsSlab.Rows(0)("Flat"), _
                     vTotalAmt, pRsSlab.Rows(0)("PatternNo"), pRsSlab.Rows(0)("SubPatternNo"), pRsSlab.Rows(0)("Minimum"), pRsSlab.Rows(0)("Maximum"))
                With rsFinalOutPut
                    Dim lngCount As Integer
                    ' The write-back goes to the same rsFinalOutPut row whose sub-pattern gave the
                    ' rounding rule. That row must already exist; on an empty table the index
                    ' fails and the error is rethrown through LANVOVEXError.
                    If pIsForChgcalc Then
                        lngCount = .Rows.Count - 1
                    Else
                        lngCount = 0
                    End If

                    .Rows(lngCount)("EffFrom") = vSlabRow("EffFrom")
                    .Rows(lngCount)("EffTo") = vSlabRow("EffTo")
                    .Rows(lngCount)("SlabFrom") = vSlabRow("SlabFrom")
                    .Rows(lngCount)("SlabTo") = vSlabRow("SlabTo")
                    .Rows(lngCount)("FlatCharge") = vSlabRow("Flat")
                    ' CalculatedCharges excludes any Fixed amount added to the charge;
                    ' FinalApplChg includes it.
                    .Rows(lngCount)("CalculatedCharges") = vTotalAmt - vFixedAdded
                    ' Example: a total of 13 that includes a Fixed of 3 stores 10 and 13. For a
                    ' flat charge nothing counts as Fixed, so both columns hold the same amount.
                    .Rows(lngCount)("FinalApplChg") = vTotalAmt
                End With
            End If   'ARs
' Both early jumps land here with vTotalAmt still 0.
exitFun:
            FChGForFolioEntryLeaves = vTotalAmt 'ARs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForFolioEntryLeaves", gModuleName)
        Finally
            ObjChargeCalc = Nothing
            ObjStmtLogDet = Nothing
            objChgSubPattern = Nothing
            'End ARS
        End Try
    End Function

End Class
