' Calculates bank charges and the service tax on them, then posts charges as vouchers.
' GetServicetax uses the first tax-pattern slab that is valid for the working date and the charge
' amount. It splits that tax into a main component and add-on components, and returns the total
' along with a voucher string of '^'-separated fields in '|'-separated segments.
' FChGForCashDepositForAmount prices one amount against a slab table and, for periodical runs,
' fills the last row of rsFinalOutPut. ApplyChargesForCommitment builds one row per account in
' rsFinalOutPut, debits each account and credits the collected amount to the profit-and-loss
' account once per branch.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Strings

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports iCBSData
Imports System.Security.Cryptography
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' The result is set in the Finally block, so every exit path returns mTotalTax. That includes
    ''' the early exit at zero percentage and the case where no slab matches, both of which return
    ''' 0. pServiceTaxApplicable is set True on entry whatever the outcome.
    ''' </summary>
    Public Function GetServicetax(ByVal mTaxCode As Short, ByVal mTaxPatcode As Short, ByVal pRetPLAcno As Double,
                                  ByVal pWorkingDate As Object, ByVal pInOutComm_Chg As Decimal, ByRef pOutSTaxVoucherInfo As String,
                                  Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal lockerTrn As Short = 0,
                                  Optional ByVal mForReceivable As Boolean = False, Optional ByVal pSTaxAmt As Decimal = 0) As Decimal

        Dim mSTaxAmt As Decimal
        Dim mTotalTax As Decimal
        Dim mMorePairVoucherInfo As String
        Dim dr As DataRow
        Dim DR1 As DataRow
        Dim mGlAcno As Double
        Dim mTaxPercent As Single
        Dim mLRNo As Double
        Dim mTaxExemPer As Single
        Dim mMainPairVoucherInfo As String
        Dim pOutMTaxVoucherInfo As String

        Dim rs As DataTable
        Dim oSTaxPatterns As dSTaxPatterns

        Try


            mTotalTax = 0
            mSTaxAmt = 0
            pOutSTaxVoucherInfo = ""
            pServiceTaxApplicable = True


            oSTaxPatterns = New dSTaxPatterns
            rs = oSTaxPatterns.GetListByTaxCode_PatternCode(mTaxCode, mTaxPatcode)

            If rs.Rows.Count <> 0 Then

                For Each dr In rs.Rows

                    ' Rows with a null ValidTo are skipped. The first remaining row whose ValidTo
                    ' is on or after the working date, and whose FromRS..ToRS range holds the
                    ' charge, is used; the function exits after it, so later rows are never
                    ' considered.
                    If Not IsDBNull(dr("ValidTo")) Then


                        If CDate(dr("ValidTo")) >= CDate(pWorkingDate) Then
                            If CDec(dr("ToRS")) >= pInOutComm_Chg And CDec(dr("FromRS")) <= pInOutComm_Chg Then

                                Dim mFlat As Decimal
                                Dim mPercentage As Single
                                Dim mRound As Decimal
                                Dim mExemption As Single

                                mFlat = IIf(IsDBNull(dr("Flat")), 0, dr("Flat"))
                                mPercentage = IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage"))
                                mRound = IIf(IsDBNull(dr("Round")), 0, dr("Round"))
                                mExemption = IIf(IsDBNull(dr("Exemption")), 0, dr("Exemption"))

                                ' A positive Flat takes priority over Percentage. With no flat
                                ' amount and a zero percentage, the tax is 0 and no voucher string
                                ' is built.
                                If mFlat > 0 Then
                                    mSTaxAmt = mFlat
                                Else
                                    If mPercentage = 0 Then
                                        mSTaxAmt = 0
                                        mTotalTax = 0
                                        Exit Function
                                    Else
                                        ' Example: a charge of 1000 at Percentage 18 gives 180,
                                        ' and an Exemption of 50 then halves it to 90.
                                        mSTaxAmt = pInOutComm_Chg * mPercentage / 100
                                    End If
                                End If

                                'Exemption Calculation
                                If mExemption > 0 Then mSTaxAmt = mSTaxAmt - (mSTaxAmt * mExemption / 100)
                                ' For locker transactions when getBankNature returns 10, a
                                ' positive pSTaxAmt from the caller replaces the computed amount,
                                ' after the exemption has been applied.
                                If lockerTrn = 1 AndAlso getBankNature() = 10 Then
                                    If pSTaxAmt > 0 Then mSTaxAmt = pSTaxAmt
                                End If
                                Dim BS As New bsTaxMaster
                                ' The GL account comes from the tax master: RecGlAcNo when
                                ' mForReceivable is set, otherwise GlAcNo. If no record is found,
                                ' mGlAcno stays 0.
                                If BS.GetRecord(mTaxCode) Then
                                    If mForReceivable = True Then
                                        mGlAcno = BS.RecGlAcNo
                                    Else
                                        mGlAcno = BS.GlAcNo
                                    End If

                                End If
                                BS = Nothing
                                ' Except for locker transactions at bank nature 10 or 11, the
                                ' local charge amount is reduced by the tax here, and later by
                                ' each add-on, with a floor of 0.
                                If Not (lockerTrn = 1 AndAlso (getBankNature() = 10 OrElse getBankNature() = 11)) Then
                                    pInOutComm_Chg = pInOutComm_Chg - mSTaxAmt
                                End If
                                ' Rounding happens before the add-on split, so each add-on share
                                ' is computed from the rounded amount.
                                If mRound > 0 Then
                                    mSTaxAmt = AmountRoundOff((mSTaxAmt), mRound, False)
                                End If

                                ' The leading segment holds zeros, the '¥' marker in its fourth
                                ' field and the return PL account, in the same six-field layout as
                                ' the other segments.
                                mMorePairVoucherInfo = 0 & "^" & 0 & "^" & 0 & "^" & "¥" & "^" & 0 & "^" & pRetPLAcno

                                'Service Tax for more then one pattern
                                Dim oSTaxAddOns As dSTaxAddOns
                                Dim rs1 As DataTable
                                oSTaxAddOns = New dSTaxAddOns
                                rs1 = oSTaxAddOns.GetListByTax_PatternCode(mTaxCode, mTaxPatcode)
                                If rs1.Rows.Count <> 0 Then

                                    For Each DR1 In rs1.Rows

                                        Dim mTax As Decimal = 0

                                        mTaxPercent = IIf(IsDBNull(DR1("Rate")), 0, DR1("Rate"))
                                        mTaxExemPer = IIf(IsDBNull(DR1("Exemption")), 0, DR1("Exemption"))

                                        ' Each add-on is a share of the main tax in proportion to
                                        ' its Rate against the pattern Percentage: with 180 tax at
                                        ' 18 percent, a Rate of 9 gives round(180*9/18, 2) = 90.
                                        ' Add-ons are skipped when the pattern used a flat amount
                                        ' with zero percentage.
                                        If mTaxPercent > 0 And mPercentage > 0 Then

                                            'Service Tax Calculation And Deduct Data

                                            mTotalTax = mTotalTax + Math.Round((mSTaxAmt * mTaxPercent / mPercentage), 2)
                                            mTax = Math.Round((mSTaxAmt * mTaxPercent / mPercentage), 2)

                                            If Not (lockerTrn = 1 AndAlso getBankNature() = 11) Then
                                                pInOutComm_Chg = pInOutComm_Chg - mTax
                                            End If
                                            If pInOutComm_Chg < 0 Then
                                                pInOutComm_Chg = 0
                                            End If

                                        End If
                                        'Service Tax Calculation with Exemption %
                                        If mTaxExemPer > 0 And mTaxPercent > 0 And mPercentage > 0 Then
                                            ' The add-on exemption is taken off both the add-on
                                            ' and the running total, without rounding: an
                                            ' exemption of 50 on the 90 above leaves 45.
                                            mTotalTax = mTotalTax - (mSTaxAmt * mTaxPercent / mPercentage) * (mTaxExemPer / 100)
                                            mTax = mTax - (mSTaxAmt * mTaxPercent / mPercentage) * (mTaxExemPer / 100)
                                        End If

                                        ' Only positive add-ons get a voucher segment. Each
                                        ' segment ends with '|' and uses the add-on's own GL
                                        ' account, or 0 when that is null.
                                        If mTax > 0 Then
                                            If mForReceivable = True Then
                                                mLRNo = IIf(IsDBNull(DR1("RecGlAcNo")), 0, DR1("RecGlAcNo"))
                                            Else
                                                mLRNo = IIf(IsDBNull(DR1("GlAcNo")), 0, DR1("GlAcNo"))
                                            End If

                                            mMainPairVoucherInfo = mMainPairVoucherInfo & DR1("TaxAddONItemCode") & "^" & mTaxPatcode & "^" & 0 & "^" _
                                                                    & mTax & "^" & mLRNo & "^" & pRetPLAcno & "|"

                                        End If


                                    Next

                                End If
                                ' The main component is whatever remains after the add-ons, so
                                ' exempted add-on amounts fall back into it: 180 less 45 leaves
                                ' 135.
                                mSTaxAmt = mSTaxAmt - mTotalTax

                                pOutMTaxVoucherInfo = mTaxCode & "^" & mTaxPatcode & "^" & 0 & "^" & System.Math.Round((mSTaxAmt), 2) & "^" _
                                                    & mGlAcno & "^" & pRetPLAcno

                                'adding tax component to ST amount
                                mTotalTax = mSTaxAmt + mTotalTax

                                ' Main plus add-ons restores the full tax (135 + 45 = 180), which
                                ' is rounded again with the pattern's Round value and returned.
                                If mRound > 0 Then
                                    mTotalTax = AmountRoundOff(mTotalTax, mRound, False)
                                End If
                                ' The final layout is leading segment | main segment | add-on
                                ' segments, and each segment's fields are code ^ pattern ^ 0 ^
                                ' amount ^ GL account ^ return PL account.
                                pOutSTaxVoucherInfo = mMorePairVoucherInfo & "|" & pOutMTaxVoucherInfo & "|" & mMainPairVoucherInfo
                                Exit Function
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServicetax", gModuleName)
        Finally
            GetServicetax = mTotalTax
            rs = Nothing
            oSTaxPatterns = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts the account number and dates for dChargeCalc and passes along the class-level
    ''' mStrTmptable; mAllDebit is forwarded unchanged.
    ''' </summary>
    Private Function FindTotalCashWithdrawals(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object,
                                              Optional ByVal mAllDebit As Boolean = False) As Decimal
        Dim d1 As dChargeCalc
        Try
            d1 = New dChargeCalc
            FindTotalCashWithdrawals = d1.FindTotalCashWithdrawals(CDec(pAcNo), CDate(pStDt), CDate(pEndDt), mStrTmptable, mAllDebit)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindTotalCashWithdrawals", gModuleName)
        Finally
            d1 = Nothing
        End Try
    End Function

    Private Function FChGForCashDepositForAmount(ByVal pAcNo As Double, ByVal pAmt As Decimal,
                                                 ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object,
                                                 ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing) As Decimal

        Dim d1 As dChargeCalc
        Dim dr As DataRow
        Try

            d1 = New dChargeCalc

            Dim mTAmt As Double
            Dim mNoOfTrn As Double
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge
            Dim spos As Short

            ' fFindSlabOnAmt returns a 1-based slab position or -1. With -1, the result stays 0
            ' and nothing is written to the output.
            spos = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)

            If spos <> -1 Then

                ' The position is 1-based, hence the -1 on the row index.
                dr = pRsSlab.Rows(spos - 1)

                If Not IsDBNull(dr("Flat")) AndAlso dr("Flat") > 0 Then
                    FChGForCashDepositForAmount = dr("Flat")

                Else

                    ' With BlockNo set, the base is the number of blocks (amount / BlockNo) less
                    ' the free blocks; otherwise it is the amount less a free amount.
                    If dr("BlockNo") > 0 Then
                        mTAmt = pAmt / dr("BlockNo")
                        mTAmt = mTAmt - IIf(IsDBNull(dr("Free")), 0, dr("Free"))
                    Else
                        mTAmt = pAmt

                        mTAmt = mTAmt - IIf(IsDBNull(dr("Free")), 0, dr("Free"))

                    End If


                    'Per Unit Charge
                    If dr("PerUnitCharge") > 0 Then
                        ' The per-unit charge is amount × PerUnitCharge. It stays in place unless
                        ' the block or percentage branch below assigns a new result, and Fixed is
                        ' added to it only when the base is positive.
                        FChGForCashDepositForAmount = (pAmt * IIf(IsDBNull(dr("PerUnitCharge")), 0, dr("PerUnitCharge")))

                    End If

                    ' Example: amount 50000, BlockNo 1000 and Free 10 give 40 blocks. BlockCharge
                    ' 5 makes 200, Fixed 20 makes 220, and a Minimum of 250 lifts the charge to
                    ' 250.
                    If mTAmt > 0 Then

                        If IsDBNull(dr("Percentage")) OrElse dr("Percentage") <= 0 Then

                            If dr("BlockNo") > 0 Then
                                FChGForCashDepositForAmount = mTAmt * IIf(IsDBNull(dr("BlockCharge")), 0, dr("BlockCharge"))

                            End If

                        Else
                            FChGForCashDepositForAmount = (mTAmt * dr("Percentage")) / 100

                        End If

                        FChGForCashDepositForAmount = FChGForCashDepositForAmount + dr("Fixed")
                        mFixedAdded = dr("Fixed")

                        ' The limits are checked after Fixed is added, so Fixed counts toward
                        ' them, and a zero Minimum or Maximum means no limit on that side.
                        If FChGForCashDepositForAmount < dr("Minimum") Then

                            If dr("Minimum") > 0 Then

                                FChGForCashDepositForAmount = dr("Minimum")

                            End If

                        ElseIf FChGForCashDepositForAmount > dr("Maximum") Then

                            If dr("Maximum") > 0 Then

                                FChGForCashDepositForAmount = dr("Maximum")

                            End If

                        End If

                    End If
                End If
            End If
            ' For periodical runs, PrintList is called first and the slab details are then written
            ' into the last row of rsFinalOutPut, which this code treats as the row for this
            ' account.
            If IsCalForPeriodical = 1 AndAlso spos <> -1 Then

                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(mNoOfTrn), pAmt,
                          CDec(dr("Fixed")), CDec(dr("Flat")), FChGForCashDepositForAmount, CStr(dr("PatternNo")),
                          CStr(dr("SubPatternNo")), CDec(dr("Minimum")), CDec(dr("Maximum")))

                With rsFinalOutPut
                    .Rows(.Rows.Count - 1)("EffFrom") = dr("EffFrom")
                    .Rows(.Rows.Count - 1)("EffTo") = dr("EffTo")
                    .Rows(.Rows.Count - 1)("SlabFrom") = dr("SlabFrom")
                    .Rows(.Rows.Count - 1)("SlabTo") = dr("SlabTo")
                    .Rows(.Rows.Count - 1)("FlatCharge") = dr("Flat")
                    .Rows(.Rows.Count - 1)("Fixed") = dr("Fixed")
                    ' CalculatedCharges is the final charge less any Fixed added to it, so it
                    ' reflects any Minimum or Maximum clamp.
                    .Rows(.Rows.Count - 1)("CalculatedCharges") = (FChGForCashDepositForAmount - mFixedAdded)
                    .Rows(.Rows.Count - 1)("MinCharges") = dr("Minimum")
                    .Rows(.Rows.Count - 1)("MaxCharges") = dr("Maximum")
                    .Rows(.Rows.Count - 1)("FinalApplChg") = FChGForCashDepositForAmount
                End With

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForCashDepositForAmount", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Rows of the same acno in pRs must be next to each other, because a new output row starts
    ''' whenever acno differs from the previous row. Returns False when a profit-and-loss credit
    ''' fails; a failed party debit does not change the result.
    ''' </summary>
    Public Function ApplyChargesForCommitment(ByVal pBranchCode As Integer, ByVal pRs As DataTable, ByVal pPLAcNo As Double) As Boolean

        Dim mStr As String = ""
        Dim mTCnt As Integer = 0  'No of Effected Rows
        Dim mErrTrnms As Integer = 0 'No of Error occured
        Dim mCurrAcRowId As Long  'Current Acno
        Dim mUraAmt As Decimal
        Dim i As Integer
        Dim mLastBrCode As Integer
        Dim mLastAcno As Long = 0
        Dim mLastChgAmt As Decimal
        Dim isImClosureChg As Boolean
        Dim mvarTotChg As Decimal
        Dim mMessage As String
        Dim dr As DataRow
        Dim drNew As DataRow

        Try

            ApplyChargesForCommitment = True

            For Each dr In pRs.Rows
                If mCurrAcRowId <> dr("acno") Then
                    mCurrAcRowId = dr("acno")
                    ' Per account, the charge is the sum of rounded MinAmtInt less TotalInt. For
                    ' example, TotalInt 500 with MinAmtInt 300 and 350 gives -200 and then 150,
                    ' and the last running value stays in FinalApplChg.
                    mUraAmt = -1 * dr("TotalInt")
                    drNew = rsFinalOutPut.NewRow
                    drNew("acno") = dr("acno")
                    rsFinalOutPut.Rows.Add(drNew)
                End If

                mUraAmt = mUraAmt + Math.Round(dr("MinAmtInt"), 2)
                drNew("FinalApplChg") = mUraAmt

            Next

            ' The second pass posts vouchers for every row in rsFinalOutPut, including any that
            ' were there before this call.
            For Each drNew In rsFinalOutPut.Rows
                ' The first four characters of the account number are its branch. When the branch
                ' changes, the debits collected for the previous branch are credited to pPLAcNo in
                ' one voucher, and the total is reset.
                If mLastBrCode <> CInt(Left(drNew("Acno"), 4)) Then
                    If mLastChgAmt > 0 Then


                        Dim tmpNar As String
                        tmpNar = "Cr PL for chg.type Commitment"
                        If Not sSaveDailyTrn(mLastChgAmt, 3, tmpNar, pPLAcNo, 15, mLastBrCode, isImClosureChg, mErrTrnms, mTCnt, 0, "", 0) Then ApplyChargesForCommitment = False

                    End If
                    mLastBrCode = Left(drNew("Acno"), 4)

                    mLastChgAmt = 0

                End If

                mUraAmt = IIf(IsDBNull(drNew("FinalApplChg")), 0, drNew("FinalApplChg"))

                ' Accounts whose net is zero or negative are not charged.
                If mUraAmt > 0 Then

                    i = i + 1
                    mStr = "Generating Vouchers For A/c " & drNew("AcNo") & "...... Total Records " & i & "\" & rsFinalOutPut.Rows.Count
                    RaiseEvent InfoMsg(mStr)


                    mvarTotChg = mvarTotChg + drNew("FinalApplChg")
                    mMessage = Left("Dr party for chg.type Commitment", 100)
                    mLastBrCode = Left(drNew("Acno"), 4)
                    mLastAcno = 0
                    'Debit the party
                    If sSaveDailyTrn(drNew("FinalApplChg"), 6, mMessage, drNew("Acno"), 15, mLastBrCode, isImClosureChg, mErrTrnms, mTCnt, mLastAcno, "", 0) = False Then
                        ' When the debit fails and isImClosureChg is True, the row is added to
                        ' pending charges, and its amount does not go into the branch credit.
                        If isImClosureChg = True Then

                            AddRecToPendingCharges(mLastBrCode, drNew)

                        End If

                    Else
                        ' Only successful debits are added to the branch's PL credit, so the
                        ' credit matches what was actually debited.
                        mLastChgAmt = mLastChgAmt + drNew("FinalApplChg")

                    End If

                End If


            Next

            ' The last branch has no later branch change to trigger its credit, so it is posted
            ' here.
            If mLastChgAmt > 0 Then

                Dim tmpNar As String
                tmpNar = "Cr PL for chg.type Commitment"
                If Not sSaveDailyTrn(mLastChgAmt, 3, tmpNar, pPLAcNo, 15, mLastBrCode, isImClosureChg, mErrTrnms, mTCnt, 0, "", 0) Then ApplyChargesForCommitment = False


            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyChargesForCommitment", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rounds x up to the next multiple of 1/Factor using Int, which floors. Ceil(2.341, 100) gives
    ''' Int(234.1) = 234, which differs from 234.1, so the result is 235/100 = 2.35. Ceil(-2.5)
    ''' gives Int(-2.5) = -3 plus 1, which is -2.
    ''' </summary>
    Public Function Ceil(ByVal x As Double, Optional ByVal Factor As Double = 1) As Double
        Dim f As Double
        f = Int(x * Factor)
        Ceil = (f + IIf(x * Factor = f, 0, 1)) / Factor
    End Function

End Class
