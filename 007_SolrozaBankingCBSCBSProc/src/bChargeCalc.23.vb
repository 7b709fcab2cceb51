' Computes account charges from configured patterns and posts them as pairs of transactions.
' Turnover and commitment charges both start from the account master record. They also read the
' charge pattern row (chargestype 1) for the account type, which supplies the turnover multiple,
' the other account number and the rate. A computed charge above zero goes to
' ApplyChargesForTurnover, which saves an entry on the customer account and then one on the
' pattern's account. Slab-based charges pick a row from a slab table with fFindSlabOnAmtNew, build
' the amount in FChGForAmountBalance, and fill the shared report table rsFinalOutPut when
' IsCalForPeriodical is 1.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Imports Solroza.Banking.CBS.CBSEnumerations
Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the computed charge whether or not posting succeeds. It is 0 when the account or its
    ''' pattern row is missing, when turnover reaches the limit multiple, or when an exception
    ''' occurs, because the catch block logs through LANVOVEXError without rethrowing.
    ''' </summary>
    Public Function GetTurnOverCharges(ByVal pAcno As Double, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pblTerminalID As Integer) As Decimal
        Try
            Dim NoofTimesOfCommitChgs As Integer
            Dim rsOtherChg As DataTable
            Dim rsLoan As DataTable
            Dim ChargesOnCommitment As Decimal
            Dim PAYAcno As Double
            Dim LimitAmount As Decimal
            Dim ChargesCalculatedOn As Decimal
            Dim TotalMonthlyLoanDrProduct As Decimal
            Dim rsTrn As DataTable
            Dim VarOpeningBal As Decimal
            Dim PerformanceSecurity As Decimal
            Dim DrProductSum As Object
            Dim MstCls As bAccounts
            Dim mCCODIntCal As bCCODIntCal
            Dim drLoan As DataRow
            Dim TransactionTable As String
            Dim objdatacommon As DataCommon

            ' The name carries the terminal ID, so each terminal gets its own table; it is dropped
            ' below before the queries run.
            TransactionTable = "tmpTurnover" & pblTerminalID
            objdatacommon = New DataCommon

            MstCls = New bAccounts
            With MstCls
                ' GetRecord must succeed before AcType is read for the pattern query; otherwise
                ' the jump to NoRec leaves the return value at 0.
                If .GetRecord(pAcno) = True Then
                    VarOpeningBal = .OpeningBalance
                Else
                    GoTo NoRec
                End If
            End With
            ' Only the first matching pattern row is used; NoofTimesTO, PLAcNo and chargesPer go
            ' through Val, so blank or null columns become 0.
            rsOtherChg = objdatacommon.OpenDataTable("select * from OtherChgPattern where chargestype = 1 and actype = " & MstCls.AcType, rsOtherChg)
            If rsOtherChg.Rows.Count > 0 Then
                NoofTimesOfCommitChgs = Val(rsOtherChg.Rows(0).Item("NoofTimesTO") & "")
                PAYAcno = Val(rsOtherChg.Rows(0).Item("PLAcNo") & "")
                ChargesOnCommitment = CDec(Val(rsOtherChg.Rows(0).Item("chargesPer") & ""))
            Else
                GetTurnOverCharges = 0
                GoTo NoRec
            End If
            objdatacommon.DropTableExist(TransactionTable, True)
            rsLoan = Nothing
            ' Net credit turnover for the period is credits with status 0, type below 26 and crdr
            ' below 4, minus entries of type 25 with crdr 5. Both subqueries use isnull, so an
            ' account with no entries yields 0 rather than null.
            rsLoan = objdatacommon.OpenDataTable("select (a.Credit - b.debit) as CrTurnOver  from (select isnull(sum(Amount),0) credit from  monthlytransactions where trndate between '" & pStDate.ToString(SQLDATEFORMAT) & "' and '" & pEndDate.ToString(SQLDATEFORMAT) & "' and status = 0 and type < 26 and crdr < 4 and acno = " & pAcno & " ) a, (select isnull(sum(Amount),0) Debit from  monthlytransactions where trndate between '" & pStDate.ToString(SQLDATEFORMAT) & "' and '" & pEndDate.ToString(SQLDATEFORMAT) & "' and status = 0 and type = 25 and crdr = 5 and acno = " & pAcno & " ) b", rsLoan)

            If rsLoan.Rows.Count > 0 Then
                TotalMonthlyLoanDrProduct = CDec(rsLoan.Rows(0).Item(0))
            Else
                TotalMonthlyLoanDrProduct = 0
            End If
            rsLoan = Nothing
            rsLoan = New DataTable
            ' The limit is the sum of live limits (status not 9, todatint 0) already effective on
            ' the start date; this aggregate has no isnull.
            rsLoan = objdatacommon.OpenDataTable("select sum(Amount) as LimitAmt from limitaccount where acno  = " & pAcno & "  and status <> 9 and isnull(todatint,0) = 0 and effectivedate <='" & pStDate.ToString(SQLDATEFORMAT) & "'", rsLoan)
            If rsLoan.Rows.Count > 0 Then
                LimitAmount = CDec(rsLoan.Rows(0).Item(0))
            Else
                LimitAmount = 0
            End If
            rsLoan = Nothing


            ' A charge applies only when turnover falls short of the limit times the configured
            ' multiple; e.g. a limit of 500000 with multiple 4 needs turnover of 2000000 to avoid
            ' the charge.
            If TotalMonthlyLoanDrProduct < LimitAmount * NoofTimesOfCommitChgs Then
                If mCCODIntCal Is Nothing Then
                    mCCODIntCal = New bCCODIntCal
                End If
                rsTrn = New DataTable
                ' Sets up the interest engine for the single account pAcno over pStDate..pEndDate,
                ' counting all credits and all debits, before its loan row is built and
                ' fFindLoanInt runs.
                With mCCODIntCal
                    .EndDate = pEndDate
                    .EndNo = pAcno
                    .UserEndDate = pEndDate
                    .UserEndNo = pAcno
                    .UserStartDate = pStDate
                    .UserStartNo = pAcno
                    .PartyEffect = False
                    .ChkCredit = TransactionType.All
                    .ChkDebit = TransactionType.AllDebit
                End With
                mCCODIntCal.UserStartDate = pStDate
                mCCODIntCal.UserEndDate = pEndDate
                mCCODIntCal.CalcForUserDate = True
                With mCCODIntCal
                    drLoan = .sSetdataRowForAdvInt(CDate(FetchWorkingDate(gBranchCode(pAcno))), gBranchCode(pAcno), gBranchCode(pAcno), GetDoubleValue(pAcno), GetDoubleValue(pAcno), gAccountType(pAcno), gAccountType(pAcno), False, False)
                    .drLoan = drLoan
                End With
                mCCODIntCal.fFindLoanInt(pAcno)
                rsTrn = mCCODIntCal.TempIntCalcDataTable
                ' Compute returns DBNull when the table has no rows, which is why the result is
                ' checked before conversion.
                DrProductSum = rsTrn.Compute("SUM(DrProduct)", Nothing)
                If IsDBNull(DrProductSum) Then
                    PerformanceSecurity = 0
                Else
                    PerformanceSecurity = CLng(DrProductSum)
                End If
                ' The charge is turnover times rate over 36500, rounded to whole units and made
                ' positive; e.g. turnover 1000000 at rate 2 gives 2000000 / 36500 = 54.79, rounded
                ' to 55.
                ChargesCalculatedOn = Abs(Math.Round((TotalMonthlyLoanDrProduct * ChargesOnCommitment) / 36500, 0))
                If ChargesCalculatedOn > 0 Then
                    ' Both branches return the same amount, so the caller sees the computed charge
                    ' even if posting fails.
                    If ApplyChargesForTurnover(CInt(gBranchCode(pAcno)), pAcno, CDec(ChargesCalculatedOn), PAYAcno) Then
                        GetTurnOverCharges = ChargesCalculatedOn
                        Exit Function
                    Else
                        GetTurnOverCharges = ChargesCalculatedOn
                        Exit Function
                    End If
                End If
            End If
NoRec:
        Catch ex As Exception
            LANVOVEXError(ex, "GetTurnOverCharges", "frmTurnOvercharges")
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Returns True when there is nothing to post (a charge of 0 or below); otherwise it returns
    ''' the outcome of the two saves.
    ''' </summary>
    Private Function ApplyChargesForTurnover(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pCharges As Decimal, ByVal pPLAcNo As Double, Optional ByVal isForCommitment As Boolean = False) As Boolean
        Try
            Dim mNarr As String
            Dim RecPos As Integer, AccNo As Integer
            Dim ZTRNCT As Integer
            Dim ErrFlag As Boolean
            Dim ZTRNO As Long, mChgAmt As Decimal
            Dim mSMS As String = ""

            ZTRNCT = 0 : RecPos = 0 : ZTRNO = 0

            ' Left turns the account number into text and takes its first four characters, which
            ' both saves receive; e.g. 10250000123 gives 1025.
            AccNo = CInt(Left(pAcNo, 4))
            If pCharges > 0 Then
                mChgAmt = pCharges
                If isForCommitment Then
                    mNarr = CStr(Left("Commitment Charges ", 100))
                Else
                    mNarr = CStr(Left("Turnover Charges ", 100))
                End If
                ZTRNO = 0
                ' The first save posts the charge on the customer account with transaction type
                ' Loan and code 15; the same ZTRNCT, RecPos and ErrFlag variables are passed to
                ' both saves.
                If sSaveDailyTrn(pCharges, TransactionType.Loan, mNarr, pAcNo, 15, AccNo, ErrFlag, ZTRNCT, RecPos, ZTRNO, "") Then
                    If isForCommitment Then
                        mNarr = "Commitment Charges Dr. To A/c " & pAcNo
                    Else
                        mNarr = "Turnover Charges Dr. To A/c " & pAcNo
                    End If

                    ' The result of this second save is returned, so True means both entries
                    ' were saved.
                    ApplyChargesForTurnover = sSaveDailyTrn(pCharges, TransactionNatureEnum.Debit, mNarr, pPLAcNo, 15, AccNo, ErrFlag, ZTRNCT, RecPos, 0, "")
                Else
                    ApplyChargesForTurnover = False
                    ' The function returns False here whether or not ErrFlag is set.
                    If ErrFlag = True Then Exit Function
                End If
            Else
                ApplyChargesForTurnover = True
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyChargesForTurnover", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' In projection mode it processes accounts mAcno..mToACNo and returns the charge of the last
    ''' account read, or 0 if none match. Otherwise it computes the single account's charge over
    ''' FromDate..ToDate, posts it when positive, and returns the amount whether or not posting
    ''' succeeds. It returns 0 when the account or its pattern row is missing.
    ''' </summary>
    Public Function GenerateCommitmentCharges(ByVal mAcno As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mPeriod As Integer, Optional ByVal mIsForProjection As Boolean = False, Optional ByVal mToACNo As Double = 0) As Decimal

        Dim MstCls As bAccounts
        Dim NoofTimesOfCommitChgs As Integer
        Dim rsOtherChg As DataTable
        Dim ChargesOnCommitment As Decimal
        Dim PAYAcno As Double
        Dim CommitmentChargeDataCls As dChargeCalc
        Dim VarOpeningBal As Decimal
        Dim mCommitmentCharge As Decimal
        Dim ApplyCommitChgQtrWise As Short
        Try
            MstCls = New bAccounts
            With MstCls
                If .GetRecord(mAcno) = True Then
                    VarOpeningBal = .OpeningBalance
                Else
                    GoTo NoRec
                End If
            End With

            Dim objdatacommon As DataCommon
            objdatacommon = New DataCommon
            Dim rsCommitChgGen As DataTable

            ' The pattern is chosen by the account type of mAcno, even when a range of accounts is
            ' projected.
            rsOtherChg = objdatacommon.OpenDataTable("select * from OtherChgPattern where chargestype = 1 and actype = " & MstCls.AcType, rsOtherChg)
            ' Rows with status 1 are removed from CommitmentChg on every call, before the pattern
            ' row is checked.
            rsCommitChgGen = objdatacommon.OpenDataTable("Delete From CommitmentChg where status = 1", rsCommitChgGen)
            If rsOtherChg.Rows.Count > 0 Then
                NoofTimesOfCommitChgs = Val(rsOtherChg.Rows(0).Item("NoofTimesTO") & "")
                PAYAcno = Val(rsOtherChg.Rows(0).Item("PLAcNo") & "")
                ' A LimitDP of 1 turns on the quarter-wise flag passed to the calculation.
                ApplyCommitChgQtrWise = Val(rsOtherChg.Rows(0).Item("LimitDP") & "")
                ChargesOnCommitment = CDec(Val(rsOtherChg.Rows(0).Item("chargesPer") & ""))
                CommitmentChargeDataCls = New dChargeCalc
                If mIsForProjection = True Then
                    rsCommitChgGen = Nothing
                    ' Candidates are live accounts of base type 4 whose first limit (limitnumber
                    ' 1) has both review dates set and a next review date on or before ToDate;
                    ' this query formats the date as dd-MMM-yyyy rather than with SQLDATEFORMAT.
                    rsCommitChgGen = objdatacommon.OpenDataTable("select a.Acno,ReviewDate,nextreviewdate from accounts a,limitaccount l where a.status <> 9 and a.acno between " & mAcno & " and " & mToACNo & " and a.acno =l.acno and a.basetype = 4 and l.status <> 9 and l.limitnumber = 1 and ReviewDate is not null and nextreviewdate is not null and nextreviewdate <='" & ToDate.ToString(CStr("dd-MMM-yyyy")) & "'", rsCommitChgGen)


                    For Each dr As DataRow In rsCommitChgGen.Rows
                        ' Each account is calculated from its review date to its next review date;
                        ' mCommitmentCharge is overwritten on every pass, and nothing is posted in
                        ' this branch.
                        mCommitmentCharge = CommitmentChargeDataCls.GetCommitmentChargesBRISAREL(dr("Acno"), CDate(dr("ReviewDate")), CDate(dr("nextreviewdate")), NoofTimesOfCommitChgs, 0, False, mPeriod, IIf(ApplyCommitChgQtrWise = 1, True, False), True, ApplyDate)
                    Next dr
                    GenerateCommitmentCharges = mCommitmentCharge
                    Exit Function
                Else
                    mCommitmentCharge = CommitmentChargeDataCls.GetCommitmentChargesBRISAREL(mAcno, FromDate, ToDate, NoofTimesOfCommitChgs, 0, False, mPeriod, IIf(ApplyCommitChgQtrWise = 1, True, False), False, ApplyDate)

                    If mCommitmentCharge > 0 Then
                        ' Passing isForCommitment as True switches both narrations to commitment
                        ' wording.
                        If ApplyChargesForTurnover(CInt(gBranchCode(mAcno)), mAcno, CDec(mCommitmentCharge), PAYAcno, True) Then
                            GenerateCommitmentCharges = mCommitmentCharge
                            Exit Function
                        End If
                    End If
                End If
                ' Reached when the charge is 0 or less, or when posting returned False.
                GenerateCommitmentCharges = mCommitmentCharge
                Exit Function
            End If
NoRec:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCommitmentCharges", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first slab row whose EffTo is on or after pEffTo and
    ''' whose SlabFrom..SlabTo range contains pAmt, or -1 if no row does. An amount of 0 matches any
    ''' current row with SlabTo of 0 or more, whatever its SlabFrom.
    ''' </summary>
    Private Function fFindSlabOnAmtNew(ByVal pAmt As Decimal, ByVal pEffTo As Object, ByVal RsSlab As DataTable, Optional ByVal IsForFlatCharge As Boolean = True) As Short

        Dim mvarSlab As Short
        Dim FoundSlab As Boolean
        Try
            mvarSlab = 1
            FoundSlab = False
            For Each row As DataRow In RsSlab.Rows
                If CDate(row.Item("EffTo")) >= CDate(pEffTo) Then
                    If CDec(row.Item("SlabTo")) >= pAmt And (CDec(row.Item("SlabFrom")) <= pAmt Or pAmt = 0) Then
                        FoundSlab = True
                        fFindSlabOnAmtNew = mvarSlab
                        Exit For
                    End If
                End If
                ' The counter advances on every row, matched or skipped, so the result is the
                ' row's position in RsSlab; e.g. an expired row followed by a current 0-1000 row
                ' gives 2 for an amount of 500.
                mvarSlab = mvarSlab + 1
            Next row

            If FoundSlab = False Then
                fFindSlabOnAmtNew = -1
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindSlabOnAmt", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Computes the charge for an amount from the slab found for pEndDt. A positive Flat is used as
    ''' it stands; otherwise units are derived from the amount and priced, Fixed is added, and the
    ''' result is held between Minimum and Maximum. With no matching slab the result is 0.
    ''' </summary>
    Private Function FChGForAmountBalance(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, _
                                            ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, _
                                            Optional ByVal pIsForChgcalc As Boolean = False) As Decimal
        Try
            Dim IntChg As Decimal, mNoDays As Double, mAmt As Double
            Dim mvarSlab As Short
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge

            mAmt = pAmt
            mvarSlab = fFindSlabOnAmtNew(pAmt, pEndDt, pRsSlab)
            If mvarSlab <> -1 Then
                ' A positive Flat skips the whole branch below, so Fixed, Minimum and Maximum do
                ' not apply to a flat charge and mFixedAdded stays 0.
                If Not IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("Flat")) AndAlso pRsSlab.Rows(mvarSlab - 1)("Flat") > 0 Then
                    IntChg = CDec(pRsSlab.Rows(mvarSlab - 1).Item("Flat"))
                Else
                    ' Units are whole blocks less the free units; e.g. amount 25000 with BlockNo
                    ' 10000 and Free 1 gives ceiling(2.5) - 1 = 2. Without BlockNo, the units are
                    ' the amount less Free.
                    If pRsSlab.Rows(mvarSlab - 1)("BlockNo") > 0 Then
                        mNoDays = Math.Ceiling(mAmt / pRsSlab.Rows(mvarSlab - 1).Item("BlockNo"))
                        mNoDays = mNoDays - IIf(IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("Free")), 0, pRsSlab.Rows(mvarSlab - 1).Item("Free"))
                    Else
                        mNoDays = mAmt
                        mNoDays = mNoDays - IIf(IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("Free")), 0, pRsSlab.Rows(mvarSlab - 1).Item("Free"))
                    End If
                    ' Per-unit pricing sets a first value, falling back to Minimum when no units
                    ' remain after the free allowance.
                    If pRsSlab.Rows(mvarSlab - 1).Item("PerUnitCharge") > 0 Then
                        If mNoDays > 0 Then
                            IntChg = mNoDays * IIf(IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("PerUnitCharge")), 0, pRsSlab.Rows(mvarSlab - 1).Item("PerUnitCharge"))
                        Else
                            IntChg = pRsSlab.Rows(mvarSlab - 1).Item("Minimum")
                        End If
                    End If


                    ' With positive units, this block overrides per-unit pricing. A positive
                    ' Percentage takes that percent of the units; otherwise a BlockNo above 0 uses
                    ' BlockCharge per unit. E.g. amount 20000, Free 5000, Percentage 0.5 and no
                    ' BlockNo gives 75.
                    If mNoDays > 0 Then
                        If IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("Percentage")) OrElse pRsSlab.Rows(mvarSlab - 1).Item("Percentage") <= 0 Then
                            If pRsSlab.Rows(mvarSlab - 1).Item("BlockNo") > 0 Then
                                IntChg = mNoDays * IIf(IsDBNull(pRsSlab.Rows(mvarSlab - 1).Item("BlockCharge")), 0, pRsSlab.Rows(mvarSlab - 1).Item("BlockCharge"))
                            End If
                        Else
                            IntChg = (mNoDays * pRsSlab.Rows(mvarSlab - 1).Item("Percentage")) / 100
                        End If
                    End If
                    ' Worked example: 2 units at BlockCharge 50 give 100, Fixed 10 makes 110, and
                    ' a Minimum of 150 raises it to 150; a Minimum or Maximum of 0 means no bound.
                    IntChg = IntChg + pRsSlab.Rows(mvarSlab - 1).Item("Fixed")
                    mFixedAdded = pRsSlab.Rows(mvarSlab - 1).Item("Fixed")
                    If IntChg < pRsSlab.Rows(mvarSlab - 1).Item("Minimum") Then
                        If pRsSlab.Rows(mvarSlab - 1)("Minimum") > 0 Then
                            IntChg = pRsSlab.Rows(mvarSlab - 1).Item("Minimum")
                        End If
                    ElseIf (IntChg > pRsSlab.Rows(mvarSlab - 1).Item("Maximum") AndAlso pRsSlab.Rows(mvarSlab - 1)("Maximum") > 0) Then
                        IntChg = pRsSlab.Rows(mvarSlab - 1).Item("Maximum")
                    End If

                End If
            End If
            ' For the report, PrintList is called for the account and the detail columns are then
            ' written to the last row of rsFinalOutPut (index Rows.Count - 1).
            If IsCalForPeriodical = 1 Then
                If mvarSlab = -1 Then
                    ' No slab matched, so the slab columns are reported as zeros and the charge as
                    ' IntChg, which is 0 here.
                    PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(mAmt), pAmt, 0, 0, IntChg, CStr(0), CStr(0), CDec(0), CDec(0))
                Else
                    PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(mAmt), pAmt, CDec(pRsSlab.Rows(mvarSlab - 1)("Fixed")), CDec(pRsSlab.Rows(mvarSlab - 1)("Flat")), IntChg, CStr(pRsSlab.Rows(mvarSlab - 1)("PatternNo")), CStr(pRsSlab.Rows(mvarSlab - 1)("SubPatternNo")), CDec(pRsSlab.Rows(mvarSlab - 1)("Minimum")), CDec(pRsSlab.Rows(mvarSlab - 1)("Maximum")))
                End If
                With rsFinalOutPut
                    Dim mRec As Integer
                    mRec = .Rows.Count - 1
                    ' These detail columns come from the matched slab.
                    If mvarSlab <> -1 Then
                        .Rows(mRec)("EffFrom") = pRsSlab.Rows(mvarSlab - 1).Item("EffFrom")
                        .Rows(mRec)("EffTo") = pRsSlab.Rows(mvarSlab - 1).Item("EffTo")
                        .Rows(mRec)("SlabFrom") = pRsSlab.Rows(mvarSlab - 1).Item("SlabFrom")
                        .Rows(mRec)("SlabTo") = pRsSlab.Rows(mvarSlab - 1).Item("SlabTo")
                        .Rows(mRec)("FlatCharge") = pRsSlab.Rows(mvarSlab - 1).Item("Flat")
                        .Rows(mRec)("Fixed") = pRsSlab.Rows(mvarSlab - 1).Item("Fixed")
                        ' Any Fixed added is excluded here. For example, a final charge of 150 with
                        ' Fixed 10 added shows 140.
                        .Rows(mRec)("CalculatedCharges") = IntChg - mFixedAdded
                        .Rows(mRec)("MinCharges") = pRsSlab.Rows(mvarSlab - 1).Item("Minimum")
                        .Rows(mRec)("MaxCharges") = pRsSlab.Rows(mvarSlab - 1).Item("Maximum")
                    Else
                        .Rows(mRec)("CalculatedCharges") = IntChg
                    End If
                    ' FinalApplChg carries the full charge with any Fixed amount included.
                    .Rows(mRec)("FinalApplChg") = IntChg
                End With
            End If
            FChGForAmountBalance = IntChg
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForAverageBalance", gModuleName)
        End Try
    End Function
End Class
