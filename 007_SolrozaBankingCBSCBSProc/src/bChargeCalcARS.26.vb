' Works out charge amounts from the slab rows of a charge pattern. Each charge method asks
' fFindSlabOnAmt for the slab that matches an amount or count and the end date. It then applies
' that row's Flat, block, percentage, Fixed, Minimum and Maximum columns in a fixed order.
' GetPortfolioChg loads the slabs itself through dChargeCalc, while FChgForLockerOperation takes a
' slab table that is already loaded. When IsCalForPeriodical is 1, FChgForLockerOperation also
' passes its figures to PrintList and to the last row of rsFinalOutPut. Each method rethrows a
' failure as the exception LANVOVEXError builds from it, the method name and gModuleName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    Public Function GetPortfolioChg(ByVal pPatternId As String, ByVal pPatternSubId As String, ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pAmount As Decimal) As Decimal
        Try
            Dim rsSlab As DataTable
            Dim dChgCalc As dChargeCalc
            dChgCalc = New dChargeCalc
            rsSlab = dChgCalc.GetPatSubPatSlabs(pPatternId, pPatternSubId)
            Dim rsSlabRow As DataRow
            Dim i As Short, lNoOfUnits As Long
            ' A result of -1 means no slab matched, and the charge is then 0. Any other value is a
            ' 1-based row position, hence the i - 1 below.
            i = fFindSlabOnAmt(pAmount, pEndDate, rsSlab, True)
            If i = -1 Then Return 0
            rsSlabRow = rsSlab.Rows(i - 1)
            ' A positive Flat amount is the whole charge, so units, Fixed, Minimum and Maximum are
            ' all skipped.
            If Not IsDBNull(rsSlabRow.Item("Flat")) AndAlso rsSlabRow.Item("Flat") > 0 Then
                GetPortfolioChg = rsSlabRow.Item("Flat")
            Else
                ' The block count is rounded up before it is assigned to the Long, so a part block
                ' counts as a whole one. Example: amount 10000, BlockNo 1000 and Free 2 give 10 - 2
                ' = 8 units.
                If rsSlabRow.Item("BlockNo") > 0 Then
                    lNoOfUnits = Ceil(pAmount / rsSlabRow.Item("BlockNo"), 1)
                Else
                    ' With no block size, each unit of amount counts as one unit, converted from
                    ' Decimal to Long.
                    lNoOfUnits = pAmount
                End If
                ' Free units are taken off only when there are units to charge. If Free exceeds
                ' the units, the count goes negative and only Fixed is charged, still subject to
                ' Minimum and Maximum.
                If lNoOfUnits > 0 Then
                    lNoOfUnits = lNoOfUnits - IIf(IsDBNull(rsSlabRow.Item("Free")), 0, rsSlabRow.Item("Free"))
                End If
                If lNoOfUnits >= 0 Then
                    ' Without a positive Percentage, the charge is units times BlockCharge, and
                    ' only when BlockNo is positive; otherwise only Fixed is charged. Example: 8
                    ' units at BlockCharge 5 give 40.
                    If IsDBNull(rsSlabRow.Item("Percentage")) OrElse rsSlabRow.Item("Percentage") <= 0 Then
                        If rsSlabRow.Item("BlockNo") > 0 Then
                            lNoOfUnits = Ceil(lNoOfUnits, 1)
                            GetPortfolioChg = lNoOfUnits * IIf(IsDBNull(rsSlabRow.Item("BlockCharge")), 0, rsSlabRow.Item("BlockCharge"))
                        End If
                    Else
                        ' The percentage applies to the unit count, not to the amount. Example: 8
                        ' units at 2.5 give 0.2, while with BlockNo 0 an amount of 10000 at 1.5
                        ' gives 150.
                        GetPortfolioChg = ((lNoOfUnits * rsSlabRow.Item("Percentage")) / 100)
                    End If
                End If
                GetPortfolioChg = GetPortfolioChg + rsSlabRow.Item("Fixed")
                ' Fixed is added before the limits are checked, and a Minimum or Maximum of 0 or
                ' less means no limit. Example: 30 with Minimum 50 becomes 50.
                If GetPortfolioChg < rsSlabRow.Item("Minimum") Then
                    If rsSlabRow.Item("Minimum") > 0 Then GetPortfolioChg = rsSlabRow.Item("Minimum")
                ElseIf GetPortfolioChg > rsSlabRow.Item("Maximum") Then
                    If rsSlabRow.Item("Maximum") > 0 Then GetPortfolioChg = rsSlabRow.Item("Maximum")
                End If
            End If
            GetPortfolioChg = GetPortfolioChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPortfolioChg", gModuleName)
        End Try
    End Function

    Public Function GetNoOfOperationinPeriod(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Decimal
        Dim dChgCalc As dChargeCalc
        Try
            dChgCalc = New dChargeCalc
            ' The count comes straight from the data layer, and the Finally releases the
            ' dChargeCalc reference on both success and failure.
            GetNoOfOperationinPeriod = dChgCalc.GetNoOfOperationinPeriod(pAcno, pStartDate, pEndDate)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfOperationinPeriod", gModuleName)
        Finally
            dChgCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same slab rules as GetPortfolioChg, but block counts are not rounded up. pSlabrange
    ''' is the number of operations and serves both to pick the slab and as the quantity charged.
    ''' </summary>
    Private Function FChgForLockerOperation(ByVal pAcNo As Double, ByVal pSlabrange As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object) As Decimal
        Dim rsSlabRow As DataRow
        Dim lNoOfUnits As Double
        Dim lOperationsInYear As Double = 0
        Dim i As Short
        Dim lChargeAmt As Decimal = 0
        Dim lFixedAdded As Decimal ' Fixed amount included in the charge
        Try
            lOperationsInYear = pSlabrange
            i = fFindSlabOnAmt(pSlabrange, pEndDt, pRsSlab, True)
            ' No matching slab leaves the charge at 0 and rsSlabRow unset, so nothing is reported
            ' below.
            If i = -1 Then
            Else
                rsSlabRow = pRsSlab.Rows(i - 1)
                If Not IsDBNull(rsSlabRow.Item("Flat")) AndAlso rsSlabRow.Item("Flat") > 0 Then
                    lChargeAmt = rsSlabRow.Item("Flat")
                Else
                    If rsSlabRow.Item("BlockNo") > 0 Then
                        ' Unlike GetPortfolioChg, Free is taken off here whatever the sign, so a
                        ' block count can be fractional or negative.
                        lNoOfUnits = lOperationsInYear / rsSlabRow.Item("BlockNo")
                        lNoOfUnits = lNoOfUnits - IIf(IsDBNull(rsSlabRow.Item("Free")), 0, rsSlabRow.Item("Free"))
                    Else
                        lNoOfUnits = lOperationsInYear
                        lNoOfUnits = lNoOfUnits - IIf(IsDBNull(rsSlabRow.Item("Free")), 0, rsSlabRow.Item("Free"))
                        ' Without blocks, the operation count itself is reduced by Free. Both
                        ' PerUnitCharge below and the count passed to PrintList are then net of
                        ' free operations.
                        lOperationsInYear = lNoOfUnits
                    End If
                    ' PerUnitCharge sets a first charge from the operation count, which a block or
                    ' percentage charge replaces whenever the unit count is positive. Example: 12
                    ' operations, BlockNo 5, Free 2, PerUnitCharge 10 and BlockCharge 50 give 120
                    ' first, then 0.4 units times 50 = 20.
                    If Not IsDBNull(rsSlabRow.Item("PerUnitCharge")) AndAlso rsSlabRow.Item("PerUnitCharge") > 0 Then
                        lChargeAmt = lOperationsInYear * rsSlabRow.Item("PerUnitCharge")
                    End If
                    If lNoOfUnits > 0 Then
                        If IsDBNull(rsSlabRow.Item("Percentage")) OrElse rsSlabRow.Item("Percentage") <= 0 Then
                            If rsSlabRow.Item("BlockNo") > 0 Then
                                lChargeAmt = lNoOfUnits * IIf(IsDBNull(rsSlabRow.Item("BlockCharge")), 0, rsSlabRow.Item("BlockCharge"))
                            End If
                        Else
                            lChargeAmt = ((lNoOfUnits * rsSlabRow.Item("Percentage")) / 100)
                        End If
                    End If
                    lChargeAmt = lChargeAmt + rsSlabRow.Item("Fixed")
                    ' Kept so that the reported CalculatedCharges can exclude Fixed; on the Flat
                    ' path it stays 0.
                    lFixedAdded = rsSlabRow.Item("Fixed")
                    If lChargeAmt < rsSlabRow.Item("Minimum") Then
                        If rsSlabRow.Item("Minimum") > 0 Then lChargeAmt = rsSlabRow.Item("Minimum")
                    ElseIf lChargeAmt > rsSlabRow.Item("Maximum") Then
                        If rsSlabRow.Item("Maximum") > 0 Then lChargeAmt = rsSlabRow.Item("Maximum")
                    End If
                End If
            End If
            ' The result is reported only when calculating for a period and a slab was found.
            If Me.IsCalForPeriodical = 1 AndAlso rsSlabRow IsNot Nothing Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, lOperationsInYear, 0,
                     rsSlabRow.Item("Fixed"),
                        rsSlabRow.Item("Flat"),
                        lChargeAmt,
                        rsSlabRow.Item("PatternNo"),
                        rsSlabRow.Item("SubPatternNo"),
                        rsSlabRow.Item("Minimum"),
                        rsSlabRow.Item("Maximum"))
                With rsFinalOutPut
                    ' These writes target whichever row of rsFinalOutPut is last once PrintList
                    ' returns.
                    .Rows(.Rows.Count - 1).Item("EffFrom") = rsSlabRow.Item("EffFrom")
                    .Rows(.Rows.Count - 1).Item("EffTo") = rsSlabRow.Item("EffTo")
                    .Rows(.Rows.Count - 1).Item("SlabFrom") = rsSlabRow.Item("SlabFrom")
                    .Rows(.Rows.Count - 1).Item("SlabTo") = rsSlabRow.Item("SlabTo")
                    .Rows(.Rows.Count - 1).Item("FlatCharge") = rsSlabRow.Item("Flat")
                    .Rows(.Rows.Count - 1).Item("Fixed") = rsSlabRow.Item("Fixed")
                    ' Stored without any Fixed added but after Minimum and Maximum: a final
                    ' charge of 60 with Fixed 10 added is recorded as 50.
                    .Rows(.Rows.Count - 1).Item("CalculatedCharges") = lChargeAmt - lFixedAdded
                    .Rows(.Rows.Count - 1).Item("MinCharges") = rsSlabRow.Item("Minimum")
                    .Rows(.Rows.Count - 1).Item("MaxCharges") = rsSlabRow.Item("Maximum")
                    .Rows(.Rows.Count - 1).Item("FinalApplChg") = lChargeAmt
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChgForLockerOperation", gModuleName)
        End Try
        Return lChargeAmt
    End Function

    ''' <summary>
    ''' Each of the four delegates takes one string and gives the handler signature for error, print
    ''' data, information and new charge type messages.
    ''' </summary>
    Public Delegate Sub ErrorProcessEventHandler(ByVal pErrorStr As String)

    Public Delegate Sub PrintDataEventHandler(ByVal pPrintData As String)

    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)

    Public Delegate Sub PrintNewChgTypeEventHandler(ByVal pChgDesc As String)

End Class
