' Prices account charges for a charge run. It counts how much of a period an account was below its
' monthly minimum or withdrawal-balance limit, fetches the unutilised limit, builds the output
' table, and prices entry, folio or leaf counts against a slab table. Counting and lookups go to
' the dChargeCalc data layer. FChGForFolioEntryLeaves takes its rounding places from the
' sub-pattern of a row already in rsFinalOutPut and, when IsCalForPeriodical is 1, writes the
' chosen slab back into that row. So sCreateFinalRs must have run and the table must hold a row
' before that call.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalc
    Inherits BusinessCommon


    ''' <summary>
    ''' Walks the period in one-month windows and sums the counts the data layer returns for each
    ''' window. The limit and minimum read from the account are also handed back through the ByRef
    ''' arguments.
    ''' </summary>
    Private Function GetNoOfMthsBelowMinAmt(ByVal pAcNo As Double, ByVal pStartDate As Object, ByVal pEndDate As Object, Optional ByRef pWithBalLimit As Decimal = 0, Optional ByVal pPerMonthChgReq As Boolean = False, Optional ByVal blnIsForSngVch As Boolean = False, Optional ByRef pMonthMinbal As Decimal = 0) As Integer
        Dim objChargeCalc As dChargeCalc
        Dim objActMaster As dAccountMaster
        Try
            ' The total is a Short, so a sum above 32767 raises an overflow, which is rethrown
            ' through LANVOVEXError.
            Dim intNoOfDaysBelowMinAmt As Short
            Dim dblMinAmt As Decimal
            Dim dblWithbalLimit As Decimal
            Dim datDate As Object
            Dim datMthEndDt As Object
            Dim datLEndDate As Object

            objChargeCalc = New dChargeCalc
            objActMaster = New dAccountMaster

            ' Both outputs are filled before either early return, so callers get the limits even
            ' when 0 is returned.
            objActMaster.GetMonthMinAndWithBalLimit(pAcNo, dblMinAmt, dblWithbalLimit)

            pWithBalLimit = dblWithbalLimit
            pMonthMinbal = dblMinAmt
            ' An account with no minimum and no withdrawal-balance limit has nothing to measure,
            ' so the count is 0.
            If dblMinAmt = 0 And dblWithbalLimit = 0 Then
                Return 0
            End If

            If mMinBalWithAvgBal Then
                Return 0
            End If

            datDate = CDate(pStartDate)
            ' The first window ends one month after the start. If that is already past pEndDate,
            ' the loop never runs and 0 is returned.
            datLEndDate = CDate(DateAdd(DateInterval.Month, 1, datDate))

            Do While CDate(datLEndDate) <= CDate(pEndDate)
                ' The withdrawal-balance limit is the threshold when CheckTrnExists or
                ' mvarCheckOnlyWithBal is set; otherwise the monthly minimum is. The final flag
                ' passed down is True only in the mvarCheckOnlyWithBal branch.
                If CheckTrnExists Then
                    If blnIsForSngVch Then
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, dblWithbalLimit, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, False)
                    Else
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmt(pAcNo, dblWithbalLimit, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, False)
                    End If
                ElseIf mvarCheckOnlyWithBal Then
                    If blnIsForSngVch Then
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, dblWithbalLimit, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, mvarCheckOnlyWithBal)
                    Else
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmt(pAcNo, dblWithbalLimit, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, mvarCheckOnlyWithBal)
                    End If
                Else
                    If blnIsForSngVch Then
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmtForSingleVch(pAcNo, dblMinAmt, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, mvarCheckOnlyWithBal)
                    Else
                        intNoOfDaysBelowMinAmt += objChargeCalc.GetNoOfDaysBelowMinAmt(pAcNo, dblMinAmt, CDate(datDate), CDate(datLEndDate), pPerMonthChgReq, mvarCheckOnlyWithBal)
                    End If
                End If
                datMthEndDt = datLEndDate
                ' The data layer counts both ends of a window, so the next one starts the day after.
                datDate = DateAdd(DateInterval.Day, 1, CDate(datLEndDate))
                datLEndDate = CDate(DateAdd(DateInterval.Month, 1, datDate))

                ' Example for 1 Jan to 31 Mar: the windows are 1 Jan–1 Feb and 2 Feb–2 Mar. The
                ' next one, 3 Mar–3 Apr, overruns and is clipped to 3 Mar–31 Mar. The start after
                ' that is 1 Apr, past the end, so the loop exits.
                If CDate(datLEndDate) > CDate(pEndDate) And CDate(datDate) <= CDate(pEndDate) Then
                    datLEndDate = pEndDate
                ElseIf CDate(datDate) >= CDate(pEndDate) Then
                    Exit Do
                End If
            Loop

            Return intNoOfDaysBelowMinAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfMthsBelowMinAmt", gModuleName)
        Finally
            objChargeCalc = Nothing
            objActMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the period straight to the data layer and wraps any failure in the module's error.
    ''' </summary>
    Private Function GetUnUtilisedLmtForPeriod(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pStDt As Object, ByVal pEndDt As Object) As Decimal
        Dim objChargeCalc As dChargeCalc
        Try
            objChargeCalc = New dChargeCalc
            GetUnUtilisedLmtForPeriod = objChargeCalc.GetUnUtilLimitForPrd(pAcNo, pBranchCode, pStDt, pEndDt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnUtilisedLmtForPeriod", gModuleName)
        Finally
            objChargeCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsFinalOutPut with a new table that has 26 typed columns and no rows. Any earlier
    ''' rows are dropped.
    ''' </summary>
    Private Sub sCreateFinalRs()
        Dim objRst As DataTable
        Try
            rsFinalOutPut = New DataTable
            objRst = rsFinalOutPut

            objRst.Columns.Add(New DataColumn("PatternNo", GetType(String)))
            objRst.Columns.Add(New DataColumn("SubPatternNo", GetType(String)))
            objRst.Columns.Add(New DataColumn("EffFrom", GetType(Date)))
            objRst.Columns.Add(New DataColumn("EffTo", GetType(Date)))
            objRst.Columns.Add(New DataColumn("ApplAmtType", GetType(String)))
            objRst.Columns.Add(New DataColumn("SlabFrom", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("SlabTo", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("FlatCharge", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("Fixed", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("BaseType", GetType(Integer)))
            objRst.Columns.Add(New DataColumn("Free", GetType(Integer)))
            objRst.Columns.Add(New DataColumn("PerUnitCharge", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("BlockNo", GetType(Integer)))
            objRst.Columns.Add(New DataColumn("CalculatedCharges", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("MinCharges", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("MaxCharges", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("AcNo", GetType(Long)))
            objRst.Columns.Add(New DataColumn("PLAcNo", GetType(Long)))
            objRst.Columns.Add(New DataColumn("FinalApplChg", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("BrGrade", GetType(String)))
            objRst.Columns.Add(New DataColumn("ChargeDesc", GetType(String)))
            objRst.Columns.Add(New DataColumn("ChargesNo", GetType(Integer)))
            objRst.Columns.Add(New DataColumn("BranchCode", GetType(Integer)))
            objRst.Columns.Add(New DataColumn("CalcNoOfEnt", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("CalcBasicAmt", GetType(Decimal)))
            objRst.Columns.Add(New DataColumn("CalcTotalChg", GetType(Decimal)))
            ' Clears only the local alias; the table stays referenced by rsFinalOutPut.
            objRst = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sCreateFinalRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Works out a count, picks a slab, applies the slab's flat, block or percentage pricing with
    ''' Fixed and min/max, then rounds. For periodical runs it also logs the result and records it.
    ''' Every early exit returns 0 and skips the logging and the row update.
    ''' </summary>
    Private Function FChGForFolioEntryLeaves(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pChargesNo As Short = 0, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pIsforFolioEntry As Boolean = False) As Decimal
        Dim intSNo As Short
        Dim objChargeCalc As dChargeCalc
        Dim dblResult As Double
        Dim intBlock As Integer
        Dim objstmt As DataTable
        Dim objPrntlog As bStatementPrintLog
        Dim row As DataRow
        Dim strPrintValue As Object = ""
        Dim objCsPattern As bChargesSubPattern
        Dim intDecPlace As Decimal
        Dim dblAmt As Double
        Dim decFixedAdded As Decimal ' Fixed amount included in the charge
        Dim intRowNo As Integer
        Try

            objstmt = New DataTable
            objChargeCalc = New dChargeCalc
            objPrntlog = New bStatementPrintLog
            dblResult = 0

            Dim j As Integer

            ' For charge 151 the count is the sum of column 4 of the statement print log, skipping
            ' nulls. An empty log returns 0.
            If pChargesNo = 151 Then
                objstmt = objPrntlog.GetList(strPrintValue, pAcNo)
                If objstmt.Rows.Count = 0 Then
                    Exit Function
                End If
                For Each row In objstmt.Rows
                    If IsDBNull(row(4)) Then
                    Else
                        j = j + CInt(row(4))
                    End If
                Next
                dblResult = j
            End If

            If pChargesNo <> 151 Then
                ' With no explicit base value (Nothing, DBNull or 0), base types 1 and 2 count
                ' entries in the period and type 3 counts leaves used. Any other base type leaves
                ' the count at 0. Charge 154 counts entries without the temp table.
                If IsNothing(pChgBaseType) Then
                    If pBaseType = 1 Or pBaseType = 2 Then
                        If pChargesNo <> 154 Then
                            dblResult = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                        Else
                            dblResult = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                        End If
                    ElseIf pBaseType = 3 Then
                        dblResult = objChargeCalc.FindLeavesUsedInPeriod(pAcNo, pStartDt, pEndDt)
                    End If
                ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                    If pBaseType = 1 Or pBaseType = 2 Then
                        If pChargesNo <> 154 Then
                            dblResult = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                        Else
                            dblResult = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                        End If
                    ElseIf pBaseType = 3 Then
                        dblResult = objChargeCalc.FindLeavesUsedInPeriod(pAcNo, pStartDt, pEndDt)
                    End If
                Else
                    ' A non-zero pChgBaseType is used directly as the count, bypassing the data
                    ' layer.
                    dblResult = CDbl(pChgBaseType)
                End If
            End If
            ' For folio entries the slab is chosen on the count, not on pAmt. A zero count is
            ' looked up as -1 and then set back to 0 for pricing.
            If pIsforFolioEntry Then
                If dblResult = 0 Then
                    dblResult = -1
                End If
                intSNo = fFindSlabOnAmt(dblResult, pEndDt, pRsSlab, True)
                If dblResult = -1 Then
                    dblResult = 0
                End If
            Else
                intSNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If


            ' No matching slab means no charge.
            If intSNo = -1 Then
                Exit Function
            End If

            objCsPattern = New bChargesSubPattern

            ' Rounding places come from the last row for a charge calculation and from the first
            ' row otherwise. They stay 0 if the table is missing or empty, or if the sub-pattern
            ' is not found.
            If Not rsFinalOutPut Is Nothing Then
                If rsFinalOutPut.Rows.Count > 0 Then
                    If pIsForChgcalc = True Then
                        If objCsPattern.GetRecord(rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("PatternNo"), rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SubPatternNo"), Nothing) Then
                            intDecPlace = objCsPattern.RoundOff1
                        End If
                    Else
                        If objCsPattern.GetRecord(rsFinalOutPut.Rows(0).Item("PatternNo"), rsFinalOutPut.Rows(0).Item("SubPatternNo"), Nothing) Then
                            intDecPlace = objCsPattern.RoundOff1
                        End If
                    End If
                End If
            End If
            ' The slab number is 1-based.
            row = pRsSlab.Rows(intSNo - 1)

            'Check if in 1 slab we have to charge a flat amount, in that case the "Flat" column has the charge applicable
            If Not IsDBNull(row.Item("Flat")) AndAlso row.Item("Flat") > 0 Then
                FChGForFolioEntryLeaves = row.Item("Flat")
            Else

                ' The count becomes blocks of BlockNo units. For example, 25 entries with BlockNo
                ' 10 give 2.5.
                If row.Item("BlockNo") > 0 Then
                    dblAmt = dblResult / row.Item("BlockNo")
                Else
                    dblAmt = dblResult
                End If
                ' Free is in block units and is taken off only a positive amount. So 2.5 with Free
                ' 1 gives 1.5, and a result below 0 skips the block charge.
                If dblAmt > 0 Then
                    dblAmt = dblAmt - IIf(IsDBNull(row.Item("Free")), 0, row.Item("Free"))
                End If

                ' For bank nature 20 only whole blocks are charged: 1.5 bills 1 × BlockCharge.
                ' Fixed is added only when a part block is left over, here 0.5.
                If GetBankNature() = 20 Then
                    If dblAmt >= 0 Then
                        If IsDBNull(row.Item("Percentage")) OrElse row.Item("Percentage") <= 0 Then
                            If row.Item("BlockNo") > 0 Then
                                intBlock = Int(dblAmt)
                                FChGForFolioEntryLeaves = intBlock * IIf(IsDBNull(row.Item("BlockCharge")), 0, row.Item("BlockCharge"))
                            End If
                        Else
                            FChGForFolioEntryLeaves = (dblAmt * row.Item("Percentage")) / 100
                        End If
                    End If
                    ' On the percentage path intBlock stays 0, so Fixed is added whenever the
                    ' amount is positive.
                    If dblAmt - intBlock > 0 Then
                        FChGForFolioEntryLeaves = FChGForFolioEntryLeaves + row.Item("Fixed")
                        decFixedAdded = row.Item("Fixed")
                    End If
                Else
                    ' For other banks the amount goes through Ceil before multiplying by
                    ' BlockCharge, and Fixed is always added, even when Free made the amount
                    ' negative.
                    If dblAmt >= 0 Then
                        If IsDBNull(row.Item("Percentage")) OrElse row.Item("Percentage") <= 0 Then
                            If row.Item("BlockNo") > 0 Then
                                dblAmt = Ceil(dblAmt, 1)
                                FChGForFolioEntryLeaves = dblAmt * IIf(IsDBNull(row.Item("BlockCharge")), 0, row.Item("BlockCharge"))
                            End If
                        Else
                            ' Example: 4 units at a Percentage of 2.5 give 0.1.
                            FChGForFolioEntryLeaves = (dblAmt * row.Item("Percentage")) / 100
                        End If
                    End If
                    FChGForFolioEntryLeaves = FChGForFolioEntryLeaves + row.Item("Fixed")
                    decFixedAdded = row.Item("Fixed")
                End If

                ' A Minimum or Maximum of 0 or less acts as no bound. For example, a charge of 3
                ' with Minimum 5 becomes 5. A flat slab skips this clamp.
                If FChGForFolioEntryLeaves < row.Item("Minimum") Then
                    If row.Item("Minimum") > 0 Then FChGForFolioEntryLeaves = row.Item("Minimum")
                ElseIf FChGForFolioEntryLeaves > row.Item("Maximum") Then
                    If row.Item("Maximum") > 0 Then FChGForFolioEntryLeaves = row.Item("Maximum")
                End If

            End If
            ' Rounding is applied to every path, flat charges included.
            FChGForFolioEntryLeaves = AmountRoundOff(FChGForFolioEntryLeaves, intDecPlace, False)
            If IsCalForPeriodical = 1 Then
                ' The log is given the count as an integer, and the Fixed, Flat, pattern and
                ' min/max values of the first slab row, not of the chosen slab.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(dblResult), pAmt, pRsSlab.Rows(0).Item("Fixed"), pRsSlab.Rows(0).Item("Flat"), FChGForFolioEntryLeaves, pRsSlab.Rows(0).Item("PatternNo"), pRsSlab.Rows(0).Item("SubPatternNo"), pRsSlab.Rows(0).Item("Minimum"), pRsSlab.Rows(0).Item("Maximum"))

                With rsFinalOutPut

                    ' This uses the same row whose sub-pattern supplied the rounding places. The
                    ' row must already exist, or the indexing below fails.
                    If pIsForChgcalc Then
                        intRowNo = .Rows.Count - 1
                    Else
                        intRowNo = 0
                    End If

                    .Rows(intRowNo).Item("EffFrom") = row.Item("EffFrom")
                    .Rows(intRowNo).Item("EffTo") = row.Item("EffTo")
                    .Rows(intRowNo).Item("SlabFrom") = row.Item("SlabFrom")
                    .Rows(intRowNo).Item("SlabTo") = row.Item("SlabTo")
                    .Rows(intRowNo).Item("FlatCharge") = row.Item("Flat")
                    ' Only a Fixed that was added to the charge is subtracted here.
                    .Rows(intRowNo).Item("CalculatedCharges") = FChGForFolioEntryLeaves - decFixedAdded
                    .Rows(intRowNo).Item("FinalApplChg") = FChGForFolioEntryLeaves

                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForFolioEntryLeaves", gModuleName)
        Finally
            objChargeCalc = Nothing
            objPrntlog = Nothing
            objCsPattern = Nothing
        End Try
    End Function

End Class
