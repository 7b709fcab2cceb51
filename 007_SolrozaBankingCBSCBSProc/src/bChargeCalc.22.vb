' Works out service tax and slab-based charges and posts commitment charges to the ledger.
' GetServicetax converts a commission amount into a total tax and a caret/pipe-delimited voucher
' string. FChGForCashDepositForAmount prices an amount against one slab row and, in periodical
' mode, writes the slab details into the class-level rsFinalOutPut table.
' ApplyChargesForCommitment first fills rsFinalOutPut from interest rows, then walks it to post
' party debits and one PL credit per branch. All exceptions are rethrown through LANVOVEXError
' with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.Utils.Constants

Partial Public Class bChargeCalc
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the total tax, meaning the main tax plus its add-ons, and fills pOutSTaxVoucherInfo
    ''' with the voucher records. pServiceTaxApplicable is set True on every call, even when no
    ''' pattern matches. In that case the result is 0 and the voucher string is empty.
    ''' </summary>
    Public Function GetServicetax(ByVal mTaxCode As Short, ByVal mTaxPatcode As Short, _
    ByVal pRetPLAcno As Double, ByVal pWorkingDate As Object, ByVal pInOutComm_Chg As Decimal, _
    ByRef pOutSTaxVoucherInfo As String, Optional ByRef pServiceTaxApplicable As Boolean = False, _
    Optional ByVal lockerTrn As Short = 0, Optional ByVal mForReceivable As Boolean = False, _
    Optional ByVal pSTaxAmt As Decimal = 0, Optional ByVal pStaxInclude As Boolean = False) As Decimal

        Dim mTaxAmt As Decimal
        Dim objTaxMaster As bsTaxMaster
        Dim mGLAcno As Double
        Dim mAddTaxAmt As Decimal
        Dim mainTrn As String
        Dim mAddTaxTrn As String
        Dim mServTaxGL As Double
        Dim mTaxRate As Single
        Dim mAddTaxRate As Single
        Dim mAddTaxExemption As Single
        Dim mFlatChg As Decimal
        Dim mTaxExemption As Single
        Dim mRound As Decimal
        Dim objTaxAddOns As dSTaxAddOns
        Dim objTaxpatterns As dSTaxPatterns

        Dim MainSTaxReccnt As String
        Dim rsSTaxAddOnItems As DataTable
        Dim rsTaxPatterns As DataTable
        Dim mTotalSTaxAmt As Decimal
        Try

            mTaxAmt = 0
            mTotalSTaxAmt = 0
            pOutSTaxVoucherInfo = ""
            pServiceTaxApplicable = True
            objTaxpatterns = New dSTaxPatterns

            ' Only the first row that passes all three tests is used, because the Exit For after
            ' building the voucher stops the loop. Rows with a null ValidTo are never used.
            rsTaxPatterns = objTaxpatterns.GetListByTaxCode_PatternCode(mTaxCode, mTaxPatcode)
            If rsTaxPatterns.Rows.Count = 0 Then
                GoTo ExitProc
            Else
                For Each dr As DataRow In rsTaxPatterns.Rows
                    If Not (IsDBNull(dr.Item("ValidTo"))) Then
                        If CDate(dr.Item("ValidTo")) >= CDate(pWorkingDate) Then
                            ' Both bounds are inclusive, so with FromRS 0 and ToRS 1000 a charge
                            ' of exactly 1000 still matches this row.
                            If CDec(dr.Item("ToRS")) >= pInOutComm_Chg And CDec(dr.Item("FromRS")) <= pInOutComm_Chg Then

                                mFlatChg = IIf((IsDBNull(dr.Item("Flat"))), 0, dr.Item("Flat"))
                                mTaxRate = IIf((IsDBNull(dr.Item("Percentage"))), 0, dr.Item("Percentage"))
                                mRound = IIf((IsDBNull(dr.Item("Round"))), 0, dr.Item("Round"))
                                mTaxExemption = IIf((IsDBNull(dr.Item("Exemption"))), 0, dr.Item("Exemption"))

                                ' A positive Flat amount overrides the percentage. A row with no
                                ' Flat and a zero Percentage ends the call with 0 and no voucher.
                                If mFlatChg > 0 Then
                                    mTaxAmt = mFlatChg
                                ElseIf mTaxRate = 0 Then
                                    mTaxAmt = 0
                                    mTotalSTaxAmt = 0
                                    GoTo ExitProc
                                Else
                                    ' Under bank nature 20 with pStaxInclude, the charge already
                                    ' contains the tax, so the tax is extracted from it. For
                                    ' example, a charge of 112 at 12% gives 112*12/112 = 12.
                                    ' Otherwise 1000 at 12% gives 120.
                                    If GetBankNature() = 20 Then
                                        If pStaxInclude Then
                                            mTaxAmt = CSng(pInOutComm_Chg) * mTaxRate / (100 + mTaxRate)
                                        Else
                                            mTaxAmt = CSng(pInOutComm_Chg) * mTaxRate / 100
                                        End If
                                    Else
                                        mTaxAmt = CSng(pInOutComm_Chg) * mTaxRate / 100
                                    End If
                                End If

                                ' The exemption is a percentage of the tax itself. For example, a
                                ' tax of 120 with 25% exemption becomes 90.
                                If mTaxExemption > 0 Then
                                    mTaxAmt = mTaxAmt - ((mTaxAmt * mTaxExemption) / 100)
                                End If

                                ' For locker transactions under bank nature 10, a positive
                                ' pSTaxAmt passed in replaces the computed tax, after the
                                ' exemption has been applied.
                                If lockerTrn = 1 Then
                                    If GetBankNature() = 10 Then
                                        If pSTaxAmt > 0 Then
                                            mTaxAmt = pSTaxAmt
                                        End If
                                    End If
                                End If

                                objTaxMaster = New bsTaxMaster
                                ' If no tax master record is found, mGLAcno keeps its default 0
                                ' and that 0 goes into the main voucher record.
                                If objTaxMaster.GetRecord(mTaxCode) Then
                                    If mForReceivable Then
                                        mGLAcno = objTaxMaster.RecGlAcNo
                                    Else
                                        mGLAcno = objTaxMaster.GlAcNo
                                    End If
                                End If
                                objTaxMaster = Nothing

                                'To reduce in commission balance(Commission adjustment)
                                If lockerTrn = 1 Then
                                    If GetBankNature() = 10 Or GetBankNature() = 11 Then

                                    Else
                                        pInOutComm_Chg = pInOutComm_Chg - mTaxAmt
                                    End If
                                Else
                                    pInOutComm_Chg = pInOutComm_Chg - mTaxAmt
                                End If

                                ' Rounding happens before the add-ons are split out, so every
                                ' add-on share and the main remainder are taken from the rounded
                                ' amount.
                                If mRound > 0 Then
                                    mTaxAmt = AmountRoundOff(mTaxAmt, mRound, False)
                                End If

                                '--- Service Tax Vouchers
                                mainTrn = 0 & "^" & 0 & "^" & 0 & "^¥^0^" & pRetPLAcno
                                objTaxAddOns = New dSTaxAddOns

                                rsSTaxAddOnItems = objTaxAddOns.GetListByTax_PatternCode(mTaxCode, mTaxPatcode)
                                ' With no add-on items, mAddTaxTrn stays empty and the whole tax
                                ' goes to the main record.
                                If rsSTaxAddOnItems.Rows.Count = 0 Then GoTo MainSTaxonly

                                For Each drAddOn As DataRow In rsSTaxAddOnItems.Rows
                                    mAddTaxAmt = 0

                                    mAddTaxRate = IIf((IsDBNull(drAddOn.Item("Rate"))), 0, drAddOn.Item("Rate"))
                                    mAddTaxExemption = IIf((IsDBNull(drAddOn.Item("Exemption"))), 0, drAddOn.Item("Exemption"))

                                    ' Each add-on takes a share of the main tax in proportion to
                                    ' its rate. For example, a tax of 123.60 at main rate 12.36
                                    ' with an add-on rate of 2 gives 123.60*2/12.36 = 20.00,
                                    ' rounded to 2 places. Add-ons are skipped when the main rate
                                    ' is 0, such as on a flat-only row.
                                    If mAddTaxRate > 0 And mTaxRate > 0 Then
                                        '--- For Kerala (Round to two decimal points instead of using the Service tax rounding field)
                                        mTotalSTaxAmt = mTotalSTaxAmt + Math.Round((CSng(mTaxAmt) * mAddTaxRate / CSng(mTaxRate)), 2)
                                        mAddTaxAmt = Math.Round((CSng(mTaxAmt) * mAddTaxRate / CSng(mTaxRate)), 2)

                                        If lockerTrn = 1 Then
                                            If GetBankNature() = 11 Then

                                            Else
                                                pInOutComm_Chg = pInOutComm_Chg - mAddTaxAmt
                                            End If
                                        Else
                                            pInOutComm_Chg = pInOutComm_Chg - mAddTaxAmt
                                        End If

                                        'To reduce in commission balance(Commission adjustment)

                                        If pInOutComm_Chg < 0 Then
                                            pInOutComm_Chg = 0
                                        End If

                                    End If

                                    ' The add-on exemption reduces both the add-on amount and the
                                    ' running total by the same unrounded figure, so the two stay
                                    ' equal.
                                    If mAddTaxExemption > 0 And mAddTaxRate > 0 And mTaxRate > 0 Then
                                        mTotalSTaxAmt = mTotalSTaxAmt - ((CSng(mTaxAmt) * mAddTaxRate / CSng(mTaxRate)) * mAddTaxExemption) / 100
                                        mAddTaxAmt = mAddTaxAmt - ((CSng(mTaxAmt) * mAddTaxRate / CSng(mTaxRate)) * mAddTaxExemption) / 100
                                    End If

                                    '@changes 18 dec 2013 for kerala
                                    'if add tax amt is zero then do not apply this addon item
                                    If mAddTaxAmt > 0 Then
                                        If mForReceivable Then
                                            mServTaxGL = IIf((IsDBNull(drAddOn.Item("RecGlAcNo"))), 0, drAddOn.Item("RecGlAcNo"))
                                        Else
                                            mServTaxGL = IIf((IsDBNull(drAddOn.Item("GlAcNo"))), 0, drAddOn.Item("GlAcNo"))
                                        End If
                                        ' Each add-on record holds item code, pattern, 0, amount,
                                        ' GL, and PL account separated by ^. Every record ends
                                        ' with |, so the final string carries a trailing
                                        ' separator.
                                        mAddTaxTrn = mAddTaxTrn & drAddOn.Item("TaxAddONItemCode") & "^" & mTaxPatcode & "^" & 0 & "^" & mAddTaxAmt & "^" & mServTaxGL & "^" & pRetPLAcno & "|"
                                    End If

                                Next

MainSTaxonly:
                                ' The add-ons are carved out of the main tax rather than added on
                                ' top. For example, 123.60 with add-ons of 20 and 10 leaves a main
                                ' record of 93.60.
                                mTaxAmt = mTaxAmt - mTotalSTaxAmt
                                MainSTaxReccnt = mTaxCode & "^" & mTaxPatcode & "^" & 0 & "^" & Math.Round(mTaxAmt, 2) & "^" & mGLAcno & "^" & pRetPLAcno
                                ' Adding the add-ons back restores the pre-split tax, 123.60 in
                                ' the example, which is then rounded again by the pattern's Round
                                ' value.
                                mTotalSTaxAmt = mTaxAmt + mTotalSTaxAmt
                                If mRound > 0 Then
                                    mTotalSTaxAmt = AmountRoundOff(mTotalSTaxAmt, CSng(mRound), False)
                                End If
                                ' The voucher string is laid out as the first record, then the
                                ' main record, then the add-on records, all separated by |.
                                pOutSTaxVoucherInfo = mainTrn & "|" & MainSTaxReccnt & "|" & mAddTaxTrn
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

' Every GoTo ExitProc lands here inside the Try, so the Finally block still runs and supplies the
' result.
ExitProc:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServicetax", gModuleName)
        Finally
            ' Assigning the result in Finally means each normal exit, including the early GoTo
            ' paths, returns whatever mTotalSTaxAmt holds at that point, 0 if nothing matched.
            GetServicetax = mTotalSTaxAmt
            rsTaxPatterns = Nothing
            objTaxpatterns = Nothing
        End Try
    End Function

    'Function is added 23 dec 2013 for kerala
    Private Function FindTotalCashWithdrawals(ByVal pAcNo As Double, ByVal pStDt As Object, ByVal pEndDt As Object, Optional ByVal mAllDebit As Boolean = False) As Decimal
        Dim objChgCalc As dChargeCalc
        Try
            objChgCalc = New dChargeCalc
            ' Delegates to dChargeCalc, passing the class-level mStrTmptable and the mAllDebit
            ' flag through unchanged.
            FindTotalCashWithdrawals = objChgCalc.FindTotalCashWithdrawals(pAcNo, pStDt, pEndDt, mStrTmptable, mAllDebit)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindTotalCashWithdrawals", gModuleName)
        Finally
            objChgCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prices pAmt against the slab chosen for pEndDt in pRsSlab and returns the charge, or 0 when
    ''' no slab fits.
    ''' </summary>
    Private Function FChGForCashDepositForAmount(ByVal pAcNo As Double, ByVal pAmt As Decimal, _
    ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, _
    Optional ByVal pChgBaseType As Object = Nothing) As Decimal

        Dim pCalcCharge As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim rowDscr As DataRow
        Dim mCalcOnAmt As Double
        Dim mPeriodicAmt As Double

        Dim vSlab As Short

        Dim objChgCalc As dChargeCalc

        Try
            objChgCalc = New dChargeCalc

            ' fFindSlabOnAmt returns a 1-based row position, hence the minus one. A value of -1
            ' skips pricing and leaves rowDscr Nothing, so nothing is recorded and 0 is returned.
            vSlab = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            If vSlab = -1 Then GoTo ExitProc Else rowDscr = pRsSlab.Rows(vSlab - 1)

            mCalcOnAmt = 0

            ' A positive Flat amount is the whole charge: no Fixed is added and no Minimum or
            ' Maximum is applied.
            If Not IsDBNull(rowDscr("Flat")) AndAlso rowDscr("Flat") > 0 Then
                pCalcCharge = rowDscr("Flat")
            Else
                ' With BlockNo set, the base is counted in blocks less the Free blocks. For
                ' example, 50000 with BlockNo 1000 and Free 10 gives 40. Without BlockNo, the base
                ' is the amount less Free.
                If rowDscr("BlockNo") > 0 Then
                    mCalcOnAmt = pAmt / rowDscr("BlockNo")
                    mCalcOnAmt = mCalcOnAmt - IIf(IsDBNull(rowDscr("Free")), 0, rowDscr("Free"))
                Else
                    mCalcOnAmt = pAmt
                    mCalcOnAmt = mCalcOnAmt - IIf(IsDBNull(rowDscr("Free")), 0, rowDscr("Free"))
                End If

                ' The per-unit charge is computed on the full amount. It survives only when
                ' neither the block charge nor the percentage branch below replaces it.
                If rowDscr("PerUnitCharge") > 0 Then
                    pCalcCharge = pAmt * IIf(IsDBNull(rowDscr("PerUnitCharge")), 0, rowDscr("PerUnitCharge"))
                End If

                ' When the Free allowance covers the whole amount, no Fixed, Minimum or Maximum is
                ' applied, so the charge is 0 unless a per-unit charge was set.
                If mCalcOnAmt > 0 Then
                    If IsDBNull(rowDscr("Percentage")) OrElse rowDscr("Percentage") <= 0 Then
                        If rowDscr("BlockNo") > 0 Then
                            ' Continuing the example, 40 blocks at a BlockCharge of 2 gives 80,
                            ' and adding a Fixed of 5 makes 85.
                            pCalcCharge = mCalcOnAmt * IIf(IsDBNull(rowDscr("BlockCharge")), 0, rowDscr("BlockCharge"))
                        End If
                    Else
                        pCalcCharge = (mCalcOnAmt * rowDscr("Percentage")) / 100

                    End If
                    pCalcCharge = pCalcCharge + rowDscr("Fixed")
                    mFixedAdded = rowDscr("Fixed")
                    ' A zero Minimum or Maximum means no limit on that side. For example, 75
                    ' against a Minimum of 100 becomes 100, while with a Minimum of 0 it stays 75.
                    If pCalcCharge < rowDscr("Minimum") Then
                        If rowDscr("Minimum") > 0 Then pCalcCharge = rowDscr("Minimum")
                    ElseIf pCalcCharge > rowDscr("Maximum") Then
                        If rowDscr("Maximum") > 0 Then pCalcCharge = rowDscr("Maximum")
                    End If
                End If
            End If

ExitProc:
            ' In periodical mode, the slab used and the resulting charge are added to the listing
            ' through PrintList.
            If IsCalForPeriodical = 1 AndAlso rowDscr IsNot Nothing Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, mPeriodicAmt, pAmt, rowDscr("Fixed"), _
                    rowDscr("Flat"), pCalcCharge, rowDscr("PatternNo"), rowDscr("SubPatternNo"), _
                    rowDscr("Minimum"), rowDscr("Maximum"))
                ' These fields are written onto whatever row is last in rsFinalOutPut after the
                ' PrintList call.
                With rsFinalOutPut
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("EffFrom") = rowDscr("EffFrom")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("EffTo") = rowDscr("EffTo")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabFrom") = rowDscr("SlabFrom")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("SlabTo") = rowDscr("SlabTo")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("FlatCharge") = rowDscr("Flat")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("Fixed") = rowDscr("Fixed")

                    ' CalculatedCharges leaves out any Fixed added, while FinalApplChg holds the
                    ' full charge.
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("CalculatedCharges") = pCalcCharge - mFixedAdded
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("MinCharges") = rowDscr("Minimum")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("MaxCharges") = rowDscr("Maximum")
                    .Rows(rsFinalOutPut.Rows.Count - 1).Item("FinalApplChg") = CDec(pCalcCharge)
                End With
            End If

            FChGForCashDepositForAmount = CDec(pCalcCharge)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForCashDepositForAmount", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when a PL credit posting fails. A failed party debit does not change the
    ''' result, but may queue the account through AddRecToPendingCharges.
    ''' </summary>
    Public Function ApplyChargesForCommitment(ByVal pBranchCode As Integer, ByVal pRs As DataTable, ByVal pPLAcNo As Double) As Boolean
        Dim finalAmt As Decimal
        Dim targetedTbl_row As DataRow
        Dim loopCount As Integer
        Dim totalRecords As Long
        Dim strInfoMsg As String = ""
        Dim ChCnt As Integer
        Dim slCnt As Integer
        Dim DTXnID As Long
        Dim DrPLSum As Decimal
        Dim DrParta As Boolean
        Dim ChgCreditMsg As String
        Dim ChgTotalSum As Decimal

        Dim j As Integer

        Try
            ApplyChargesForCommitment = True

            loopCount = 0
            slCnt = 0
            DTXnID = 0

            ' Rows for one account must be contiguous, because a change of acno starts a new
            ' output row and an account seen again later would get a second row. For example,
            ' TotalInt 300 with MinAmtInt values 120.456 and 250 gives -300 + 120.46 + 250 =
            ' 70.46.
            For Each QRow As DataRow In pRs.Rows
                If totalRecords <> QRow.Item("acno") Then
                    totalRecords = QRow.Item("acno")
                    finalAmt = -1 * QRow.Item("TotalInt")
                    targetedTbl_row = rsFinalOutPut.NewRow
                    targetedTbl_row.Item("acno") = QRow.Item("acno")
                    rsFinalOutPut.Rows.Add(targetedTbl_row)
                End If
                finalAmt = finalAmt + System.Math.Round(QRow.Item("MinAmtInt"), 2)
                targetedTbl_row.Item("FinalApplChg") = finalAmt

            Next

            '---  3. Make vouchers
            For Each tRow As DataRow In rsFinalOutPut.Rows
                ' The first four characters of the account number serve as the branch key. When it
                ' changes, the previous branch's PL credit is posted and the sums and counters
                ' restart.
                If ChCnt <> CInt(Left(tRow.Item("Acno"), 4)) Then
                    If DrPLSum > 0 Then
                        ChgCreditMsg = "Cr PL for chg.type Commitment"
                        If Not sSaveDailyTrn(CDec(DrPLSum), 3, ChgCreditMsg, CDbl(pPLAcNo), CInt(15), ChCnt, DrParta, loopCount, slCnt, CLng(0), CStr(""), CDec(0)) Then ApplyChargesForCommitment = False
                    End If
                    ChCnt = CInt(Left(tRow.Item("Acno"), 4))
                    DrPLSum = 0
                    loopCount = 0
                    slCnt = 0

                End If
                finalAmt = CDec(IIf(IsDBNull(tRow.Item("FinalApplChg")), 0, tRow.Item("FinalApplChg")))

                ' Only positive net charges are debited. Accounts whose interest covers the
                ' minimum produce no voucher.
                If finalAmt > 0 Then
                    j = j + 1
                    strInfoMsg = "Generating Vouchers For A/c " & tRow.Item("AcNo") & "...... Total Records " & j & "\" & rsFinalOutPut.Rows.Count
                    RaiseEvent InfoMsg(strInfoMsg)
                    ChgTotalSum = ChgTotalSum + tRow.Item("FinalApplChg")
                    ChgCreditMsg = Left("Dr party for chg.type Commitment", 100)
                    ChCnt = CInt(Left(tRow.Item("Acno"), 4))
                    DTXnID = 0
                    If sSaveDailyTrn(CDec(tRow.Item("FinalApplChg")), 6, ChgCreditMsg, CDbl(tRow.Item("Acno")), CInt(15), ChCnt, DrParta, loopCount, slCnt, DTXnID, CStr(""), CDec(0)) = True Then
                        DrPLSum = DrPLSum + tRow.Item("FinalApplChg")
                    Else
                        ' When the party debit fails and DrParta is True, the charge goes to
                        ' pending charges, and it is not included in the branch's PL credit.
                        If DrParta Then
                            Call AddRecToPendingCharges(ChCnt, tRow)
                        End If
                    End If

                End If
            Next

            ' Posts the PL credit for the last branch, since the loop flushes only when the branch
            ' changes.
            If DrPLSum > 0 Then
                ChgCreditMsg = "Cr PL for chg.type Commitment"
                If Not sSaveDailyTrn(CDec(DrPLSum), 3, ChgCreditMsg, CDbl(pPLAcNo), CInt(15), ChCnt, DrParta, loopCount, slCnt, CLng(0), CStr(""), CDec(0)) Then ApplyChargesForCommitment = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyChargesForCommitment", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rounds up to the next multiple of 1/Factor. For example, x=2.341 with Factor 100 gives
    ''' Int(234.1)=234, and because that is not exact it returns 235/100 = 2.35. Because Int floors,
    ''' -2.341 gives -2.34. A Factor of 0 divides by zero.
    ''' </summary>
    Public Function Ceil(ByVal x As Double, Optional ByVal Factor As Double = 1) As Double
        Dim Y As Double
        Y = Int(x * Factor)
        Ceil = (Y + IIf(x * Factor = Y, 0, 1)) / Factor
    End Function
End Class
