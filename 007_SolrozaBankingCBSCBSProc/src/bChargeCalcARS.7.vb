Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSCommonProc

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the charge for days below minimum balance, with the slab chosen by the day count.
    ''' pBaseType is not read.
    ''' </summary>
    Private Function FChGForDaysBelowMinBal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal 'Function to calculate charge for days below min balance. 
        Dim lvnNoOfDaysBelowBal As Double 'Represents the no of days for which minbal is not maintained
        Dim lrsTemp As DataRow
        Dim lsngSlabID As Short 'Found slabid
        Dim lvnChargeCalc As Decimal
        Dim lvnFixedAdded As Decimal ' Fixed amount included in the charge
        Dim objChangeCal As dChargeCalc
        Dim dresult As DataTable
        Dim lvnClearBal As Decimal
        Try
            ' Only this check runs for Nepal. The day-count branches below are skipped, so the
            ' slab is looked up on a count of 0.
            If GetBankNature() = BankNatureEnum.Nepal Then
                objChangeCal = New dChargeCalc
                dresult = objChangeCal.getChgCalTypeForNepal(pAcNo)
                ' With no row the limit stays 0, so any positive pAmt is charged nothing.
                If dresult.Rows.Count > 0 Then
                    If dresult.Rows(0)("minbalchgtype") = 1 Then
                        lvnClearBal = dresult.Rows(0)("withballimit")
                    Else
                        lvnClearBal = dresult.Rows(0)("minimumbalance")
                    End If
                End If
                ' A balance equal to the limit still goes on to the slab.
                If pAmt > lvnClearBal Then
                    lvnChargeCalc = 0
                    Return lvnChargeCalc
                End If
            'NO of days below min balance depends on the primary key of the entry done by the user. If Charge calc base is opening, then minimum balance maintained for that
            'only 1 day in opening day being considered as below minbal. Same is applicable for eod
            ElseIf IsNothing(pChgBaseType) Then
                lvnNoOfDaysBelowBal = GetNoOfDaysBelowMinAmt(pAcNo, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lvnNoOfDaysBelowBal = GetNoOfDaysBelowMinAmt(pAcNo, pStartDt, pEndDt)
            Else
                lvnNoOfDaysBelowBal = pChgBaseType
            End If

            ' Slab IDs are 1-based and -1 means no slab, hence Rows(lsngSlabID - 1) below and a
            ' charge of 0 when none is found.
            lsngSlabID = fFindSlabOnAmt(lvnNoOfDaysBelowBal, pEndDt, pRsSlab, True) ''If (min bal is f/w from today or today itself) then find current slab else find last slab applied for current date

            'Found slab would be effective slab upto date 
            If Not (lsngSlabID = -1) Then
                lrsTemp = pRsSlab.Rows(lsngSlabID - 1)
                ' A positive Flat charge is final. Fixed, Free, Minimum and Maximum are not
                ' applied to it.
                If Not IsDBNull(lrsTemp("Flat")) AndAlso lrsTemp("Flat") > 0 Then
                    lvnChargeCalc = lrsTemp("Flat")
                Else
                    Dim lvngvnNoOfMthBelowBal1 As Double

                    If lrsTemp("BlockNo") > 0 Then
                        ' Example: 45 days, BlockNo 15 and Free 1 give 45 / 15 - 1 = 2 charged
                        ' blocks. The division is not rounded, so 50 days gives about 2.33.
                        lvngvnNoOfMthBelowBal1 = (lvnNoOfDaysBelowBal / lrsTemp("BlockNo"))
                        lvngvnNoOfMthBelowBal1 = lvngvnNoOfMthBelowBal1 - IIf(IsDBNull(lrsTemp("Free")), 0, lrsTemp("Free"))
                    Else
                        lvngvnNoOfMthBelowBal1 = lvnNoOfDaysBelowBal
                        lvngvnNoOfMthBelowBal1 = lvngvnNoOfMthBelowBal1 - IIf(IsDBNull(lrsTemp("Free")), 0, lrsTemp("Free"))
                    End If

                    ' Per-unit charging uses the full count, so Free is ignored. A block or
                    ' percentage charge below still replaces this value.
                    If lrsTemp("PerUnitCharge") > 0 Then
                        lvnChargeCalc = lvnNoOfDaysBelowBal * IIf(IsDBNull(lrsTemp("PerUnitCharge")), 0, lrsTemp("PerUnitCharge"))
                    End If

                    ' When Free covers the whole count, nothing is charged here and Fixed and
                    ' Minimum are not added.
                    If lvngvnNoOfMthBelowBal1 > 0 Then
                        If IsDBNull(lrsTemp("Percentage")) OrElse lrsTemp("Percentage") <= 0 Then
                            If lrsTemp("BlockNo") > 0 Then
                                lvnChargeCalc = lvngvnNoOfMthBelowBal1 * IIf(IsDBNull(lrsTemp("BlockCharge")), 0, lrsTemp("BlockCharge"))
                            End If
                        Else
                            ' The percentage is taken of the unit count, not of the balance: 10
                            ' units at 5 gives 0.5.
                            lvnChargeCalc = (lvngvnNoOfMthBelowBal1 * lrsTemp("Percentage")) / 100
                        End If
                        lvnChargeCalc = lvnChargeCalc + lrsTemp("Fixed")
                        lvnFixedAdded = lrsTemp("Fixed")
                        ' Bounds apply after Fixed is added, and a zero Minimum or Maximum means
                        ' no bound. Example: 30 plus Fixed 10 with Minimum 50 gives 50.
                        If lvnChargeCalc < lrsTemp("Minimum") Then
                            If lrsTemp("Minimum") > 0 Then lvnChargeCalc = lrsTemp("Minimum")
                        ElseIf lvnChargeCalc > lrsTemp("Maximum") Then
                            If lrsTemp("Maximum") > 0 Then lvnChargeCalc = lrsTemp("Maximum")
                        End If
                    End If
                End If

            End If 'If lngSlabID <> -1

            If IsCalForPeriodical = 1 AndAlso lrsTemp IsNot Nothing Then 'This is for periodical calculation
                'Print required fields in rs so that calling sub will print it selected fields only
                PrintList(pAcNo, mvarAcName, mvarOpDt, lvnNoOfDaysBelowBal, pAmt, lrsTemp("Fixed"), lrsTemp("Flat"), lvnChargeCalc, lrsTemp("PatternNo"), lrsTemp("SubPatternNo"), lrsTemp("Minimum"), lrsTemp("Maximum"))
                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = lrsTemp("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = lrsTemp("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = lrsTemp("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = lrsTemp("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = lrsTemp("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = lrsTemp("Fixed")
                    ' CalculatedCharges is the final charge less any Fixed added, so it includes
                    ' any Minimum or Maximum adjustment. A final 50 with Fixed 10 added records 40.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = lvnChargeCalc - lvnFixedAdded
                    .Rows(.Rows.Count - 1)("MinCharges") = lrsTemp("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = lrsTemp("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = lvnChargeCalc
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForDaysBelowMinBal", gModuleName)
        Finally
            If objChangeCal Is Nothing = False Then
                objChangeCal = Nothing
            End If
        End Try
        'end of method FChgForDaysBelowMinBal
        Return lvnChargeCalc
    End Function
    ''' <summary>
    ''' Returns the charge for months below minimum balance. Unlike the day version, the slab is
    ''' picked by an amount (pAmt or the with-balance limit), and the month count only drives the
    ''' unit arithmetic.
    ''' </summary>
    Private Function FChGForMthsBelowMinBal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False, Optional ByVal pPerMonthChgReq As Boolean = False, Optional ByVal mwithBalLimit As Decimal = 0, Optional ByVal mMonthminBal As Decimal = 0, Optional ByVal vnClearBal As Decimal = 0) As Decimal 'Function to calculate charge for Months below min balance. 
        Dim lvngvnNoOfMthBelowBal As Double 'Represents the no of days for which minbal is not maintained
        Dim lvngvnNoOfMthBelowBal1 As Double
        Dim lvnFixedAdded As Decimal ' Fixed amount included in the charge


        Dim lrsTemp As DataRow
        Dim lsngSlabID As Short 'Found slabid
        Dim lrsSlabRow As DataRow
        Dim llngRowId As Integer

        Try


            'NO of days below min balance depends on the primary key of the entry done by the user. If Charge calc base is opening, then minimum balance maintained for that
            'only 1 day in opening day being considered as below minbal. Same is applicable for eod
            If IsNothing(pChgBaseType) Then
                lvngvnNoOfMthBelowBal = GetNoOfMthsBelowMinAmt(pAcNo, pStartDt, pEndDt, mwithBalLimit, pPerMonthChgReq, False, mMonthminBal, mwithBalLimit, vnClearBal)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                lvngvnNoOfMthBelowBal = GetNoOfMthsBelowMinAmt(pAcNo, pStartDt, pEndDt, mwithBalLimit, pPerMonthChgReq, False, mMonthminBal, mwithBalLimit, vnClearBal)
            Else
                lvngvnNoOfMthBelowBal = pChgBaseType
            End If

            ' With only the with-balance check on, a balance under the limit is charged as at
            ' least one month even when no month was counted.
            If mvarCheckOnlyWithBal And pAmt < mwithBalLimit And lvngvnNoOfMthBelowBal = 0 Then
                lvngvnNoOfMthBelowBal = 1
            End If

            ' With no month counted, only a Flat charge applies. It comes from the first slab row
            ' still effective on pEndDt, or from row 0 if none is.
            If lvngvnNoOfMthBelowBal = 0 Then
                FChGForMthsBelowMinBal = 0
                lrsTemp = pRsSlab.Rows(0)
                If CDate(lrsTemp("EffTo")) < CDate(pEndDt) Then
                    For Each lrsSlabRow In pRsSlab.Rows
                        If CDate(lrsSlabRow("EffTo")) >= CDate(pEndDt) Then
                            'Get effective slab upto currdate
                            lrsTemp = lrsSlabRow
                            Exit For
                        End If
                    Next 'lrsSlabRow
                End If
                If Not IsDBNull(lrsTemp("Flat")) AndAlso lrsTemp("Flat") > 0 Then
                    FChGForMthsBelowMinBal = lrsTemp("Flat")
                End If
            Else
                ''Checking below one month
                If CheckTrnExists Then
                    ' With the transaction check on, the slab is chosen 0.1 below the with-balance
                    ' limit, not by the balance.
                    lsngSlabID = fFindSlabOnAmt(mwithBalLimit - 0.1, pEndDt, pRsSlab, True) ''If (min bal is f/w from today or today itself) then find current slab else find last slab applied for current date
                ElseIf CheckOnlyWithBal Then
                    lsngSlabID = fFindSlabOnAmt(mwithBalLimit, pEndDt, pRsSlab, True) ''If (min bal is f/w from today or today itself) then find current slab else find last slab applied for current date
                Else
                    lsngSlabID = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True) ''If (min bal is f/w from today or today itself) then find current slab else find last slab applied for current date
                End If

                ' No slab found: returns 0 and records nothing for the periodical report.
                If lsngSlabID = -1 Then Exit Function

                lrsTemp = pRsSlab.Rows(lsngSlabID - 1)
                If Not IsDBNull(lrsTemp("Flat")) AndAlso lrsTemp("Flat") > 0 Then
                    FChGForMthsBelowMinBal = lrsTemp("Flat")
                Else
                    If lrsTemp("BlockNo") > 0 Then
                        lvngvnNoOfMthBelowBal1 = (lvngvnNoOfMthBelowBal / lrsTemp("BlockNo"))
                        lvngvnNoOfMthBelowBal1 = lvngvnNoOfMthBelowBal1 - IIf(IsDBNull(lrsTemp("Free")), 0, lrsTemp("Free"))
                    Else
                        lvngvnNoOfMthBelowBal1 = lvngvnNoOfMthBelowBal
                        lvngvnNoOfMthBelowBal1 = lvngvnNoOfMthBelowBal1 - IIf(IsDBNull(lrsTemp("Free")), 0, lrsTemp("Free"))
                    End If

                    If lrsTemp("PerUnitCharge") > 0 Then
                        FChGForMthsBelowMinBal = lvngvnNoOfMthBelowBal * IIf(IsDBNull(lrsTemp("PerUnitCharge")), 0, lrsTemp("PerUnitCharge"))
                    End If


                    If lvngvnNoOfMthBelowBal1 > 0 Then
                        If IsDBNull(lrsTemp("Percentage")) OrElse lrsTemp("Percentage") <= 0 Then
                            If lrsTemp("BlockNo") > 0 Then
                                FChGForMthsBelowMinBal = lvngvnNoOfMthBelowBal1 * IIf(IsDBNull(lrsTemp("BlockCharge")), 0, lrsTemp("BlockCharge"))
                            End If
                        Else
                            FChGForMthsBelowMinBal = (lvngvnNoOfMthBelowBal1 * lrsTemp("Percentage")) / 100
                        End If
                        FChGForMthsBelowMinBal = FChGForMthsBelowMinBal + lrsTemp("Fixed")
                        lvnFixedAdded = lrsTemp("Fixed")
                        If FChGForMthsBelowMinBal < lrsTemp("Minimum") Then
                            If lrsTemp("Minimum") > 0 Then FChGForMthsBelowMinBal = lrsTemp("Minimum")
                        ElseIf FChGForMthsBelowMinBal > lrsTemp("Maximum") Then
                            If lrsTemp("Maximum") > 0 Then FChGForMthsBelowMinBal = lrsTemp("Maximum")
                        End If
                    End If
                End If

            End If

            If IsCalForPeriodical = 1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, lvngvnNoOfMthBelowBal, pAmt, lrsTemp("Fixed"), lrsTemp("Flat"), FChGForMthsBelowMinBal, lrsTemp("PatternNo"), lrsTemp("SubPatternNo"), lrsTemp("Minimum"), lrsTemp("Maximum"))
                With rsFinalOutPut
                    ' pIsForChgcalc fills the last output row, otherwise row 0.
                    If pIsForChgcalc Then
                        llngRowId = .Rows.Count - 1
                    Else
                        llngRowId = 0
                    End If
                    .Rows(llngRowId)("EffFrom") = lrsTemp("EffFrom")
                    .Rows(llngRowId)("EffTo") = lrsTemp("EffTo")
                    .Rows(llngRowId)("SlabFrom") = lrsTemp("SlabFrom")
                    .Rows(llngRowId)("SlabTo") = lrsTemp("SlabTo")
                    .Rows(llngRowId)("FlatCharge") = lrsTemp("Flat")
                    .Rows(llngRowId)("Fixed") = lrsTemp("Fixed")
                    .Rows(llngRowId)("CalculatedCharges") = FChGForMthsBelowMinBal - lvnFixedAdded
                    .Rows(llngRowId)("MinCharges") = lrsTemp("Minimum")
                    .Rows(llngRowId)("MaxCharges") = lrsTemp("Maximum")
                    .Rows(llngRowId)("FinalApplChg") = FChGForMthsBelowMinBal
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForMthsBelowMinBal", gModuleName)
        End Try
        'end of method FChGForMthsBelowMinBal
        Exit Function
    End Function

End Class
