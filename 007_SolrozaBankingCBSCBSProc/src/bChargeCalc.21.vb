' Works out account charges and the service tax on them for the charge-calculation business class.
' FChGForChequeDeposit takes a cheque count for a period, either counted or supplied. It picks a
' slab through fFindSlabOnAmt and prices it. When the class-level IsCalForPeriodical flag is 1, it
' also calls PrintList and appends a row to the shared rsFinalOutPut table. GetServicetaxNew finds
' the service-tax pattern row covering a charge amount, computes the tax and its add-ons, and
' lowers the charge by them. It builds a voucher string of '|'-separated records with
' '^'-separated fields. Every method rethrows failures wrapped by LANVOVEXError with its own name.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bChargeCalc : Inherits BusinessCommon


    ''' <summary>
    ''' Charges an account on the number of cheques deposited for outward clearing. pAmt is
    ''' never part of the calculation and only goes to PrintList. The charge is worked out from
    ''' the matched slab; the report row shows the first row of pRsSlab. The result is 0 when no
    ''' slab applies.
    ''' </summary>
    Private Function FChGForChequeDeposit(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pBrGrade As Int32 = 0, Optional ByVal pApplAmtType As Int32 = 0, Optional ByVal pPLAcNo As Double = 0) As Decimal

        'To calculate the charge based on no of Cheque deposited for clearing
        'The charge is calculated on NO OF CHEQUE Deposited in the Account in the given period

        Try
            Dim mData As CBSData.dChargeCalc
            Dim mBlockNo As Double, mTotalUnit As Double
            Dim mApplicableSlab As Short
            Dim mCalcGName As Decimal
            Dim mFixedAdded As Decimal ' Fixed amount included in the charge
            Dim rsFinalOutPutCol As DataRow

            mData = New dChargeCalc

            ' A supplied unit count replaces the database count only when it is present, not
            ' DBNull and non-zero. Nothing, DBNull or 0 all fall back to counting the cheques
            ' deposited between pStartDt and pEndDt.
            If IsNothing(pChgBaseType) Then
                mTotalUnit = FindNoOfChequeDeposit(pAcNo, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                mTotalUnit = FindNoOfChequeDeposit(pAcNo, pStartDt, pEndDt)
            Else
                mTotalUnit = pChgBaseType
            End If

            ' fFindSlabOnAmt gives a 1-based slab position, which is why every row access below
            ' subtracts 1. A result of -1 means no slab covers the count, and the charge stays 0.
            mApplicableSlab = fFindSlabOnAmt(mTotalUnit, pEndDt, pRsSlab, True)

            If Not mApplicableSlab = -1 Then
                'Apply flat charge if any
                If Not IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("Flat")) AndAlso pRsSlab.Rows(mApplicableSlab - 1).Item("Flat") > 0 Then
                    ' A positive Flat is the whole charge: Free, per-unit, block, percentage,
                    ' Fixed and the Minimum/Maximum limits are all skipped, and mFixedAdded stays
                    ' 0.
                    mCalcGName = pRsSlab.Rows(mApplicableSlab - 1).Item("Flat")
                Else
                    ' With BlockNo set, the base becomes a number of blocks, fractional because
                    ' the division is done in Double, and Free is subtracted in blocks rather than
                    ' cheques. Example: 25 cheques, BlockNo 10 and Free 1 give 2.5 - 1 = 1.5
                    ' blocks.
                    If pRsSlab.Rows(mApplicableSlab - 1).Item("BlockNo") > 0 Then
                        'monthly_octroi will be in setup for block no charge
                        'if charge is in fixed and we want to apply domicliary charge then we need to pass amount as baseamt...
                        'so basically we are going to put monthly_octroi for fixed type of charge , effectively which is one time only
                        'that also will come against first withdrawal of each new quarter
                        mBlockNo = mTotalUnit / pRsSlab.Rows(mApplicableSlab - 1).Item("BlockNo")

                        'Now reducing the free units from Charge Base (No. of Units)
                        mBlockNo = mBlockNo - IIf(IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("Free")), 0, pRsSlab.Rows(mApplicableSlab - 1).Item("Free"))

                    Else
                        ' Without BlockNo, Free comes off the cheque count itself, so 25 cheques
                        ' with Free 5 leave a base of 20.
                        mBlockNo = mTotalUnit
                        'Now reducing the free units from Charge Base (No. of Units)
                        mBlockNo = mBlockNo - IIf(IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("Free")), 0, pRsSlab.Rows(mApplicableSlab - 1).Item("Free"))
                    End If

                    'per unit calculation
                    If pRsSlab.Rows(mApplicableSlab - 1).Item("PerUnitCharge") > 0 Then
                        ' The per-unit amount is taken on the full unit count, so Free is not
                        ' deducted for per-unit charging. If BlockNo or Percentage is set, the
                        ' per-unit amount is overwritten below.
                        mCalcGName = (mTotalUnit * (IIf(IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("PerUnitCharge")), 0, pRsSlab.Rows(mApplicableSlab - 1).Item("PerUnitCharge"))))
                    End If

                    ' Only a positive base after Free gets block or percentage pricing, Fixed and
                    ' the limits. When Free covers everything, any per-unit amount computed above
                    ' is returned as it stands; otherwise the charge is 0.
                    If mBlockNo > 0 Then
                        'Calculate the charges on Block Charge on No Of Balnace in Cash Deposit Account
                        'and Percentage is not applicable
                        'i.e Charge Amt is calculated on block value
                        If IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("Percentage")) OrElse pRsSlab.Rows(mApplicableSlab - 1).Item("Percentage") <= 0 Then
                            ' With neither Percentage nor BlockNo set, the per-unit amount is
                            ' kept. Example: PerUnitCharge 2, 25 cheques and Free 5 give 50,
                            ' because the per-unit amount uses all 25 cheques.
                            If pRsSlab.Rows(mApplicableSlab - 1).Item("BlockNo") > 0 Then
                                ' Continuing the block example, 1.5 blocks at a BlockCharge of 50
                                ' give 75.
                                mCalcGName = mBlockNo * (IIf(IsDBNull(pRsSlab.Rows(mApplicableSlab - 1).Item("BlockCharge")), 0, pRsSlab.Rows(mApplicableSlab - 1).Item("BlockCharge")))
                            End If
                        Else
                            'AMT*RATE/100 i.e Charge is calculated on Percenatge
                            mCalcGName = (mBlockNo * pRsSlab.Rows(mApplicableSlab - 1).Item("Percentage")) / 100
                        End If

                        'Revised Service Charge (as Discussed in meeting on 20-mar-2012)
                        mCalcGName = mCalcGName + pRsSlab.Rows(mApplicableSlab - 1).Item("Fixed")
                        ' mFixedAdded is captured before the limits are applied, so it still holds
                        ' Fixed even when Minimum or Maximum later replaces the charge.
                        mFixedAdded = pRsSlab.Rows(mApplicableSlab - 1).Item("Fixed")

                        'If charge applied then Apply minimum value on final charge amount
                        'Apply Maximum value on final charge amount
                        If mCalcGName < pRsSlab.Rows(mApplicableSlab - 1).Item("Minimum") Then
                            ' Each limit applies only when it is set above 0. Continuing the
                            ' example, 75 plus Fixed 10 is 85. A Minimum of 100 raises it to 100;
                            ' with no minimum, a Maximum of 80 lowers it to 80.
                            If pRsSlab.Rows(mApplicableSlab - 1).Item("Minimum") > 0 Then
                                mCalcGName = pRsSlab.Rows(mApplicableSlab - 1).Item("Minimum")
                            End If
                        Else
                            If mCalcGName > pRsSlab.Rows(mApplicableSlab - 1).Item("Maximum") Then
                                If pRsSlab.Rows(mApplicableSlab - 1).Item("Maximum") > 0 Then mCalcGName = pRsSlab.Rows(mApplicableSlab - 1).Item("Maximum")
                            End If
                        End If
                    End If
                End If
            End If

            ' rsFinalOutPut must already exist with these columns. CalculatedCharges is stored
            ' without any Fixed added, and FinalApplChg holds the charged amount.
            If IsCalForPeriodical = 1 Then
                'Print List
                PrintList(pAcNo, mvarAcName, mvarOpDt, mTotalUnit, pAmt, pRsSlab.Rows(0).Item("Fixed"), pRsSlab.Rows(0).Item("Flat"), mCalcGName, pRsSlab.Rows(0).Item("PatternNo"), pRsSlab.Rows(0).Item("SubPatternNo"), pRsSlab.Rows(0).Item("Minimum"), pRsSlab.Rows(0).Item("Maximum"))
                ' Each call in periodical mode appends exactly one row to the class-level
                ' rsFinalOutPut table.
                rsFinalOutPutCol = rsFinalOutPut.NewRow

                rsFinalOutPutCol("PatternNo") = pRsSlab.Rows(0).Item("PatternNo") & ""
                rsFinalOutPutCol("SubPatternNo") = pRsSlab.Rows(0).Item("SubPatternNo") & ""
                rsFinalOutPutCol("brGrade") = pBrGrade
                rsFinalOutPutCol("ApplAmtType") = pApplAmtType
                rsFinalOutPutCol("Acno") = pAcNo
                rsFinalOutPutCol("PLAcNo") = pPLAcNo
                ' The period in the description comes from the class-level Startdate, not from
                ' pStartDt, written as the full month name and the year.
                rsFinalOutPutCol("ChargeDesc") = "Outward Clearing Transaction Charges For The Period Of " & MonthName(Month(Startdate)) & "-" & Year(Startdate)
                rsFinalOutPutCol("ChargesNo") = 0
                rsFinalOutPutCol("EffFrom") = pRsSlab.Rows(0).Item("EffFrom")
                rsFinalOutPutCol("EffTo") = pRsSlab.Rows(0).Item("EffTo")
                rsFinalOutPutCol("SlabFrom") = pRsSlab.Rows(0).Item("SlabFrom")
                rsFinalOutPutCol("SlabTo") = pRsSlab.Rows(0).Item("SlabTo")
                rsFinalOutPutCol("FlatCharge") = pRsSlab.Rows(0).Item("Flat")
                rsFinalOutPutCol("Fixed") = pRsSlab.Rows(0).Item("Fixed")
                ' When a limit has replaced the charge, this is the limited amount less Fixed: 100
                ' - 10 = 90 in the example above.
                rsFinalOutPutCol("CalculatedCharges") = mCalcGName - mFixedAdded
                rsFinalOutPutCol("MinCharges") = pRsSlab.Rows(0).Item("Minimum")
                rsFinalOutPutCol("MaxCharges") = pRsSlab.Rows(0).Item("Maximum")
                rsFinalOutPutCol("FinalApplChg") = mCalcGName

                rsFinalOutPut.Rows.Add(rsFinalOutPutCol)
                rsFinalOutPutCol = Nothing
            End If
            ' The result is the matched slab's final charge, including Fixed and limits where they
            ' apply, or 0 when no slab matched.
            FChGForChequeDeposit = mCalcGName

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForChequeDeposit", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account number straight to dChargeCalc and returns the balance it reports, with
    ''' no calculation here.
    ''' </summary>
    Public Function GetBalanceForCashDepForClgTrans(ByVal pAcno As Decimal) As Decimal
        Dim mData As dChargeCalc
        Try
            mData = New dChargeCalc
            Dim mBalance As Decimal
            mBalance = mData.GetBalanceForCashDepForClgTrans(pAcno)
            Return mBalance
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForCashDepForClgTrans", gModuleName)
        Finally
            mData = Nothing
        End Try
    End Function

    'Function to calculate servicetax on charges
    'Added For CTS PAYEE CHARGE PROCESSING
    Public Function GetServicetaxNew(ByVal mTaxCode As Short, ByVal mTaxPatcode As Short, ByVal pRetPLAcno As Double, ByVal pWorkingDate As Object, ByVal pInOutComm_Chg As Decimal, ByRef pOutSTaxVoucherInfo As String, Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal lockerTrn As Short = 0, Optional ByVal mForReceivable As Boolean = False, Optional ByVal pSTaxAmt As Decimal = 0, Optional ByVal pStaxInclude As Boolean = False) As Decimal
        ' pInOutComm_Chg is ByVal, so the reductions made below reach the caller only through the
        ' '¥' placeholder in pOutSTaxVoucherInfo.
        Dim mSTaxAmt As Decimal, mTotSTaxAmt As Decimal
        Dim mGlAcno As Double
        Dim mAddONAmt As Decimal
        Dim mExemp As Single, mTaxOn As Decimal, mRateAddON As Single, mExempAddON As Single
        Dim mRound As Decimal
        Dim mData As bsTaxMaster
        Dim objdSTaxAddOns As Solroza.Banking.CBS.CBSData.dSTaxAddOns
        Dim objdSTaxPatterns As dSTaxPatterns
        Dim rsData As DataTable, rsAddOn As DataTable
        Try
            ' Commercial banks hand all the work to GetServicetax. The Finally block still runs on
            ' this path and replaces any '¥' in the string that call produced with pInOutComm_Chg.
            If getBankNature() = BankNatureEnum.CommercialBank Then
                mTotSTaxAmt = GetServicetax(mTaxCode, mTaxPatcode, pRetPLAcno, pWorkingDate, pInOutComm_Chg, pOutSTaxVoucherInfo, pServiceTaxApplicable, lockerTrn, mForReceivable, pSTaxAmt, pStaxInclude)
                Return mTotSTaxAmt
            End If

            mSTaxAmt = 0
            mTotSTaxAmt = 0
            pOutSTaxVoucherInfo = ""
            ' The applicable flag is set before any lookup, so it stays True even when no pattern
            ' or range matches and the tax is 0.
            pServiceTaxApplicable = True


            objdSTaxPatterns = New dSTaxPatterns
            rsData = objdSTaxPatterns.GetListByTaxCode_PatternCode(mTaxCode, mTaxPatcode)
            ' With no patterns, control jumps to CloseHandler with a tax of 0 and an empty voucher
            ' string.
            If rsData.Rows.Count = 0 Then
                GoTo CloseHandler
            End If

            With rsData
                For Each objrow As DataRow In rsData.Rows
                    If IsDBNull(objrow("ValidTo")) Then
                        Continue For
                    ElseIf CDate(objrow("ValidTo")) < CDate(pWorkingDate) Then
                        Continue For
                    End If
                    ' Both range ends are inclusive. The first row that is still valid and in
                    ' range is the only one used, because the block ends with a jump out of the
                    ' loop.
                    If (CDec(objrow("ToRS")) >= pInOutComm_Chg) And (CDec(objrow("FromRS")) <= pInOutComm_Chg) Then
                        mTaxOn = IIf(IsDBNull(objrow("Flat")), 0, objrow("Flat"))
                        mRateAddON = IIf(IsDBNull(objrow("Percentage")), 0, objrow("Percentage"))
                        mRound = IIf(IsDBNull(objrow("Round")), 0, objrow("Round"))
                        mExempAddON = IIf(IsDBNull(objrow("Exemption")), 0, objrow("Exemption"))
                        ' A positive Flat overrides the rate. With neither Flat nor Percentage,
                        ' the tax is 0 and the method exits without adding any voucher records.
                        If mTaxOn > 0 Then
                            mSTaxAmt = mTaxOn
                        ElseIf mRateAddON = 0 Then
                            mSTaxAmt = 0
                            mTotSTaxAmt = 0
                            GoTo CloseHandler
                        Else
                            ' Example: a charge of 1000 at 18 percent gives a tax of 180.
                            mSTaxAmt = (pInOutComm_Chg * mRateAddON) / 100
                        End If
                        ' Exemption is a percentage of the tax, so 180 with Exemption 50 becomes
                        ' 90.
                        If mExempAddON > 0 Then
                            mSTaxAmt = mSTaxAmt - ((mSTaxAmt * mExempAddON) / 100)
                        End If

                        ' Round 0 truncates downward to two decimals (12.349 becomes 12.34). Any
                        ' other Round value is passed to AmountRoundOff.
                        If mRound = 0 Then
                            mSTaxAmt = Math.Floor(mSTaxAmt * 100) / 100
                        Else
                            mSTaxAmt = AmountRoundOff(mSTaxAmt, mRound, False)
                        End If

                        ' For locker transactions at a Bank, a positive pSTaxAmt from the caller
                        ' replaces the computed tax, and the add-ons below are then figured on
                        ' that value.
                        If lockerTrn = 1 Then
                            If getBankNature() = BankNatureEnum.Bank AndAlso pSTaxAmt > 0 Then
                                mSTaxAmt = pSTaxAmt
                            End If
                        End If
                        mTotSTaxAmt = mSTaxAmt

                        mData = New bsTaxMaster
                        ' If the tax master record is not found, mGlAcno stays 0 for the main tax
                        ' record.
                        If mData.GetRecord(mTaxCode) Then
                            If mForReceivable = True Then
                                mGlAcno = mData.RecGlAcNo
                            Else
                                mGlAcno = mData.GlAcNo
                            End If
                        End If
                        mData = Nothing
                        ' Outside locker transactions at Bank or BSR, the tax comes off the
                        ' charge: 1000 - 180 = 820. There is no floor at 0 here.
                        If Not (lockerTrn = 1 AndAlso (getBankNature() = BankNatureEnum.Bank OrElse getBankNature() = BankNatureEnum.BSR)) Then
                            pInOutComm_Chg = pInOutComm_Chg - mSTaxAmt
                        End If
                        ' The first record is a placeholder: its fourth field '¥' is later
                        ' replaced by the charge left after tax and add-ons. The second record
                        ' carries the main tax with its code, pattern and GL account.
                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & 0 & "^" & 0 & "^" & 0 & "^" & "¥" & "^" & 0 & "^" & pRetPLAcno & "|"
                        ' When Round is positive, the amount field goes through AmountRoundOff a
                        ' second time, while mTotSTaxAmt keeps the value from before that
                        ' rounding.
                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & mTaxCode & "^" & mTaxPatcode & "^" & 0 & "^" & IIf(mRound > 0, AmountRoundOff(mSTaxAmt, CSng(mRound), False), mSTaxAmt) & "^" & mGlAcno & "^" & pRetPLAcno & "|"

                        objdSTaxAddOns = New Solroza.Banking.CBS.CBSData.dSTaxAddOns()

                        ' Each add-on is figured on the main tax. The loop reuses mRateAddON, so
                        ' the pattern's Percentage is no longer held after this point.
                        rsAddOn = objdSTaxAddOns.GetListByTax_PatternCode(mTaxCode, mTaxPatcode)
                        If rsAddOn.Rows.Count <> 0 Then
                            With rsAddOn
                                For Each objAddonrow As DataRow In rsAddOn.Rows
                                    mAddONAmt = 0
                                    mRateAddON = IIf(IsDBNull(objAddonrow("Rate")), 0, objAddonrow("Rate"))
                                    mExemp = IIf(IsDBNull(objAddonrow("Exemption")), 0, objAddonrow("Exemption"))
                                    If mRateAddON > 0 Then
                                        ' Example: a main tax of 180 with add-on Rate 10 gives 18,
                                        ' and Exemption 50 on that add-on would reduce it to 18 -
                                        ' 9 = 9.
                                        mAddONAmt = (mSTaxAmt * mRateAddON) / 100
                                        If mRound = 0 Then
                                            mAddONAmt = Math.Floor(mAddONAmt * 100) / 100
                                        Else
                                            mAddONAmt = AmountRoundOff(mAddONAmt, mRound, False)
                                        End If
                                    End If
                                    If mExemp > 0 And mRateAddON > 0 Then
                                        mAddONAmt = mAddONAmt - ((mSTaxAmt * mRateAddON / 100) * mExemp / 100)
                                    End If

                                    ' Rounding is repeated after the exemption, so the posted
                                    ' add-on follows the same Round rule as the main tax.
                                    If mRound = 0 Then
                                        mAddONAmt = Math.Floor(mAddONAmt * 100) / 100
                                    Else
                                        mAddONAmt = AmountRoundOff(mAddONAmt, mRound, False)
                                    End If

                                    ' The total grows by each add-on (180 + 18 = 198), and outside
                                    ' the locker Bank/BSR case the charge drops to 802.
                                    mTotSTaxAmt = mTotSTaxAmt + mAddONAmt
                                    If Not (lockerTrn = 1 AndAlso (getBankNature() = BankNatureEnum.Bank OrElse getBankNature() = BankNatureEnum.BSR)) Then
                                        pInOutComm_Chg = pInOutComm_Chg - mAddONAmt
                                    End If
                                    ' After each add-on, the remaining charge is floored at 0.
                                    If pInOutComm_Chg < 0 Then pInOutComm_Chg = 0
                                    ' Add-ons that come to 0 add no voucher record. Their GL
                                    ' account comes from the add-on row, and is 0 when null.
                                    If mAddONAmt > 0 Then
                                        If mForReceivable = True Then
                                            mGlAcno = IIf(IsDBNull(objAddonrow("RecGlAcNo")), 0, objAddonrow("RecGlAcNo"))
                                        Else
                                            mGlAcno = IIf(IsDBNull(objAddonrow("GlAcNo")), 0, objAddonrow("GlAcNo"))
                                        End If


                                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & objAddonrow("TaxAddONItemCode") & "^" & mTaxPatcode & "^" & 0 & "^" & mAddONAmt & "^" & mGlAcno & "^" & pRetPLAcno & "|"
                                    End If
                                Next
                            End With
                        End If
                        ' With a positive Round, the total is rounded once more. With Round 0, it
                        ' is the sum of parts that were already truncated.
                        If mRound > 0 Then
                            mTotSTaxAmt = AmountRoundOff(mTotSTaxAmt, mRound, False)
                        End If
                        GoTo CloseHandler
                    End If
                Next
            End With

' Also reached when rows exist but none is both valid and in range; the tax is then 0 and the
' voucher string empty.
CloseHandler:
        Catch ex As Exception
            ' The Finally block still runs when an error is rethrown, so the caller's
            ' pOutSTaxVoucherInfo gets the '¥' replacement on every path. In the example, the
            ' string starts 0^0^0^802.
            Throw LANVOVEXError(ex, "GetServicetaxNew", gModuleName)
        Finally
            'replacing old ¥ with revised service commission for Proper installment cumulative STAX creation
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
            GetServicetaxNew = mTotSTaxAmt
            rsData = Nothing
            objdSTaxPatterns = Nothing
        End Try
    End Function

End Class
