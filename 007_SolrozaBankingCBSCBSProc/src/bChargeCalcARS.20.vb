' Works out periodic cheque-deposit charges and service tax for the charge-calculation business
' object. FChGForChequeDeposit picks a slab for a count of cheque deposits, prices it as a flat,
' block, per-unit or percentage charge with Fixed, Minimum and Maximum applied, and can log a
' detail row to rsFinalOutPut. GetServicetaxNew turns a commission amount into tax plus add-on
' taxes, and builds a "|"-separated, "^"-delimited voucher string that carries the GL accounts.
' GetBalanceForCashDepForClgTrans passes a balance query straight to the data layer.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Data
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Conversion
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns the charge for the slab matched by ChgBaseAmt, or 0 when no slab matches; pAmt only
    ''' reaches PrintList and takes no part in the arithmetic.
    ''' </summary>
    Private Function FChGForChequeDeposit(pAcNo As Double, pAmt As Decimal, pRsSlab As DataTable, pStartDt As Object, pEndDt As Object, pBaseType As Short, Optional pChgBaseType As Object = Nothing, Optional pBrGrade As Integer = 0, Optional pApplAmtType As Integer = 0, Optional pPLAcNo As Double = 0) As Decimal
        Dim pCharge As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim mBaseAmt As Double
        Dim ChgBaseAmt As Double
        Dim intRow As Short
        Dim objRow As DataRow
        Dim dChgCalc As dChargeCalc
        Try
            dChgCalc = New dChargeCalc
            ' A missing, DBNull or zero pChgBaseType makes the base the number of cheque deposits
            ' between pStartDt and pEndDt; any other value is used directly as the base.
            If IsNothing(pChgBaseType) Then
                ChgBaseAmt = FindNoOfChequeDeposit(pAcNo, pStartDt, pEndDt)
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                ChgBaseAmt = FindNoOfChequeDeposit(pAcNo, pStartDt, pEndDt) 'CASE WHEN CHANGE BASED ON MAX BAL SLAB
            Else
                ChgBaseAmt = pChgBaseType
            End If
            ' The result is read as a 1-based position, so every slab lookup below reads row
            ' intRow - 1; -1 means no slab, and pCharge stays at its default of 0.
            intRow = fFindSlabOnAmt(ChgBaseAmt, pEndDt, pRsSlab, True)

            If intRow <> -1 Then    'WHEN SLAB RECORD IS FOUND
                ' A positive Flat value wins outright: Fixed, Free, Minimum and Maximum are then
                ' ignored.
                If Not IsDBNull(pRsSlab.Rows(intRow - 1)("Flat")) AndAlso pRsSlab.Rows(intRow - 1)("Flat") > 0 Then    'FLAT
                    pCharge = pRsSlab.Rows(intRow - 1)("Flat")
                Else
                    If pRsSlab.Rows(intRow - 1)("BlockNo") > 0 Then 'BLOCKWISE
                        ' Block pricing divides the base into blocks and then removes Free blocks,
                        ' e.g. 25 deposits with BlockNo 10 and Free 1 give 2.5 - 1 = 1.5
                        ' chargeable blocks.
                        mBaseAmt = ChgBaseAmt / pRsSlab.Rows(intRow - 1)("BlockNo")
                        mBaseAmt = mBaseAmt - IIf(IsDBNull(pRsSlab.Rows(intRow - 1)("Free")), 0, pRsSlab.Rows(intRow - 1)("Free"))
                    Else
                        mBaseAmt = ChgBaseAmt
                        mBaseAmt = mBaseAmt - IIf(IsDBNull(pRsSlab.Rows(intRow - 1)("Free")), 0, pRsSlab.Rows(intRow - 1)("Free"))
                    End If
                    If pRsSlab.Rows(intRow - 1)("PerUnitCharge") > 0 Then
                        ' Per-unit pricing uses the full count, so Free is not deducted from it.
                        ' A later percentage or block charge overwrites this amount.
                        pCharge = ChgBaseAmt * IIf(IsDBNull(pRsSlab.Rows(intRow - 1)("PerUnitCharge")), 0, pRsSlab.Rows(intRow - 1)("PerUnitCharge"))
                    End If
                    ' When Free uses up the whole base, any per-unit amount above is returned as
                    ' it is, with no Fixed, Minimum or Maximum applied.
                    If mBaseAmt > 0 Then
                        If IsDBNull(pRsSlab.Rows(intRow - 1)("Percentage")) OrElse pRsSlab.Rows(intRow - 1)("Percentage") <= 0 Then
                            If pRsSlab.Rows(intRow - 1)("BlockNo") > 0 Then
                                ' With no Percentage and no BlockNo, pCharge keeps the per-unit
                                ' amount (or 0) before Fixed is added. Continuing the example, a
                                ' BlockCharge of 20 gives 1.5 * 20 = 30.
                                pCharge = ((mBaseAmt) * IIf(IsDBNull(pRsSlab.Rows(intRow - 1)("BlockCharge")), 0, pRsSlab.Rows(intRow - 1)("BlockCharge")))
                            End If
                        Else
                            ' Percentage applies to the base after Free, e.g. 25 deposits with
                            ' Free 5 at 10 percent give 20 * 10 / 100 = 2.
                            pCharge = (mBaseAmt * pRsSlab.Rows(intRow - 1)("Percentage")) / 100
                        End If
                        pCharge = pCharge + pRsSlab.Rows(intRow - 1)("Fixed")
                        mFixedAdded = pRsSlab.Rows(intRow - 1)("Fixed")
                        ' Only one clamp can apply, and a Minimum or Maximum of 0 means no limit.
                        ' In the block example, 30 + Fixed 5 = 35 rises to a Minimum of 50.
                        If pCharge < pRsSlab.Rows(intRow - 1)("Minimum") Then
                            If pRsSlab.Rows(intRow - 1)("Minimum") > 0 Then
                                pCharge = pRsSlab.Rows(intRow - 1)("Minimum")
                            End If
                        ElseIf pCharge > pRsSlab.Rows(intRow - 1)("Maximum") Then
                            If pRsSlab.Rows(intRow - 1)("Maximum") > 0 Then
                                pCharge = pRsSlab.Rows(intRow - 1)("Maximum")
                            End If
                        End If
                    End If
                End If
            End If         'SLAB RECORD NOT FOUND CONDITION
            ' In periodical mode each call prints a line and appends an output row, and the slab
            ' columns in both come from the first slab row, Rows(0), whichever slab was matched.
            If IsCalForPeriodical = 1 Then
                Call PrintList(pAcNo, mvarAcName, mvarOpDt, ChgBaseAmt, pAmt, pRsSlab.Rows(0)("Fixed"), pRsSlab.Rows(0)("Flat"), pCharge, pRsSlab.Rows(0)("PatternNo"), pRsSlab.Rows(0)("SubPatternNo"), pRsSlab.Rows(0)("Minimum"), pRsSlab.Rows(0)("Maximum"))
                With rsFinalOutPut
                    objRow = .NewRow
                    objRow("PatternNo") = pRsSlab.Rows(0)("PatternNo") & ""
                    objRow("SubPatternNo") = pRsSlab.Rows(0)("SubPatternNo") & ""
                    objRow("brGrade") = pBrGrade
                    objRow("ApplAmtType") = pApplAmtType
                    objRow("Acno") = pAcNo
                    objRow("PLAcNo") = pPLAcNo
                    objRow("ChargeDesc") = "Outward Clearing Transaction Charges For The Period Of " &
                                        MonthName(Month(CDate(Startdate))) & "-" & Year(CDate(Startdate))

                    objRow("ChargesNo") = 0
                    objRow("EffFrom") = pRsSlab.Rows(0)("EffFrom")
                    objRow("EffTo") = pRsSlab.Rows(0)("EffTo")
                    objRow("SlabFrom") = pRsSlab.Rows(0)("SlabFrom")
                    objRow("SlabTo") = pRsSlab.Rows(0)("SlabTo")
                    objRow("FlatCharge") = pRsSlab.Rows(0)("Flat")
                    objRow("Fixed") = pRsSlab.Rows(0)("Fixed")
                    ' CalculatedCharges is the final charge after any Minimum or Maximum clamp,
                    ' less any Fixed added to it.
                    objRow("CalculatedCharges") = pCharge - mFixedAdded
                    objRow("MinCharges") = pRsSlab.Rows(0)("Minimum")
                    objRow("MaxCharges") = pRsSlab.Rows(0)("Maximum")
                    objRow("FinalApplChg") = pCharge
                    .Rows.Add(objRow)
                    objRow = Nothing
                End With
            End If
            ' Errors are wrapped by LANVOVEXError with the method and module name and rethrown, so
            ' callers never get a partial charge.
            FChGForChequeDeposit = pCharge
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForChequeDeposit", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper: builds a dChargeCalc, returns its balance for the account, and wraps any error
    ''' the same way as the other methods.
    ''' </summary>
    Public Function GetBalanceForCashDepForClgTrans(pAcno As Decimal) As Decimal
        Dim pRetBalance As Decimal
        Dim pdChgCalc As dChargeCalc

        Try
            pdChgCalc = New dChargeCalc
            pRetBalance = pdChgCalc.GetBalanceForCashDepForClgTrans(pAcno)
            Return pRetBalance
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalanceForCashDepForClgTrans", gModuleName)
        Finally
            pdChgCalc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The return value and the final voucher string are both set in the Finally block, so every
    ''' Exit Function path returns whatever pRetSTax holds at that moment.
    ''' </summary>
    Public Function GetServicetaxNew(mTaxCode As Short, mTaxPatcode As Short, pRetPLAcno As Double, pWorkingDate As Object, pInOutComm_Chg As Decimal, ByRef pOutSTaxVoucherInfo As String, Optional ByRef pServiceTaxApplicable As Boolean = False,
                                 Optional lockerTrn As Short = 0, Optional mForReceivable As Boolean = False, Optional pSTaxAmt As Decimal = 0) As Decimal
        Dim mChargeAmt As Decimal, pRetSTax As Decimal, mServiceTaxGLAcno As Double
        Dim mSTaxAddOnAmt As Decimal, mFlat As Decimal, mPercentage As Single, mSAPercentage As Single
        Dim pRound As Decimal, mExmption As Single, mSAExmption As Single
        Dim objTaxMaster As bsTaxMaster
        Dim pdSTaxAddOns As dSTaxAddOns, pDSTaxPatterns As dSTaxPatterns
        Dim pListSTaxAddOns As DataTable
        Dim ObjRowServ As DataRow
        Dim pListSTaxPatterns As DataTable
        Dim ObjRowaddon As DataRow
        Try
            ' For bank nature 20 the older GetServicetax does all the work. The Finally block
            ' still runs and replaces "¥" in the voucher string it returns.
            If GetBankNature() = 20 Then
                'Service tax applicable for credit interest,if any charges has to be collected
                'Then service tax should be applied on these charges.
                'If there no interest to be credited and there amy collection charges
                'vice versa is true
                pRetSTax = GetServicetax(mTaxCode, mTaxPatcode, pRetPLAcno, pWorkingDate, pInOutComm_Chg, pOutSTaxVoucherInfo, pServiceTaxApplicable, lockerTrn, mForReceivable, pSTaxAmt)
                Exit Function
            End If
            pRetSTax = 0
            mChargeAmt = 0
            pOutSTaxVoucherInfo = ""
            ' The applicable flag is set to True before any pattern is checked, so it stays True
            ' even when the result is 0.
            pServiceTaxApplicable = True
            pDSTaxPatterns = New dSTaxPatterns
            pListSTaxPatterns = pDSTaxPatterns.GetListByTaxCode_PatternCode(mTaxCode, mTaxPatcode)
            ' With no pattern rows the method returns 0 and an empty voucher string.
            If pListSTaxPatterns.Rows.Count = 0 Then
                Exit Function
            End If
            For Each ObjRowServ In pListSTaxPatterns.Rows
                ' Rows with a DBNull ValidTo are skipped. Only the first row still valid on
                ' pWorkingDate whose FromRs to ToRs range contains the commission is used, because
                ' every path through it leaves the loop.
                If Not IsDBNull(ObjRowServ.Item("ValidTo")) Then
                    If ObjRowServ.Item("ValidTo") >= pWorkingDate And ObjRowServ.Item("ToRs") >= pInOutComm_Chg And
                        ObjRowServ.Item("FromRs") <= pInOutComm_Chg = True Then
                        mFlat = IIf(IsDBNull(ObjRowServ.Item("Flat")), 0, ObjRowServ.Item("Flat"))
                        mPercentage = IIf(IsDBNull(ObjRowServ.Item("Percentage")), 0, ObjRowServ.Item("Percentage"))
                        pRound = IIf(IsDBNull(ObjRowServ.Item("Round")), 0, ObjRowServ.Item("Round"))
                        mExmption = IIf(IsDBNull(ObjRowServ.Item("Exemption")), 0, ObjRowServ.Item("Exemption"))
                        ' A positive Flat gives a fixed tax. Otherwise a zero Percentage ends the
                        ' method at once with 0 tax and no voucher lines.
                        If mFlat > 0 Then
                            'Service tax should be flat Rs
                            mChargeAmt = mFlat
                        Else
                            'Service tax should be Percentage wise
                            If mPercentage = 0 Then
                                mChargeAmt = 0
                                pRetSTax = 0
                                Exit Function
                            End If
                            mChargeAmt = (pInOutComm_Chg * mPercentage) / 100
                        End If
                        If mExmption > 0 Then
                            ' Exemption is a percentage taken off the tax, e.g. 12 percent of 1000
                            ' is 120, and a 25 percent exemption leaves 90.
                            mChargeAmt = mChargeAmt - (mChargeAmt * mExmption) / 100
                        End If
                        If pRound = 0 Then
                            ' With no Round value the tax is cut to two decimals, never rounded
                            ' up, e.g. 12.349 becomes 12.34.
                            mChargeAmt = Int(mChargeAmt * 100) / 100
                        Else
                            mChargeAmt = AmountRoundOff(mChargeAmt, pRound)
                        End If
                        ' For locker transactions under bank nature 10, a positive pSTaxAmt
                        ' replaces the computed tax.
                        If lockerTrn = 1 And GetBankNature() = 10 Then
                            'The service tax was collected in before the SQ for a particular customer, for the same period
                            If pSTaxAmt > 0 Then
                                mChargeAmt = pSTaxAmt
                            End If
                        End If
                        pRetSTax = mChargeAmt
                        objTaxMaster = New bsTaxMaster
                        ' If the tax master record is not found, the GL account stays 0 in the
                        ' voucher line.
                        If objTaxMaster.GetRecord(mTaxCode) = True Then
                            If mForReceivable = True Then
                                mServiceTaxGLAcno = objTaxMaster.RecGlAcNo
                            Else
                                mServiceTaxGLAcno = objTaxMaster.GlAcNo
                            End If
                        End If
                        objTaxMaster = Nothing
                        If lockerTrn <> 1 Then
                            'THIS CONDITION IS ADDED ON 09/01/2009
                            'TOOK OUT THIS LINE BECAUSE, THE SERVICE TAX WAS INDEPENDENT OF COMMISSION CALCULATED.
                            'MADE SERVICE TAX TO BE CHARGED BASED ON THE TOTAL COMMISSON CHARGED.
                            pInOutComm_Chg = pInOutComm_Chg - mChargeAmt
                        End If
                        ' The first record holds the net-commission placeholder and the PL
                        ' account. The second holds the tax code, pattern, amount and tax GL
                        ' account.
                        pOutSTaxVoucherInfo = 0 & "^" & 0 & "^" & 0 & "^" & "¥" & "^" & 0 & "^" & pRetPLAcno & "|"
                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & mTaxCode & "^" & mTaxPatcode & "^" & 0 & "^" & IIf(pRound > 0, AmountRoundOff(mChargeAmt, pRound), mChargeAmt) & "^" & mServiceTaxGLAcno & "^" & pRetPLAcno & "|"
                        'ADD-ON CALCULTION
                        pdSTaxAddOns = New dSTaxAddOns
                        pListSTaxAddOns = pdSTaxAddOns.GetListByTax_PatternCode(mTaxCode, mTaxPatcode)
                        ' With no add-ons the loop exits here, and the Finally block returns the
                        ' tax alone.
                        If pListSTaxAddOns.Rows.Count = 0 Then Exit For
                        For Each ObjRowaddon In pListSTaxAddOns.Rows
                            mSTaxAddOnAmt = 0
                            mSAPercentage = IIf(IsDBNull(ObjRowaddon.Item("Rate")), 0, ObjRowaddon.Item("Rate"))
                            mSAExmption = IIf(IsDBNull(ObjRowaddon.Item("Exemption")), 0, ObjRowaddon.Item("Exemption"))
                            If mSAPercentage > 0 Then
                                ' Each add-on is a Rate percent of the tax, e.g. 2 percent of 90 =
                                ' 1.8.
                                mSTaxAddOnAmt = (mChargeAmt * mSAPercentage) / 100
                                If pRound = 0 Then
                                    mSTaxAddOnAmt = Int(mSTaxAddOnAmt * 100) / 100
                                Else
                                    mSTaxAddOnAmt = AmountRoundOff(mSTaxAddOnAmt, pRound)
                                End If
                            End If
                            If mSAExmption > 0 And mSAPercentage > 0 Then
                                ' The add-on exemption is worked from the unrounded add-on, e.g.
                                ' 1.8 - 1.8 * 50 / 100 = 0.9, and the result is rounded again.
                                mSTaxAddOnAmt = mSTaxAddOnAmt - ((mChargeAmt * mSAPercentage) / 100) * mSAExmption / 100
                            End If
                            If pRound = 0 Then
                                mSTaxAddOnAmt = Int(mSTaxAddOnAmt * 100) / 100
                            Else
                                mSTaxAddOnAmt = AmountRoundOff(mSTaxAddOnAmt, pRound)
                            End If
                            pRetSTax = pRetSTax + mSTaxAddOnAmt
                            If lockerTrn <> 1 Then pInOutComm_Chg = pInOutComm_Chg - mSTaxAddOnAmt
                            ' Add-ons are also taken out of the net commission, which is floored
                            ' at 0 so the placeholder is never negative.
                            If pInOutComm_Chg < 0 Then pInOutComm_Chg = 0
                            ' Only positive add-ons get a voucher line, using the add-on's own
                            ' receivable or normal GL account.
                            If mSTaxAddOnAmt > 0 Then
                                If mForReceivable = True Then
                                    mServiceTaxGLAcno = IIf(IsDBNull(ObjRowaddon.Item("RecGlAcNo")), 0, ObjRowaddon.Item("RecGlAcNo"))
                                Else
                                    mServiceTaxGLAcno = IIf(IsDBNull(ObjRowaddon.Item("GlAcNo")), 0, ObjRowaddon.Item("GlAcNo"))
                                End If
                                pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & ObjRowaddon.Item("TaxAddONItemCode") & "^" & mTaxPatcode & "^" & 0 & "^" & mSTaxAddOnAmt & "^" & mServiceTaxGLAcno & "^" & pRetPLAcno & "|"
                            End If
                        Next
                        ' The total of tax and add-ons is rounded once more when a Round value is
                        ' set.
                        If pRound > 0 Then
                            pRetSTax = AmountRoundOff(pRetSTax, pRound)
                        End If
                        Exit Function
                    End If
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServicetaxNew", gModuleName)
        Finally
            ' Every exit path, including the bank nature 20 path, gets "¥" replaced with the
            ' remaining commission.
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
            GetServicetaxNew = pRetSTax
            pListSTaxPatterns = Nothing
            pDSTaxPatterns = Nothing
        End Try
    End Function
End Class
