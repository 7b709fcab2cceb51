Imports System.Data.OleDb
Imports System.Math
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Interface
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.BankingEnums.GeneralEnums
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

#Region "Charges Calculation Proceudre for Cashes "
    ''' <summary>
    ''' Returns the charge for a cash deposit. The slab is chosen by the transaction amount, and the
    ''' unit count is the number of deposits in the period unless pChgBaseType supplies it.
    ''' </summary>
    Private Function FChGForCashDeposit(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Try
            'Parameters
            'pAmt = Transaction Amount
            'pRsSlab = Slab details from Database   
            'pEndDt = End date of Slab
            'pStartDt = The date from which charges are to be checked. For i.e.the next charges due date or for date wise each Transaction date
            'pBaseType=Base type of Charge scheme
            'pChgBaseType=Charge on xx, No of transactions,Flat amount, APR including hidden tran 

            Dim dataobject As New DChargeCalc
            Dim pChg As Decimal
            Dim pFixedAdded As Decimal ' Fixed amount included in the charge
            Dim rsSlb As DataRow
            Dim temp As Double
            Dim pNoCashDep As Double
            Dim pSlabNo As Short

            ' When pChgBaseType is Nothing, DBNull or 0, the deposits from pStartDt to pEndDt are
            ' counted. Any other value is used directly as the count.
            If IsNothing(pChgBaseType) Then
                pNoCashDep = FindNoOfCashDeposits(pAcNo, pStartDt, pEndDt)
            Else
                If IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                    pNoCashDep = FindNoOfCashDeposits(pAcNo, pStartDt, pEndDt)

                Else
                    pNoCashDep = pChgBaseType
                End If
            End If

            ' The slab number is 1-based, which is why the row index below is pSlabNo - 1. A value
            ' of -1 means no slab covers the amount, and the charge then stays at the Decimal
            ' default of 0.
            pSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)


            If pSlabNo <> -1 Then 'if user entered amount is not between any slab that means Minimum or Maximum user entered in a slab so no need to go inside this condition

                rsSlb = pRsSlab.Rows(pSlabNo - 1)

                ' A positive Flat charge replaces every other rule, so Fixed, Minimum and Maximum
                ' are not applied to it.
                If IsDBNull(rsSlb("Flat")) = False AndAlso rsSlb("Flat") > 0 Then

                    pChg = rsSlb("Flat")

                Else

                    'Flat amountis not entered or zero or negative.. Calculate whether PerUnit or Percentage charges

                    If rsSlb("BlockNo") > 0 Then

                        ' Free is taken off the number of blocks here but off the raw count below.
                        ' For example, 25 deposits with BlockNo 10 and Free 1 gives 2.5 - 1 = 1.5
                        ' chargeable blocks. The division is in Double and is never rounded to
                        ' whole blocks.
                        temp = pNoCashDep / rsSlb("BlockNo")

                        'Free units are deducted only when counting pUnit number of block charges
                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))

                    Else

                        temp = pNoCashDep
                        'Free units are directly subtracted from number

                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))
                    End If

                    If rsSlb("PerUnitCharge") > 0 Then
                        pChg = pNoCashDep * IIf(IsDBNull(rsSlb("PerUnitCharge")), 0, rsSlb("PerUnitCharge"))

                    End If


                    ' When the free allowance covers the whole count, this branch is skipped, so
                    ' Fixed and Minimum are not charged either.
                    If temp > 0 Then 'temp has positive value in case of Free type charges a particular number of units are excluded from charges calculation

                        ' A positive Percentage takes precedence over BlockCharge, and BlockCharge
                        ' applies only when BlockNo is set. For example, 1.5 blocks at a
                        ' BlockCharge of 20 gives 30.
                        If IsDBNull(rsSlb("Percentage")) OrElse rsSlb("Percentage") <= 0 Then
                            'IF Percentage is not entered of zero or negative then percent charges will not be calculated 
                            If rsSlb("BlockNo") > 0 Then
                                pChg = temp * IIf(IsDBNull(rsSlb("BlockCharge")), 0, rsSlb("BlockCharge"))
                            End If
                        Else
                            pChg = temp * rsSlb("Percentage") / 100
                        End If

                        ' Fixed is added before the Minimum and Maximum check, so those bounds
                        ' limit the total including Fixed.
                        pChg = pChg + rsSlb("Fixed")
                        pFixedAdded = rsSlb("Fixed")

                        'Check with minimum and Maximum
                        If pChg < rsSlb("Minimum") Then
                            ' A Minimum or Maximum of zero or less means that side has no bound.
                            If rsSlb("Minimum") > 0 Then
                                pChg = CDec(rsSlb("Minimum"))
                            End If
                        ElseIf pChg > rsSlb("Maximum") Then
                            If rsSlb("Maximum") > 0 Then
                                pChg = CDec(rsSlb("Maximum"))
                            End If
                        End If

                    End If

                End If

            End If

            ' For periodical runs, PrintList appends a report row. The lines after it fill the
            ' slab details into that newly appended last row, so they must run after PrintList.
            If IsCalForPeriodical = 1 AndAlso rsSlb IsNot Nothing Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(pNoCashDep), pAmt, rsSlb("Fixed"), rsSlb("Flat"), pChg, rsSlb("PatternNo"), rsSlb("SubPatternNo"), rsSlb("Minimum"), rsSlb("Maximum"))
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffFrom") = rsSlb("EffFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffTo") = rsSlb("EffTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabFrom") = rsSlb("SlabFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabTo") = rsSlb("SlabTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FlatCharge") = rsSlb("Flat")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("Fixed") = rsSlb("Fixed")

                ' CalculatedCharges holds the final charge less any Fixed added to it.
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("CalculatedCharges") = pChg - pFixedAdded
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MinCharges") = rsSlb("Minimum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MaxCharges") = rsSlb("Maximum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FinalApplChg") = pChg

            End If

            Return pChg
        Catch ex As Exception
            ' The error is rethrown wrapped with the function and module names so the failing step
            ' can be identified.
            Throw LANVOVEXError(ex, "FChGForCashDeposit", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the charge for a cash withdrawal. The slab is chosen by the transaction amount, or
    ''' by the period's total withdrawals when pChgBaseType is 9050.
    ''' </summary>
    Private Function FChGForCashWithdrawal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Try
            'Parameters
            'pAmt = Transaction Amount
            'pRsSlab = Slab details from Database   
            'pEndDt = End date of Slab
            'pStartDt = The date from which charges are to be checked. For i.e.the next charges due date or for date wise each Transaction date
            'pBaseType=Base type of Charge scheme
            'pChgBaseType=Charge on xx, No of transactions,Flat amount, APR including hidden tran 

            'Declaration
            Dim rsSlb As DataRow
            Dim pChg As Decimal  'charges amount
            Dim pFixedAdded As Decimal ' Fixed amount included in the charge
            Dim temp As Double

            Dim pNoCashDep As Double
            Dim pSlabNo As Short

            If IsNothing(pChgBaseType) Then
                pNoCashDep = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
            Else
                ' When pChgBaseType is Nothing, DBNull or 0, the withdrawals in the period are
                ' counted. 9050 switches the basis to the total withdrawn amount, and any other
                ' value is used as given.
                If IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then  'If Base type is belongs to No of Trans
                    pNoCashDep = FindNoOfCashWithdrawals(pAcNo, pStartDt, pEndDt)
                ElseIf pChgBaseType = 9050 Then 'If Base type is belongs to on xx Amt of Tran i.e. Total Withdrawals
                    pNoCashDep = FindTotalCashWithdrawals(pAcNo, pStartDt, pEndDt, False)
                Else
                    pNoCashDep = pChgBaseType  'Flat amount and APR including Transactions
                End If
            End If

            ' The slab lookup must use the same basis chosen above. With 9050 the slab is matched
            ' on the period's total withdrawn amount, not on this transaction's amount.
            If Not IsDBNull(pChgBaseType) AndAlso pChgBaseType = 9050 Then
                pSlabNo = fFindSlabOnAmt(pNoCashDep, pEndDt, pRsSlab, True) 'We Find Slab on given amount
            Else
                pSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            End If

            If pSlabNo <> -1 Then
                rsSlb = pRsSlab.Rows(pSlabNo - 1)

                If Not IsDBNull(rsSlb("Flat")) AndAlso rsSlb("Flat") > 0 Then
                    pChg = rsSlb("Flat")
                Else
                    If rsSlb("BlockNo") > 0 Then
                        temp = pNoCashDep / rsSlb("BlockNo")
                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))
                    Else

                        temp = pNoCashDep
                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))
                    End If

                    If rsSlb("PerUnitCharge") > 0 Then
                        pChg = pNoCashDep * IIf(IsDBNull(rsSlb("PerUnitCharge")), 0, rsSlb("PerUnitCharge"))

                    End If


                    If temp > 0 Then

                        If IsDBNull(rsSlb("Percentage")) OrElse rsSlb("Percentage") <= 0 Then
                            If rsSlb("BlockNo") > 0 Then
                                pChg = temp * IIf(IsDBNull(rsSlb("BlockCharge")), 0, rsSlb("BlockCharge"))
                            End If
                        Else
                            pChg = temp * rsSlb("Percentage") / 100
                        End If

                        pChg = pChg + rsSlb("Fixed")
                        pFixedAdded = rsSlb("Fixed")

                        'Check with minimum and Maximum
                        If pChg < rsSlb("Minimum") Then
                            If rsSlb("Minimum") > 0 Then
                                pChg = CDec(rsSlb("Minimum"))
                            End If
                        ElseIf pChg > rsSlb("Maximum") Then
                            If rsSlb("Maximum") > 0 Then
                                pChg = CDec(rsSlb("Maximum"))
                            End If
                        End If

                    End If

                End If
            End If

            If IsCalForPeriodical = 1 AndAlso rsSlb IsNot Nothing Then

                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(pNoCashDep), pAmt, pRsSlab.Rows(0)("Fixed"), pRsSlab.Rows(0)("Flat"), pChg, pRsSlab.Rows(0)("PatternNo"), pRsSlab.Rows(0)("SubPatternNo"), pRsSlab.Rows(0)("Minimum"), pRsSlab.Rows(0)("Maximum"))

                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffFrom") = rsSlb("EffFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffTo") = rsSlb("EffTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabFrom") = rsSlb("SlabFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabTo") = rsSlb("SlabTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FlatCharge") = rsSlb("Flat")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("Fixed") = rsSlb("Fixed")

                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("CalculatedCharges") = pChg - pFixedAdded
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MinCharges") = rsSlb("Minimum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MaxCharges") = rsSlb("Maximum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FinalApplChg") = pChg

            End If

            Return pChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForCashWithdrawal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the charge based on the period's total withdrawals. The slab is chosen by that
    ''' total.
    ''' </summary>
    Private Function FChGForAllWithdrawal(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal
        Try
            'Parameters
            'pAmt = Transaction Amount
            'pRsSlab = Slab details from Database   
            'pEndDt = End date of Slab
            'pStartDt = The date from which charges are to be checked. For i.e.the next charges due date or for date wise each Transaction date
            'pBaseType=Base type of Charge scheme
            'pChgBaseType=Charge on xx, No of transactions,Flat amount, APR including hidden tran 

            'Declaration
            Dim rsSlb As DataRow
            Dim pChg As Decimal  'charges amount
            Dim pFixedAdded As Decimal ' Fixed amount included in the charge
            Dim temp As Double

            Dim pNoCashDep As Double
            Dim pSlabNo As Short

            ' The basis here is always the period's total withdrawal amount, and the flag is True
            ' where the cash-withdrawal path passes False. Percentage therefore applies to an
            ' amount. For example, a total of 5000 at 0.5 percent gives 25.
            pNoCashDep = FindTotalCashWithdrawals(pAcNo, pStartDt, pEndDt, True)

            ' pChgBaseType is never read here. pAmt is used only in the report row.
            pSlabNo = fFindSlabOnAmt(pNoCashDep, pEndDt, pRsSlab, True)

            If pSlabNo <> -1 Then
                rsSlb = pRsSlab.Rows(pSlabNo - 1)

                If Not IsDBNull(rsSlb("Flat")) AndAlso rsSlb("Flat") > 0 Then
                    pChg = rsSlb("Flat")
                Else
                    If rsSlb("BlockNo") > 0 Then
                        temp = pNoCashDep / rsSlb("BlockNo")
                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))
                    Else
                        temp = pNoCashDep
                        temp = temp - IIf(IsDBNull(rsSlb("Free")), 0, rsSlb("Free"))
                    End If

                    If rsSlb("PerUnitCharge") > 0 Then
                        pChg = pNoCashDep * IIf(IsDBNull(rsSlb("PerUnitCharge")), 0, rsSlb("PerUnitCharge"))

                    End If


                    If temp > 0 Then

                        If IsDBNull(rsSlb("Percentage")) OrElse rsSlb("Percentage") <= 0 Then
                            If rsSlb("BlockNo") > 0 Then
                                pChg = temp * IIf(IsDBNull(rsSlb("BlockCharge")), 0, rsSlb("BlockCharge"))
                            End If
                        Else
                            pChg = temp * rsSlb("Percentage") / 100
                        End If

                        pChg = pChg + rsSlb("Fixed")
                        pFixedAdded = rsSlb("Fixed")

                        'Check with minimum and Maximum
                        If pChg < rsSlb("Minimum") Then
                            If rsSlb("Minimum") > 0 Then
                                pChg = CDec(rsSlb("Minimum"))
                            End If
                        ElseIf pChg > rsSlb("Maximum") Then
                            If rsSlb("Maximum") > 0 Then
                                pChg = CDec(rsSlb("Maximum"))
                            End If
                        End If

                    End If

                End If
            End If

            If IsCalForPeriodical = 1 AndAlso rsSlb IsNot Nothing Then

                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(pNoCashDep), pAmt, pRsSlab.Rows(0)("Fixed"), pRsSlab.Rows(0)("Flat"), pChg, pRsSlab.Rows(0)("PatternNo"), pRsSlab.Rows(0)("SubPatternNo"), pRsSlab.Rows(0)("Minimum"), pRsSlab.Rows(0)("Maximum"))

                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffFrom") = rsSlb("EffFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("EffTo") = rsSlb("EffTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabFrom") = rsSlb("SlabFrom")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabTo") = rsSlb("SlabTo")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FlatCharge") = rsSlb("Flat")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("Fixed") = rsSlb("Fixed")

                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("CalculatedCharges") = pChg - pFixedAdded
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MinCharges") = rsSlb("Minimum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("MaxCharges") = rsSlb("Maximum")
                rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("FinalApplChg") = pChg

            End If

            Return pChg
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForAllWithdrawal", gModuleName)
        End Try
    End Function

#End Region


End Class
