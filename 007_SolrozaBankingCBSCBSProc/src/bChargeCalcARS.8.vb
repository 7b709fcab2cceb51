Imports System.Data.SqlTypes
Imports Solroza.Banking.CBS.CBSEnums.clsCommonEnums
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class bChargeCalcARS

    Inherits BusinessCommon


#Region "Accessing Table"


#End Region


#Region "Comman Methods"

#Region "Finding account level charges"

    ''' <summary>
    ''' Charges on the sanctioned limit. Unlike the other two charge types, a missing base is never
    ''' looked up here.
    ''' </summary>
    Private Function FChGForLimit(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForLimitExpire As Boolean = False) As Decimal

        '================================================
        'Finding the level of charges for specified amount
        'The Charge Type is Limit
        '================================================
        'INPUT:Account Number, Amount,Slab Info, Charge From and to dates
        'OUTPUT:CHARGES, Appropriate slab info
        '================================================

        Dim lvarSlabLevel As Short
        Dim lvarChg As Decimal
        Dim lvarFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lvarSlabCondition As Short
        Dim lvarChgBase As Double
        Dim lvarChgBaseType As Decimal '14/01/2013

        Try
            'Finding the slab level condition
            'If IsForLimitExpire is true then pAmt is null.
            'Here If block is executed according to expire condition (By default pAmt > 0). If pIsForLimitExpire is not true.
            If pIsForLimitExpire = True Then
                'If this function is called for charge calculation for expirations then the amount is not important
                'We simply pass the amount as 1 to match a slab. But in some cases, the events are well defined so that
                'no slab will match because the amount to search does not fall in the slab. So in order to keep things
                'smooth we should be able to handle exceptions like this. Therefore considering a slab matches only if
                'the amount falls in the slab range is partially true. For limit expiry we can assume a slab will match
                'even if the amount to be looked up is not within the range of a slab. This change is made to include
                'limit expiry charge calculation correctly.
                'we are assuming that no amount will actually match for limit expire
                'since limit is expired, all used limit will be -ve number
                If pAmt <= 0 Then
                    ' For limit expiry a non-positive amount is looked up as 1, so that a slab can
                    ' still be matched.
                    lvarSlabLevel = fFindSlabOnAmt(1, pEndDt, pRsSlab, True)
                Else
                    ' A positive amount on an expiry call gives no charge and writes no periodic
                    ' output row.
                    Return 0
                End If
            Else
                lvarSlabLevel = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If

            'Finding base for calculation
            'And we are changing charge base in to non 0 values(Both DBNulll and 0 Means non 0 value)
            If IsNothing(pChgBaseType) Then
                ' With no usable base the base is 0. In that case only a slab with Flat above zero
                ' yields a charge, as long as Free is not negative.
                lvarChgBaseType = 0
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lvarChgBaseType = 0
            Else
                lvarChgBaseType = pChgBaseType
            End If

            ' Slab levels are 1-based, hence the "- 1" on every row index. -1 means no slab
            ' matched, and the charge stays 0. When a slab matches, a Flat value above zero
            ' overrides every other rule, including Fixed, Minimum and Maximum.
            If lvarSlabLevel <> -1 Then

                'If slab is found(ie. There is a match)

                If Not IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("Flat")) AndAlso pRsSlab.Rows(lvarSlabLevel - 1)("Flat") > 0 Then

                    'If Flat value(Means Fixed Value) has given
                    lvarChg = pRsSlab.Rows(lvarSlabLevel - 1)("Flat") 'Flat charge what given

                Else

                    'find the no of blocks applicable
                    If pRsSlab.Rows(lvarSlabLevel - 1)("BlockNo") > 0 Then

                        'If block has given we should find the blocks which charges should be apply'

                        lvarChgBase = lvarChgBaseType / pRsSlab.Rows(lvarSlabLevel - 1)("BlockNo")
                        'Fees free
                        lvarChgBase = lvarChgBase - IIf(IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("Free")), 0, pRsSlab.Rows(lvarSlabLevel - 1)("Free"))

                    Else

                        lvarChgBase = lvarChgBaseType

                        lvarChgBase = lvarChgBase - IIf(IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("Free")), 0, pRsSlab.Rows(lvarSlabLevel - 1)("Free"))

                    End If

                    ''If PerUnt value has given'''
                    If pRsSlab.Rows(lvarSlabLevel - 1)("PerUnitCharge") > 0 Then
                        ' A per-unit rate is taken on the full unreduced value, so blocks and
                        ' Free are ignored. For example, 5 units at a PerUnitCharge of 20 give
                        ' 100. This result stands only when the slab has no Percentage and no
                        ' BlockNo; otherwise the branch below replaces it.
                        lvarChg = System.Convert.ToDouble(lvarChgBaseType) * IIf(IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("PerUnitCharge")), 0, pRsSlab.Rows(lvarSlabLevel - 1)("PerUnitCharge"))
                    End If


                    ' When the base is zero or below, for example when Free covers every block,
                    ' Fixed, Minimum and Maximum are all skipped. The charge then stays 0, or
                    ' whatever the per-unit rule gave.
                    If lvarChgBase > 0 Then

                        '''If Percentage Value Has Given
                        If IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("Percentage")) OrElse pRsSlab.Rows(lvarSlabLevel - 1)("Percentage") <= 0 Then
                            If pRsSlab.Rows(lvarSlabLevel - 1)("BlockNo") > 0 Then
                                ' Blocks are not rounded. With 10500 / BlockNo 1000 = 10.5 and
                                ' Free 2, that leaves 8.5 blocks, and 8.5 × BlockCharge 50 = 425.
                                lvarChg = lvarChgBase * IIf(IsDBNull(pRsSlab.Rows(lvarSlabLevel - 1)("BlockCharge")), 0, pRsSlab.Rows(lvarSlabLevel - 1)("BlockCharge"))
                            End If

                        Else
                            ' When BlockNo is set, the percentage applies to the block count left
                            ' after Free, not to the amount. Without blocks, 200000 × 0.5 / 100 =
                            ' 1000.
                            lvarChg = (lvarChgBase * pRsSlab.Rows(lvarSlabLevel - 1)("Percentage")) / 100
                        End If

                        ' Fixed is added before the clamp, so Minimum and Maximum bound the total
                        ' including Fixed.
                        lvarChg = lvarChg + pRsSlab.Rows(lvarSlabLevel - 1)("Fixed")
                        lvarFixedAdded = pRsSlab.Rows(lvarSlabLevel - 1)("Fixed")
                        ' Minimum and Maximum take effect only when above zero, so 0 means no
                        ' floor or no cap. A calculated 80 with Minimum 100 becomes 100.
                        If lvarChg < pRsSlab.Rows(lvarSlabLevel - 1)("Minimum") Then

                            'If Calculated Charge Value is less than Minimum value which has given
                            If pRsSlab.Rows(lvarSlabLevel - 1)("Minimum") > 0 Then
                                lvarChg = pRsSlab.Rows(lvarSlabLevel - 1)("Minimum") 'the minimum chage which given
                            End If

                        ElseIf lvarChg > pRsSlab.Rows(lvarSlabLevel - 1)("Maximum") Then

                            'If Calculated Charge value is Greater than Maximum value
                            If pRsSlab.Rows(lvarSlabLevel - 1)("Maximum") > 0 Then
                                lvarChg = pRsSlab.Rows(lvarSlabLevel - 1)("Maximum") 'the maximum charge which given
                            End If

                        End If

                    End If

                End If

            End If

            If Me.IsCalForPeriodical = 1 AndAlso lvarSlabLevel <> -1 Then
                ' The base is rounded to an integer only for the listing. The charge itself was
                ' worked out on the unrounded base.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(lvarChgBaseType), pAmt, pRsSlab.Rows(lvarSlabLevel - 1)("Fixed"), pRsSlab.Rows(lvarSlabLevel - 1)("Flat"), lvarChg, pRsSlab.Rows(lvarSlabLevel - 1)("PatternNo"), pRsSlab.Rows(lvarSlabLevel - 1)("SubPatternNo"), pRsSlab.Rows(lvarSlabLevel - 1)("Minimum"), pRsSlab.Rows(lvarSlabLevel - 1)("Maximum"))
                ' These assignments fill the last row of rsFinalOutPut. Nothing may add a row
                ' between the PrintList call and this block.
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = pRsSlab.Rows(lvarSlabLevel - 1)("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = pRsSlab.Rows(lvarSlabLevel - 1)("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = pRsSlab.Rows(lvarSlabLevel - 1)("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = pRsSlab.Rows(lvarSlabLevel - 1)("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = pRsSlab.Rows(lvarSlabLevel - 1)("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = pRsSlab.Rows(lvarSlabLevel - 1)("Fixed")
                    ' This column is the final charge minus any Fixed added, taken after the
                    ' Minimum/Maximum clamp. With a calculated 50, Fixed 10 and Maximum 40,
                    ' FinalApplChg is 40 and CalculatedCharges is 30.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lvarChg - lvarFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = pRsSlab.Rows(lvarSlabLevel - 1)("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = pRsSlab.Rows(lvarSlabLevel - 1)("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lvarChg
                End With
            End If

            Return lvarChg

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with the function and module name.
            Throw LANVOVEXError(ex, "FChGForLimit", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Charges on the unused part of the limit. The slab is chosen on pAmt, but the charge is
    ''' worked out on the unused limit for the period.
    ''' </summary>
    Private Function FChGForUnUtilLimit(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal

        '================================================
        'Finding the level of charges for specified amount
        'The Charge Type is UnUTılız Limit
        '================================================
        'INPUT:Account Number, Amount,Slab Info, Charge From and to dates
        'OUTPUT:CHARGES, Appropriate slab info
        '================================================

        Dim lvarSlabLevel As Short
        Dim lvarRsSlab As DataRow
        Dim lvarChg As Decimal
        Dim lvarFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lvarChgBase As Double
        Dim lvarChgBaseType As Decimal '14/01/2013
        Try

            ''Finding base for calculation
            ''And we are changing charge base in to non 0 values(Here UNUTİLİZE LİMİT Value)

            If IsNothing(pChgBaseType) Then
                ' A supplied non-zero base skips the lookup. Nothing, DBNull and 0 all fall back
                ' to the unused limit for pStartDt to pEndDt.
                lvarChgBaseType = GetUnUtilisedLmtForPeriod(pAcNo, pBranchCode, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lvarChgBaseType = GetUnUtilisedLmtForPeriod(pAcNo, pBranchCode, pStartDt, pEndDt)
            Else
                lvarChgBaseType = pChgBaseType
            End If


            'finding slab level condition
            lvarSlabLevel = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)

            'once found stored in a variable
            If lvarSlabLevel <> -1 Then

                ' The rest follows the same Flat, block, per-unit, percentage, Fixed and clamp
                ' order as FChGForLimit.
                lvarRsSlab = pRsSlab.Rows(lvarSlabLevel - 1)

                'If Flat value(Means Fixed Value) has given
                If Not IsDBNull(lvarRsSlab("Flat")) AndAlso lvarRsSlab("Flat") > 0 Then
                    lvarChg = lvarRsSlab("Flat")
                Else

                    'find the no of blocks applicable
                    If lvarRsSlab("BlockNo") > 0 Then

                        'If block has given we should find the blocks which charges should be apply'

                        lvarChgBase = lvarChgBaseType / lvarRsSlab("BlockNo")

                        'for minus fees free
                        lvarChgBase = lvarChgBase - IIf(IsDBNull(lvarRsSlab("Free")), 0, lvarRsSlab("Free"))
                    Else
                        lvarChgBase = lvarChgBaseType

                        'For minus fees free
                        lvarChgBase = lvarChgBase - IIf(IsDBNull(lvarRsSlab("Free")), 0, lvarRsSlab("Free"))
                    End If


                    If lvarRsSlab("PerUnitCharge") > 0 Then
                        'If PerUnt value has given
                        lvarChg = System.Convert.ToDouble(lvarChgBaseType) * IIf(IsDBNull(lvarRsSlab("PerUnitCharge")), 0, lvarRsSlab("PerUnitCharge"))
                    End If


                    ' A base at or below zero leaves Fixed, Minimum and Maximum unapplied here
                    ' too.
                    If lvarChgBase > 0 Then

                        'If Percentage value has given

                        If IsDBNull(lvarRsSlab("Percentage")) OrElse lvarRsSlab("Percentage") <= 0 Then

                            If lvarRsSlab("BlockNo") > 0 Then
                                'Calculated Charge
                                lvarChg = lvarChgBase * IIf(IsDBNull(lvarRsSlab("BlockCharge")), 0, lvarRsSlab("BlockCharge"))
                            End If


                        Else

                            lvarChg = (lvarChgBase * lvarRsSlab("Percentage")) / 100

                        End If


                        'add fixed charge
                        lvarChg = lvarChg + lvarRsSlab("Fixed")
                        lvarFixedAdded = lvarRsSlab("Fixed")


                        'checking for minimum charges
                        If lvarChg < lvarRsSlab("Minimum") Then
                            'Taking minimum charge
                            If lvarRsSlab("Minimum") > 0 Then
                                lvarChg = lvarRsSlab("Minimum")
                            End If

                            'checking for maximum charges
                        ElseIf lvarChg > lvarRsSlab("Maximum") Then

                            'Taking maximum charge
                            If lvarRsSlab("Maximum") > 0 Then
                                lvarChg = lvarRsSlab("Maximum")
                            End If

                        End If

                    End If

                End If

            End If

            If Me.IsCalForPeriodical = 1 AndAlso lvarSlabLevel <> -1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(lvarChgBaseType), pAmt, pRsSlab.Rows(lvarSlabLevel - 1)("Fixed"), pRsSlab.Rows(lvarSlabLevel - 1)("Flat"), lvarChg, pRsSlab.Rows(lvarSlabLevel - 1)("PatternNo"), pRsSlab.Rows(lvarSlabLevel - 1)("SubPatternNo"), pRsSlab.Rows(lvarSlabLevel - 1)("Minimum"), pRsSlab.Rows(lvarSlabLevel - 1)("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = lvarRsSlab("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = lvarRsSlab("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = lvarRsSlab("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = lvarRsSlab("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = lvarRsSlab("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = lvarRsSlab("Fixed")
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lvarChg - lvarFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = lvarRsSlab("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = lvarRsSlab("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lvarChg
                End With
            End If

            Return lvarChg

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForUnUtilLimit", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Charges on cash withdrawals. The slab is chosen on pAmt, while the base is the number of
    ''' withdrawals between pStartDt and pEndDt.
    ''' </summary>
    Private Function FChGForTransAmount(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal

        '================================================
        'Finding the level of charges for specified amount
        '================================================
        'INPUT:Account Number, Amount,Slab Info, Charge From and to dates
        'OUTPUT:CHARGES, Appropriate slab info
        '================================================

        Dim lvarSlabLevel As Short
        Dim lvarRsSlab As DataRow
        Dim lvarChg As Decimal
        Dim lvarFixedAdded As Decimal ' Fixed amount included in the charge
        Dim lvarChgBase As Double
        Dim lvarNoOfCashWthDrl As Double

        Try

            ''Finding base for calculation
            ''And we are changing charge base in to non 0 values(Here No Of Transactions)

            If IsNothing(pChgBaseType) Then
                ' Nothing, DBNull and 0 all trigger the count. Any other supplied value is used as
                ' the count, even a non-whole one.
                lvarNoOfCashWthDrl = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lvarNoOfCashWthDrl = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            Else
                lvarNoOfCashWthDrl = pChgBaseType
            End If


            'finding slab level condition
            lvarSlabLevel = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)

            'once found stored in a variable
            If lvarSlabLevel <> -1 Then

                lvarRsSlab = pRsSlab.Rows(lvarSlabLevel - 1)

                'If Flat value(Means Fixed Value) has given
                If Not IsDBNull(lvarRsSlab("Flat")) AndAlso lvarRsSlab("Flat") > 0 Then
                    lvarChg = lvarRsSlab("Flat")
                Else

                    'find the no of blocks  applicable
                    If lvarRsSlab("BlockNo") > 0 Then

                        'If block has given we should find the blocks which charges should be apply'

                        lvarChgBase = lvarNoOfCashWthDrl / lvarRsSlab("BlockNo")

                        'for minus fees free
                        lvarChgBase = lvarChgBase - IIf(IsDBNull(lvarRsSlab("Free")), 0, lvarRsSlab("Free"))

                    Else
                        ' Free is in withdrawals here. With 12 withdrawals and Free 5, 7 are
                        ' charged. With BlockNo 3 and Free 1, 12 / 3 - 1 = 3 blocks are charged.
                        lvarChgBase = lvarNoOfCashWthDrl

                        'for minus fees free
                        lvarChgBase = lvarChgBase - IIf(IsDBNull(lvarRsSlab("Free")), 0, lvarRsSlab("Free"))

                    End If

                    If lvarRsSlab("PerUnitCharge") > 0 Then

                        ' The per-unit charge uses all withdrawals, free ones included.

                        'If PerUnt value has given
                        lvarChg = System.Convert.ToDouble(lvarNoOfCashWthDrl) * IIf(IsDBNull(lvarRsSlab("PerUnitCharge")), 0, lvarRsSlab("PerUnitCharge"))
                    End If


                    If lvarChgBase > 0 Then

                        'If Percentage value has given
                        If IsDBNull(lvarRsSlab("Percentage")) OrElse lvarRsSlab("Percentage") <= 0 Then

                            'Calculated Charge
                            If lvarRsSlab("BlockNo") > 0 Then
                                lvarChg = lvarChgBase * IIf(IsDBNull(lvarRsSlab("BlockCharge")), 0, lvarRsSlab("BlockCharge"))
                            End If

                        Else

                            lvarChg = (lvarChgBase * lvarRsSlab("Percentage")) / 100

                        End If


                        'add fixed charge
                        lvarChg = lvarChg + lvarRsSlab("Fixed")
                        lvarFixedAdded = lvarRsSlab("Fixed")


                        'checking for minimum charges
                        If lvarChg < lvarRsSlab("Minimum") Then

                            'Taking minimum charge
                            If lvarRsSlab("Minimum") > 0 Then
                                lvarChg = lvarRsSlab("Minimum")
                            End If

                            'checking for maximum charges
                        ElseIf lvarChg > lvarRsSlab("Maximum") Then

                            'Taking maximum charge
                            If lvarRsSlab("Maximum") > 0 Then
                                lvarChg = lvarRsSlab("Maximum")
                            End If

                        End If

                    End If

                End If

            End If

            If Me.IsCalForPeriodical = 1 AndAlso lvarSlabLevel <> -1 Then
                ' This listing reads lvarRsSlab directly instead of indexing pRsSlab again.
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(lvarNoOfCashWthDrl), pAmt, lvarRsSlab("Fixed"), lvarRsSlab("Flat"), lvarChg, lvarRsSlab("PatternNo"), lvarRsSlab("SubPatternNo"), lvarRsSlab("Minimum"), lvarRsSlab("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = lvarRsSlab("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = lvarRsSlab("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = lvarRsSlab("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = lvarRsSlab("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = lvarRsSlab("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = lvarRsSlab("Fixed")
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lvarChg - lvarFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = lvarRsSlab("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = lvarRsSlab("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lvarChg
                End With
            End If

            Return lvarChg

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForTransAmount", gModuleName)
        End Try

    End Function

#End Region

#End Region


End Class
