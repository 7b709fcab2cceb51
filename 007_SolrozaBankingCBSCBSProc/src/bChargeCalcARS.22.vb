' Calculates turnover and commitment charges for an account from its OtherChgPattern row
' (chargestype 1, matched on account type). A positive charge is posted through
' ApplyChargesForTurnover as two daily-transaction legs: first on the account, then on the account
' in the pattern's PLAcNo. GetTurnOverCharges compares net credit turnover in monthlytransactions
' with the summed limit times NoofTimesTO. When turnover falls short, it charges a rate on the
' debit products that bCCODIntCal builds for the period. GenerateCommitmentCharges has dChargeCalc
' compute the amount and either posts it for one account or, in projection mode, only computes it
' across an account range. In a separate slab path, fFindSlabOnAmtNew picks the matching slab row
' and FChGForAmountBalance turns that row's flat, block, per-unit, percentage, fixed, minimum and
' maximum columns into a charge, optionally recording the breakdown in rsFinalOutPut.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports System.Windows.Forms

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

#Region "AutoTextLibrary"

#Region "Variable Declaration"



#End Region

#Region "GetTurnOverCharges"

    ''' <summary>
    ''' Returns the charge, or 0 when the account cannot be loaded, no pattern exists, turnover
    ''' reaches the threshold, the charge rounds to 0, or an error occurs. Errors are logged by
    ''' LANVOVEXError and not rethrown, so exceptions rethrown by ApplyChargesForTurnover also end
    ''' here.
    ''' </summary>
    Public Function GetTurnOverCharges(pAcno As Double, pStDate As Date, pEndDate As Date, pblTerminalID As Integer) As Decimal
        Dim rsCharges As DataTable
        Dim rsSlab As DataTable
        Dim RsFixed As DataTable
        Dim mFlatChg As Decimal
        Dim dbT As DataCommon
        Dim dbA As bAccounts
        Dim rsLimitAc As DataTable
        Dim rsPHSlab As DataTable
        Dim TOverChg As Decimal
        Dim MAverageBal As Decimal
        Dim mAverageBalD As Decimal
        Dim pOpBal As Decimal
        Dim ODChg As Decimal
        Dim ODVat As Decimal
        Dim Daydiff As Integer
        Dim BookFor As Integer
        Dim pDaysCount As Integer
        Dim pPlAcNo As Double
        Dim pChargesPer As Decimal
        Dim pExpDr As Object
        Dim ODStrtDate As Date
        Dim ODEndDate As Date
        Dim rsTurnOverDetl As DataTable
        Dim rsTurnOverCr As DataTable
        Dim rsTurnOverDr As DataTable
        Dim rsLimit As DataTable
        Dim mTOnCrAmt As Decimal
        Dim mTONDrAmt As Decimal
        Dim mMinChg As Decimal
        Dim NoOfLimitMultiple As Integer
        Dim rsCurrOnOD As DataTable
        Dim mCardLimit As Decimal
        Dim mLimitAC As Decimal
        Dim pTempTableForAdvInt As String
        Dim RS As DataTable
        Dim dbIntCalc As bCCODIntCal

        Try
            '----------------------------------Start Turn Over Over Charges ----------------

            pTempTableForAdvInt = "tmpTurnover" & pblTerminalID
            dbT = New DataCommon
            dbA = New bAccounts

            ' An account that GetRecord cannot load leaves through Exit Try, which returns the
            ' Decimal default of 0.
            If dbA.GetRecord(pAcno, Nothing, 0, 0, True, True) Then
                pOpBal = dbA.OpeningBalance
            Else
                Exit Try
            End If

            ' Only the first pattern row is used. NoofTimesTO is the multiple of the limit that
            ' credit turnover must reach to avoid the charge, and chargesPer is the rate applied
            ' to the debit products.
            rsCharges = dbT.OpenDataTable("select * from OtherChgPattern where chargestype = 1 and actype = " & CInt(dbA.AcType), rsCharges, "", True)
            If rsCharges.Rows.Count > 0 Then
                NoOfLimitMultiple = Val(rsCharges.Rows(0)("NoofTimesTO") & "")
                pPlAcNo = Val(rsCharges.Rows(0)("PLAcNo") & "")
                pChargesPer = Val(rsCharges.Rows(0)("chargesPer") & "")

            Else
                ' Return Nothing from a Decimal function yields 0.
                Return Nothing
            End If

            ' The temp table name carries the terminal ID, and any existing table of that name is
            ' dropped before the calculation.
            dbT.DropTableExist(pTempTableForAdvInt, True)
            rsCharges = Nothing
            ' Net credit turnover is posted entries (status 0, type below 26, crdr below 4) minus
            ' entries with type 25 and crdr 5 in the same date range. For example, 500000 less
            ' 20000 gives 480000.
            rsTurnOverCr = dbT.OpenDataTable("select (a.Credit - b.debit) as CrTurnOver  from (select isnull(sum(Amount),0) credit from  monthlytransactions where trndate between '" & pStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' and status = 0 and type < 26 and crdr < 4 and acno = " & pAcno & " ) a, (select isnull(sum(Amount),0) Debit from  monthlytransactions where trndate between '" & pStDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "' and status = 0 and type = 25 and crdr = 5 and acno = " & pAcno & " ) b", rsTurnOverCr, "", True)
            If rsTurnOverCr.Rows.Count > 0 Then
                mTOnCrAmt = rsTurnOverCr.Rows(0).Item(0)
            Else
                mTOnCrAmt = 0
            End If
            rsTurnOverCr = Nothing
            rsTurnOverCr = New DataTable
            ' Limit amounts are summed over limits not in status 9, with todatint 0 or null, that
            ' took effect on or before the start date.
            rsTurnOverCr = dbT.OpenDataTable("select sum(Amount) as LimitAmt from limitaccount where acno  = " & pAcno & "  and status <> 9 and isnull(todatint,0) = 0 and effectivedate <='" & pStDate.ToString(SQLDATEFORMAT(False)) & "'", rsTurnOverCr, "", True)
            If rsTurnOverCr.Rows.Count > 0 Then
                mLimitAC = rsTurnOverCr.Rows(0).Item(0)
            Else
                mLimitAC = 0
            End If
            rsTurnOverCr = Nothing
            ' With a limit of 200000 and NoofTimesTO 3, the threshold is 600000, so turnover of
            ' 480000 is charged, while 600000 or more skips to the end and returns 0.
            If mTOnCrAmt < (mLimitAC * NoOfLimitMultiple) Then
                If dbIntCalc Is Nothing Then
                    dbIntCalc = New bCCODIntCal
                End If
                RS = New DataTable
                ' The calculator is set to a single-account range (start and end number both
                ' pAcno) with the user dates, ChkDebit on and ChkCredit off, before fFindLoanInt
                ' runs on the row prepared by sSetdataRowForAdvInt.
                With dbIntCalc
                    .EndDate = pEndDate
                    .EndNo = pAcno
                    .UserEndDate = pEndDate
                    .UserEndNo = pAcno
                    .UserStartDate = pStDate
                    .UserStartNo = pAcno
                    .PartyEffect = False
                    .ChkCredit = False
                    .ChkDebit = True
                    dbIntCalc.UserStartDate = pStDate
                    dbIntCalc.UserEndDate = pEndDate
                    dbIntCalc.CalcForUserDate = True
                    Dim drLoan As DataRow
                    drLoan = .sSetdataRowForAdvInt(FetchWorkingDate(0), gBranchCode(pAcno), gBranchCode(pAcno), GetDoubleValue(pAcno), GetDoubleValue(pAcno), Me(pAcno), Me(pAcno), False, False, 2)
                    .drLoan = drLoan
                    dbIntCalc.fFindLoanInt(pAcno, False)
                End With

                ' Debit products are summed from the calculator's result table. An empty table
                ' gives DBNull and so 0, and CLng rounds the sum to a whole number.
                RS = dbIntCalc.TempIntCalcDataTable
                Dim objMaxValue As Object
                objMaxValue = RS.Compute("SUM(DrProduct)", Nothing)
                If IsDBNull(objMaxValue) Then
                    mAverageBalD = 0
                Else
                    mAverageBalD = CLng(objMaxValue)
                End If

                ' For example, products of 3650000 at chargesPer 2 give 3650000 × 2 / 36500 = 200.
                TOverChg = Math.Abs(Math.Round((mAverageBalD * pChargesPer) / 36500, 0))
                If TOverChg > 0 Then
                    ' Both branches return TOverChg, so the result is the calculated charge, not
                    ' the posting outcome.
                    If ApplyChargesForTurnover(gBranchCode(pAcno), pAcno, TOverChg, pPlAcNo) Then
                        Return TOverChg
                    Else
                        Return TOverChg
                    End If
                End If

            End If


            '----------------------End Turn Over Charges ----------------------

        Catch ex As Exception
            LANVOVEXError(ex, NameOf(GetTurnOverCharges), "frmTurnOvercharges")
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Posts a charge in two sSaveDailyTrn calls: code 6 on pAcNo, then code 3 on pPLAcNo only if
    ''' the first succeeds. A charge of zero or less posts nothing and returns True.
    ''' </summary>
    Private Function ApplyChargesForTurnover(pBranchCode As Integer, pAcNo As Double, pCharges As Decimal, pPLAcNo As Double, Optional isForCommitment As Boolean = False) As Boolean
        Dim STQCG As Boolean
        Dim mVno As String = ""
        Dim mSNo As Integer = 0
        Dim mYear As Integer = 0
        Dim mPosted As Long = 0
        Dim tGLDesc As String
        Dim pExpenditure As Boolean
        Dim stOFPART1 As Decimal = 0
        Dim pOfficeHead As Integer

        Try
            pExpenditure = False
            ' The office head is the first four characters of the account number, converted to
            ' Integer; account 10230001234 gives 1023.
            pOfficeHead = Left(pAcNo, 4)
            STQCG = False
            If pCharges > 0 Then
                stOFPART1 = pCharges
                If isForCommitment Then
                    ' Left with 100 caps the description length; these literals are shorter and
                    ' pass unchanged.
                    tGLDesc = Left("Commitment Charges ", 100)
                Else
                    tGLDesc = Left("Turnover Charges ", 100)
                End If

                mPosted = 0
                ' The customer-account leg is saved first, and the same mSNo and mYear variables
                ' are passed to both calls.
                If sSaveDailyTrn(pCharges, 6, tGLDesc, pAcNo, 15, pOfficeHead, pExpenditure, mSNo, mYear, mPosted, "", 0) Then
                    If isForCommitment Then
                        tGLDesc = "Commitment Charges Dr. To A/c " & pAcNo
                    Else
                        tGLDesc = "Turnover Charges Dr. To A/c " & pAcNo
                    End If

                    ' The result of the income leg is returned, so True means both legs were
                    ' saved.
                    ApplyChargesForTurnover = sSaveDailyTrn(pCharges, 3, tGLDesc, pPLAcNo, 15, pOfficeHead, pExpenditure, mSNo, mYear, 0, "", 0)

                Else
                    ' If the first leg fails, the second leg is never attempted and False is
                    ' returned.
                    ApplyChargesForTurnover = False
                    Exit Try
                End If
            Else
                ApplyChargesForTurnover = True
            End If
        Catch ex As Exception
            ' Errors here are logged and rethrown, unlike in GetTurnOverCharges, which only logs
            ' them.
            Throw LANVOVEXError(ex, NameOf(ApplyChargesForTurnover), gModuleName)
        Finally
        End Try
    End Function

#End Region

#Region "Generate Commitment Charges"

    ''' <summary>
    ''' Returns the commitment charge for one account or, in projection mode, the amount for the
    ''' last account in the range (0 if none matched). Returns 0 when the account cannot be loaded
    ''' or has no pattern; errors are rethrown.
    ''' </summary>
    Public Function GenerateCommitmentCharges(mAcno As Double, FromDate As Date, ToDate As Date, mPeriod As Integer, Optional mIsForProjection As Boolean = False, Optional mToACNo As Double = 0) As Decimal
        Dim rsCharges As DataTable, mRsLimit As DataTable
        Dim dbA As bAccounts
        Dim CLimit As Decimal
        Dim ChgAcNo As Double
        Dim NoOfLimitMultiple As Integer
        Dim mOpBal As Decimal
        Dim mAmount As Decimal
        Dim dbC As dChargeCalc
        Dim mMinDPForCalc As Short
        Dim mRsValue As DataRow
        Dim dbT As DataCommon
        Try
            dbA = New bAccounts

            If dbA.GetRecord(mAcno, Nothing, 0, 0, True, True) Then
                mOpBal = dbA.OpeningBalance

            Else

                Exit Try
            End If
            dbT = New DataCommon

            rsCharges = dbT.OpenDataTable("select * from OtherChgPattern where chargestype = 1 and actype = " & CInt(dbA.AcType), rsCharges, "", True)

            ' Rows with status 1 are deleted from CommitmentChg on every call, before the pattern
            ' is checked and in both modes.
            mRsLimit = dbT.OpenDataTable("Delete From CommitmentChg where status = 1", mRsLimit, "", True)

            If rsCharges.Rows.Count > 0 Then
                NoOfLimitMultiple = Val(rsCharges.Rows(0)("NoofTimesTO") & "")
                ChgAcNo = Val(rsCharges.Rows(0)("PLAcNo") & "")
                ' A LimitDP of 1 is passed to the calculator as True; any other value, including a
                ' missing one, gives False.
                mMinDPForCalc = Val(rsCharges.Rows(0)("LimitDP") & "")

                dbC = New dChargeCalc
                If mIsForProjection Then
                    mRsLimit = Nothing
                    ' Projection covers accounts from mAcno to mToACNo with basetype 4 and a first
                    ' limit not in status 9 whose next review date is on or before ToDate.
                    mRsLimit = dbT.OpenDataTable("select a.Acno,ReviewDate,nextreviewdate from accounts a,limitaccount l where a.status <> 9 and a.acno between " & mAcno & " and " & mToACNo & " and a.acno =l.acno and a.basetype = 4 and l.status <> 9 and l.limitnumber = 1 and ReviewDate is not null and nextreviewdate is not null and nextreviewdate <='" & ToDate.ToString("dd-MMM-yyyy") & "'", mRsLimit, "", True)
                    For Each dR As DataRow In mRsLimit.Rows
                        ' Each account is measured from ReviewDate to nextreviewdate. mAmount is
                        ' overwritten on every pass, and this loop calls no posting method.
                        mAmount = dbC.GetCommitmentChargesBRISAREL(dR("Acno"), dR("ReviewDate"), dR("nextreviewdate"), NoOfLimitMultiple, 0, False, mPeriod, IIf(mMinDPForCalc = 1, True, False), True, ApplyDate)
                    Next

                Else
                    ' Outside projection, the single account is measured from FromDate to ToDate
                    ' with the projection flag False.
                    mAmount = dbC.GetCommitmentChargesBRISAREL(mAcno, FromDate, ToDate, NoOfLimitMultiple, 0, False, mPeriod, IIf(mMinDPForCalc = 1, True, False), False, ApplyDate)

                    If mAmount > 0 Then
                        If ApplyChargesForTurnover(gBranchCode(mAcno), mAcno, mAmount, ChgAcNo, True) = True Then
                            GenerateCommitmentCharges = mAmount

                        End If
                    End If
                End If

                ' This assignment runs whatever the posting result, so the calculated amount is
                ' returned even when ApplyChargesForTurnover returns False.
                GenerateCommitmentCharges = mAmount

            Else
                Return Nothing
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, NameOf(GenerateCommitmentCharges), gModuleName)
        Finally

        End Try
    End Function


#End Region

    ''' <summary>
    ''' Returns the 1-based position of the first row, in table order, whose EffTo is on or after
    ''' pEffTo and whose SlabFrom to SlabTo range holds pAmt, or -1 if none matches; callers
    ''' subtract 1 to index Rows. An amount of 0 matches any row whose SlabTo is 0 or more, whatever
    ''' its SlabFrom. With slabs 0–1000 and 1001–5000, 2500 returns 2.
    ''' </summary>
    Private Function fFindSlabOnAmtNew(pAmt As Decimal, pEffTo As Object, RsSlab As DataTable, Optional IsForFlatCharge As Boolean = True) As Short
        Dim mSlabno As Short = 1
        Dim mSlabFound As Boolean = False
        Try
            For Each dR As DataRow In RsSlab.Rows

                If CDate(dR("EffTo")) >= CDate(pEffTo) AndAlso CDec(dR("SlabTo")) >= pAmt And (CDec(dR("SlabFrom")) <= pAmt Or pAmt = 0) Then
                    mSlabFound = True
                    fFindSlabOnAmtNew = mSlabno
                    Exit For

                End If
                ' The counter advances for every rejected row, including one rejected only on
                ' date, so it stays equal to the row's position.
                mSlabno += 1
            Next
            If mSlabFound = False Then
                fFindSlabOnAmtNew = -1
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "fFindSlabOnAmt", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the charge for pAmt from the slab in force at pEndDt, or 0 when no slab matches.
    ''' </summary>
    Private Function FChGForAmountBalance(pAcNo As Double, pAmt As Decimal, pRsSlab As DataTable, pStartDt As Object, pEndDt As Object, pBaseType As Short,
                                          Optional pChgBaseType As Object = Nothing, Optional pIsForChgcalc As Boolean = False) As Decimal

        Dim pMod As Double
        Dim mPlusDays As Integer
        Dim pDaysCount As Double
        Dim pSlabNo As Short
        Dim pBlock As Integer
        Dim pFixedAdded As Decimal ' Fixed amount included in the charge

        Try
            pMod = pAmt
            pSlabNo = fFindSlabOnAmtNew(pAmt, pEndDt, pRsSlab, True)

            If pSlabNo <> -1 Then
                ' A positive Flat is the whole charge; Free, block, per-unit, percentage, Fixed,
                ' Minimum and Maximum are then ignored.
                If Not IsDBNull(pRsSlab.Rows(pSlabNo - 1)("Flat")) AndAlso pRsSlab.Rows(pSlabNo - 1)("Flat") > 0 Then
                    FChGForAmountBalance = pRsSlab.Rows(pSlabNo - 1)("Flat")

                Else
                    ' Units are whole blocks, rounded up, when BlockNo is positive, otherwise the
                    ' amount itself, less Free. For example, 25000 with BlockNo 10000 gives 3
                    ' blocks, and Free 1 leaves 2 units.
                    If pRsSlab.Rows(pSlabNo - 1)("BlockNo") > 0 Then
                        pDaysCount = Math.Ceiling(pMod / pRsSlab.Rows(pSlabNo - 1)("BlockNo"))
                        pDaysCount = pDaysCount - IIf(IsDBNull(pRsSlab.Rows(pSlabNo - 1)("Free")), 0, pRsSlab.Rows(pSlabNo - 1)("Free"))
                    Else
                        pDaysCount = pMod
                        pDaysCount = pDaysCount - IIf(IsDBNull(pRsSlab.Rows(pSlabNo - 1)("Free")), 0, pRsSlab.Rows(pSlabNo - 1)("Free"))
                    End If

                    ' The per-unit result falls back to Minimum when no units remain. It stands
                    ' only if the step below does not replace it.
                    If pRsSlab.Rows(pSlabNo - 1)("PerUnitCharge") > 0 Then
                        If pDaysCount > 0 Then
                            FChGForAmountBalance = pDaysCount * IIf(IsDBNull(pRsSlab.Rows(pSlabNo - 1)("PerUnitCharge")), 0, pRsSlab.Rows(pSlabNo - 1)("PerUnitCharge"))

                        Else
                            FChGForAmountBalance = pRsSlab.Rows(pSlabNo - 1)("Minimum")
                        End If
                    End If

                    ' With units left, a positive Percentage replaces the result with units ×
                    ' Percentage / 100; otherwise a positive BlockNo replaces it with units ×
                    ' BlockCharge, so 2 units at 50 give 100.
                    If pDaysCount > 0 Then
                        If IsDBNull(pRsSlab.Rows(pSlabNo - 1)("Percentage")) OrElse pRsSlab.Rows(pSlabNo - 1)("Percentage") <= 0 Then
                            If pRsSlab.Rows(pSlabNo - 1)("BlockNo") > 0 Then
                                FChGForAmountBalance = pDaysCount * IIf(IsDBNull(pRsSlab.Rows(pSlabNo - 1)("BlockCharge")), 0, pRsSlab.Rows(pSlabNo - 1)("BlockCharge"))
                            End If
                        Else
                            FChGForAmountBalance = (pDaysCount * pRsSlab.Rows(pSlabNo - 1)("Percentage")) / 100
                        End If

                    End If

                    ' Fixed is added before the bounds, so Minimum and Maximum apply to the total.
                    ' Here 100 plus Fixed 20 is 120, which Minimum 150 raises to 150. A bound of 0
                    ' or less is not applied.
                    FChGForAmountBalance = FChGForAmountBalance + pRsSlab.Rows(pSlabNo - 1)("Fixed")
                    pFixedAdded = pRsSlab.Rows(pSlabNo - 1)("Fixed")
                    If FChGForAmountBalance < pRsSlab.Rows(pSlabNo - 1)("Minimum") Then
                        If pRsSlab.Rows(pSlabNo - 1)("Minimum") > 0 Then
                            FChGForAmountBalance = pRsSlab.Rows(pSlabNo - 1)("Minimum")
                        End If
                    ElseIf FChGForAmountBalance > pRsSlab.Rows(pSlabNo - 1)("Maximum") Then
                        If pRsSlab.Rows(pSlabNo - 1)("Maximum") > 0 Then
                            FChGForAmountBalance = pRsSlab.Rows(pSlabNo - 1)("Maximum")
                        End If
                    End If

                End If
            End If


            ' When IsCalForPeriodical is 1, PrintList is called and the last row of rsFinalOutPut
            ' is then filled from the matched slab.
            If IsCalForPeriodical = 1 Then
                If pSlabNo = -1 Then
                    PrintList(pAcNo, mvarAcName, mvarOpDt, pMod, pAmt, 0, 0, FChGForAmountBalance, 0, 0, 0, 0)
                Else
                    PrintList(pAcNo, mvarAcName, mvarOpDt, pMod, pAmt, pRsSlab.Rows(pSlabNo - 1)("Fixed"), pRsSlab.Rows(pSlabNo - 1)("Flat"), FChGForAmountBalance, pRsSlab.Rows(pSlabNo - 1)("PatternNo"), pRsSlab.Rows(pSlabNo - 1)("SubPatternNo"), pRsSlab.Rows(pSlabNo - 1)("Minimum"), pRsSlab.Rows(pSlabNo - 1)("Maximum"))
                End If
                pBlock = rsFinalOutPut.Rows.Count - 1
                With rsFinalOutPut
                    ' The slab columns are copied from the matched slab. CalculatedCharges
                    ' subtracts any Fixed value added to the charge.
                    If pSlabNo <> -1 Then
                        .Rows(pBlock)("EffFrom") = pRsSlab.Rows(pSlabNo - 1)("EffFrom")
                        .Rows(pBlock)("EffTo") = pRsSlab.Rows(pSlabNo - 1)("EffTo")
                        .Rows(pBlock)("SlabFrom") = pRsSlab.Rows(pSlabNo - 1)("SlabFrom")
                        .Rows(pBlock)("SlabTo") = pRsSlab.Rows(pSlabNo - 1)("SlabTo")
                        .Rows(pBlock)("FlatCharge") = pRsSlab.Rows(pSlabNo - 1)("Flat")
                        .Rows(pBlock)("Fixed") = pRsSlab.Rows(pSlabNo - 1)("Fixed")
                        ' In the example above, CalculatedCharges records 150 − 20 = 130, while
                        ' FinalApplChg keeps 150.
                        .Rows(pBlock)("CalculatedCharges") = FChGForAmountBalance - pFixedAdded
                        .Rows(pBlock)("MinCharges") = pRsSlab.Rows(pSlabNo - 1)("Minimum")
                        .Rows(pBlock)("MaxCharges") = pRsSlab.Rows(pSlabNo - 1)("Maximum")
                    Else
                        ' With no slab, both columns receive the unchanged charge of 0.
                        .Rows(pBlock)("CalculatedCharges") = FChGForAmountBalance
                    End If
                    .Rows(pBlock)("FinalApplChg") = FChGForAmountBalance
                End With

            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FChGForAverageBalance", gModuleName)
        Finally
        End Try
    End Function

#End Region

End Class
