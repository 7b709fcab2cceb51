' Works out a charge from slab-based tariff rows. A slab is chosen for an amount, count or period
' through fFindSlabOnAmt together with an end date. That row then yields either its Flat charge or
' a variable charge built from blocks, Free units, BlockCharge, PerUnitCharge or Percentage, plus
' Fixed and bounded by Minimum and Maximum. GetPortfolioChg loads its own slabs through
' dChargeCalc; the locker and inoperative-account calculations take a slab table from the caller
' and, when IsCalForPeriodical is 1, record the breakdown in the last row of rsFinalOutPut.
' Failures are rethrown wrapped by LANVOVEXError with the method name and gModuleName, and with
' Option Strict Off the slab column values are compared and multiplied late-bound, without casts.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bChargeCalc
    Inherits BusinessCommon

    'Generic function for Processing the Portfolio Charges
    Public Function GetPortfolioChg(ByVal pPatternId As String, ByVal pPatternSubId As String, ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pAmount As Decimal) As Decimal
        ' Returns 0 when no slab matches; otherwise a positive Flat wins outright and skips Fixed,
        ' Minimum and Maximum. Example with no Flat or Percentage: amount 2500, BlockNo 1000, Free
        ' 1, BlockCharge 10, Fixed 5, Minimum 30 gives 3 blocks, 2 after Free, 20 in block
        ' charges, 25 with Fixed, then 30 after the Minimum.
        Dim rsSlab As DataRow
        Dim mTotalCharges As Decimal
        Dim mTotalAmount As Double
        Try
            ' The amount is held as a Double so the block division below is done in floating
            ' point.
            mTotalAmount = CDbl(pAmount)
            'Retrieving slabs for selected pattern
            Dim objChargeCalc As New dChargeCalc
            Dim rsSlabs As DataTable
            ' Slabs for the pattern and sub-pattern are loaded from the data layer on every call,
            ' not cached.
            rsSlabs = objChargeCalc.GetPatSubPatSlabs(pPatternId, pPatternSubId)
            Dim mNoOfBlocks As Long
            Dim RetVal As Short
            ' RetVal is treated as a 1-based row number, so row RetVal - 1 is used; -1 means no
            ' slab covers the amount for the end date.
            RetVal = fFindSlabOnAmt(pAmount, pEndDate, rsSlabs, True)
            If RetVal = -1 Then Return 0
            rsSlab = rsSlabs.Rows.Item(RetVal - 1)
            If Not IsDBNull(rsSlab.Item("Flat")) AndAlso (rsSlab.Item("Flat") > 0) Then
                mTotalCharges = rsSlab.Item("Flat")
            Else
                ' The quotient is rounded up before it is assigned to the Long, so a part block
                ' counts as a whole block.
                If rsSlab.Item("BlockNo") > 0 Then
                    mNoOfBlocks = Ceil(mTotalAmount / rsSlab.Item("BlockNo"), 1)
                Else
                    ' With no block size the amount itself is the unit count; assigning the Double
                    ' to the Long rounds it to the nearest whole number, with halves going to the
                    ' even one.
                    mNoOfBlocks = mTotalAmount
                End If
                ' Free units are subtracted only from a positive count, and a null Free counts as
                ' 0. A count that goes negative here leaves the variable charge at 0, so only
                ' Fixed and the bounds apply.
                If mNoOfBlocks > 0 Then
                    mNoOfBlocks = mNoOfBlocks - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                End If
                If mNoOfBlocks >= 0 Then
                    ' Without a positive Percentage the charge is blocks times BlockCharge, but
                    ' only when BlockNo is positive; with neither a block size nor a percentage
                    ' the variable part stays 0. A Percentage is applied to the unit count after
                    ' Free, which is the whole amount only when BlockNo is not positive.
                    If IsDBNull(rsSlab.Item("Percentage")) OrElse (rsSlab.Item("Percentage") <= 0) Then
                        If rsSlab.Item("BlockNo") > 0 Then
                            mNoOfBlocks = Ceil(mNoOfBlocks, 1)
                            mTotalCharges = mNoOfBlocks * IIf(IsDBNull(rsSlab.Item("BlockCharge")), 0, rsSlab.Item("BlockCharge"))
                        End If
                    Else
                        mTotalCharges = (mNoOfBlocks * rsSlab.Item("Percentage")) / 100
                    End If
                End If
                ' A Minimum or Maximum that is not positive leaves that bound off. The Maximum is
                ' checked only when the Minimum was not applied, so a Minimum set above the
                ' Maximum wins.
                mTotalCharges = mTotalCharges + rsSlab.Item("Fixed")
                If mTotalCharges < rsSlab.Item("Minimum") Then
                    If rsSlab.Item("Minimum") > 0 Then
                        mTotalCharges = rsSlab.Item("Minimum")
                    End If
                ElseIf mTotalCharges > rsSlab.Item("Maximum") Then
                    If rsSlab.Item("Maximum") > 0 Then
                        mTotalCharges = rsSlab.Item("Maximum")
                    End If
                End If
            End If
            GetPortfolioChg = mTotalCharges
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPortfolioChg", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account number and date range straight to the data layer and returns its count
    ''' unchanged; the Finally only drops the local reference.
    ''' </summary>
    Public Function GetNoOfOperationinPeriod(ByVal pAcno As Decimal, ByVal pStartDate As Date, ByVal pEndDate As Date) As Decimal
        Dim objChargeCalc As dChargeCalc
        Try
            objChargeCalc = New dChargeCalc
            GetNoOfOperationinPeriod = objChargeCalc.GetNoOfOperationinPeriod(pAcno, pStartDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfOperationinPeriod", gModuleName)
        Finally
            objChargeCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Charge for locker operations, where pSlabrange both chooses the slab and is the base of the
    ''' charge. Unlike GetPortfolioChg, the block count is not rounded, so a part block is charged
    ''' in proportion.
    ''' </summary>
    Private Function FChgForLockerOperation(ByVal pAcNo As Double, ByVal pSlabrange As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object) As Decimal
        Dim rsSlab As DataRow
        Dim mTotalAmount As Double = 0
        Dim mFinalAmount As Double
        Dim mTotalCharges As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Try
            mTotalAmount = CDbl(pSlabrange)
            Dim RetVal As Short
            RetVal = fFindSlabOnAmt(pSlabrange, pEndDt, pRsSlab, True)
            If RetVal <> -1 Then
                rsSlab = pRsSlab.Rows.Item(RetVal - 1)
                If Not IsDBNull(rsSlab.Item("Flat")) AndAlso (rsSlab.Item("Flat") > 0) Then
                    mTotalCharges = rsSlab.Item("Flat")
                Else
                    'Charges per slab
                    If rsSlab.Item("BlockNo") > 0 Then
                        ' The quotient keeps its fraction: 2500 over BlockNo 1000 with Free 1
                        ' gives 1.5 blocks.
                        mFinalAmount = mTotalAmount / rsSlab.Item("BlockNo")
                        mFinalAmount = mFinalAmount - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                    Else
                        ' Without a block size Free is taken off mTotalAmount too, so the per-unit
                        ' charge and the amount passed to PrintList both exclude the free units;
                        ' with a block size mTotalAmount keeps the full range.
                        mFinalAmount = mTotalAmount
                        mFinalAmount = mFinalAmount - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                        mTotalAmount = mFinalAmount
                    End If
                    ' The per-unit charge stands only when nothing below replaces it: a positive
                    ' mFinalAmount with a positive Percentage, or with a positive BlockNo,
                    ' overwrites it. Example: range 5, BlockNo 0, Free 2, PerUnitCharge 50 and no
                    ' Percentage give 3 units and a charge of 150.
                    If Not IsDBNull(rsSlab.Item("PerUnitCharge")) AndAlso rsSlab.Item("PerUnitCharge") > 0 Then
                        mTotalCharges = mTotalAmount * rsSlab.Item("PerUnitCharge")
                    End If
                    If mFinalAmount > 0 Then
                        If IsDBNull(rsSlab.Item("Percentage")) OrElse (rsSlab.Item("Percentage") <= 0) Then
                            If rsSlab.Item("BlockNo") > 0 Then
                                mTotalCharges = mFinalAmount * IIf(IsDBNull(rsSlab.Item("BlockCharge")), 0, rsSlab.Item("BlockCharge"))
                            End If
                        Else
                            mTotalCharges = (mFinalAmount * rsSlab.Item("Percentage")) / 100
                        End If
                    End If
                    mTotalCharges = mTotalCharges + rsSlab.Item("Fixed")
                    ' mFixedAdded stays 0 on the Flat path, so the recorded CalculatedCharges then
                    ' equals the Flat charge.
                    mFixedAdded = rsSlab.Item("Fixed")
                    If mTotalCharges < rsSlab.Item("Minimum") Then
                        If rsSlab.Item("Minimum") > 0 Then
                            mTotalCharges = rsSlab.Item("Minimum")
                        End If
                    ElseIf mTotalCharges > rsSlab.Item("Maximum") Then
                        If rsSlab.Item("Maximum") > 0 Then
                            mTotalCharges = rsSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If
            ' When no slab matched, rsSlab stays Nothing, nothing is recorded and 0 is returned.
            ' The column writes go to the last row of rsFinalOutPut, so they must follow PrintList
            ' directly, with no other row added in between.
            If IsCalForPeriodical = 1 AndAlso rsSlab IsNot Nothing Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, mTotalAmount, 0, rsSlab.Item("Fixed"), rsSlab.Item("Flat"), mTotalCharges, rsSlab.Item("PatternNo"), rsSlab.Item("SubPatternNo"), rsSlab.Item("Minimum"), rsSlab.Item("Maximum"))
                With rsFinalOutPut
                    .Rows.Item(.Rows.Count - 1).Item("EffFrom") = rsSlab.Item("EffFrom")
                    .Rows.Item(.Rows.Count - 1).Item("EffTo") = rsSlab.Item("EffTo")
                    .Rows.Item(.Rows.Count - 1).Item("SlabFrom") = rsSlab.Item("SlabFrom")
                    .Rows.Item(.Rows.Count - 1).Item("SlabTo") = rsSlab.Item("SlabTo")
                    .Rows.Item(.Rows.Count - 1).Item("FlatCharge") = rsSlab.Item("Flat")
                    .Rows.Item(.Rows.Count - 1).Item("Fixed") = rsSlab.Item("Fixed")
                    ' CalculatedCharges is the final charge less any Fixed added, taken after
                    ' Minimum or Maximum has been applied.
                    .Rows.Item(.Rows.Count - 1).Item("CalculatedCharges") = (mTotalCharges - mFixedAdded)
                    .Rows.Item(.Rows.Count - 1).Item("MinCharges") = rsSlab.Item("Minimum")
                    .Rows.Item(.Rows.Count - 1).Item("MaxCharges") = rsSlab.Item("Maximum")
                    .Rows.Item(.Rows.Count - 1).Item("FinalApplChg") = mTotalCharges
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChgForLockerOperation", gModuleName)
        End Try
        ' The return value is set after the Try block; a failure inside has already been rethrown,
        ' so this line runs only on success.
        FChgForLockerOperation = mTotalCharges
    End Function

    ''' <summary>
    ''' Charge for an inoperative account, with the slab chosen by the inoperative period pInOpPrd.
    ''' It follows the same Flat, block or percentage, Fixed and Minimum/Maximum steps as the locker
    ''' charge and records the same breakdown in periodical mode.
    ''' </summary>
    Private Function FChGForInoperativeAC(ByVal pAcNo As Double, ByVal pInOpPrd As Short, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object) As Decimal
        Dim rsSlab As DataRow
        Dim mTotalAmount As Double = 0
        Dim mFinalAmount As Double
        Dim mTotalCharges As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Try
            Dim RetVal As Short
            ' The period is passed where the other callers pass an amount, so slab ranges here are
            ' matched against the period length rather than money.
            RetVal = fFindSlabOnAmt(pInOpPrd, pEndDt, pRsSlab, True)
            If RetVal <> -1 Then
                rsSlab = pRsSlab.Rows.Item(RetVal - 1)
                If Not IsDBNull(rsSlab.Item("Flat")) AndAlso (rsSlab.Item("Flat") > 0) Then
                    mTotalCharges = rsSlab.Item("Flat")
                Else
                    'Charges per slab
                    If rsSlab.Item("BlockNo") > 0 Then
                        mFinalAmount = mTotalAmount / rsSlab.Item("BlockNo")
                        mFinalAmount = mFinalAmount - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                    Else
                        mFinalAmount = mTotalAmount
                        mFinalAmount = mFinalAmount - IIf(IsDBNull(rsSlab.Item("Free")), 0, rsSlab.Item("Free"))
                    End If
                    If rsSlab.Item("PerUnitCharge") > 0 Then
                        mTotalCharges = mTotalAmount * IIf(IsDBNull(rsSlab.Item("PerUnitCharge")), 0, rsSlab.Item("PerUnitCharge"))
                    End If
                    If mFinalAmount > 0 Then
                        If IsDBNull(rsSlab.Item("Percentage")) OrElse (rsSlab.Item("Percentage") <= 0) Then
                            If rsSlab.Item("BlockNo") > 0 Then
                                mTotalCharges = mFinalAmount * IIf(IsDBNull(rsSlab.Item("BlockCharge")), 0, rsSlab.Item("BlockCharge"))
                            End If
                        Else
                            mTotalCharges = (mFinalAmount * rsSlab.Item("Percentage")) / 100
                        End If
                    End If
                    mTotalCharges = mTotalCharges + rsSlab.Item("Fixed")
                    mFixedAdded = rsSlab.Item("Fixed")
                    If mTotalCharges < rsSlab.Item("Minimum") Then
                        If rsSlab.Item("Minimum") > 0 Then
                            mTotalCharges = rsSlab.Item("Minimum")
                        End If
                    ElseIf mTotalCharges > rsSlab.Item("Maximum") Then
                        If rsSlab.Item("Maximum") > 0 Then
                            mTotalCharges = rsSlab.Item("Maximum")
                        End If
                    End If
                End If
            End If

            If IsCalForPeriodical = 1 AndAlso rsSlab IsNot Nothing Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, mTotalAmount, 0, rsSlab.Item("Fixed"), rsSlab.Item("Flat"), mTotalCharges, rsSlab.Item("PatternNo"), rsSlab.Item("SubPatternNo"), rsSlab.Item("Minimum"), rsSlab.Item("Maximum"))
                With rsFinalOutPut
                    .Rows.Item(.Rows.Count - 1).Item("EffFrom") = rsSlab.Item("EffFrom")
                    .Rows.Item(.Rows.Count - 1).Item("EffTo") = rsSlab.Item("EffTo")
                    .Rows.Item(.Rows.Count - 1).Item("SlabFrom") = rsSlab.Item("SlabFrom")
                    .Rows.Item(.Rows.Count - 1).Item("SlabTo") = rsSlab.Item("SlabTo")
                    .Rows.Item(.Rows.Count - 1).Item("FlatCharge") = rsSlab.Item("Flat")
                    .Rows.Item(.Rows.Count - 1).Item("Fixed") = rsSlab.Item("Fixed")
                    .Rows.Item(.Rows.Count - 1).Item("CalculatedCharges") = (mTotalCharges - mFixedAdded)
                    .Rows.Item(.Rows.Count - 1).Item("MinCharges") = rsSlab.Item("Minimum")
                    .Rows.Item(.Rows.Count - 1).Item("MaxCharges") = rsSlab.Item("Maximum")
                    .Rows.Item(.Rows.Count - 1).Item("FinalApplChg") = mTotalCharges
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForInoperativeAC", gModuleName)
        End Try
        FChGForInoperativeAC = mTotalCharges
    End Function

    ''' <summary>
    ''' Delegate types for handlers that each take a single string: error text, an information
    ''' message, print data and the description of a new charge type.
    ''' </summary>
    Public Delegate Sub ErrorProcessEventHandler(ByVal pErrorStr As String)
    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)
    Public Delegate Sub PrintDataEventHandler(ByVal pPrintData As String)
    Public Delegate Sub PrintNewChgTypeEventHandler(ByVal pChgDesc As String)

End Class
