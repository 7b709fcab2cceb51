' Applies interest for a range of account types. It walks every branch/account-type parameter row
' and, for each row, loads the matching accounts into rsAcMst, runs the fApply* routines, posts
' aggregate entries, then writes each account's detail row and master update. State is shared
' through class fields rather than parameters: objDInt, rsAcTypeBr, rsAcType, drAcType, rsAcMst,
' the vnBr* totals and the Chk* flags are set here and read by the called routines. After all rows
' are done, the apply dates for the account range are stamped and fDistributeIntInMultiAc runs
' once. Any exception is rethrown wrapped with this method's name.
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bIntApply
    Inherits BusinessCommon

    ''' <summary>
    ''' pFromAcType and pToAcType narrow the parameter rows only in a normal run. A day-begin run
    ''' (blnCallFromDayBeginForLoanInt True) loads loan account types instead and takes pDateTime
    ''' from pWorkingDate. pLastWorkDate is only used by the EMI account query.
    ''' </summary>
    Public Function fBrAcTypeWise(ByVal pFromAcType As Integer, ByVal pToAcType As Integer, Optional ByVal pCurrencyCode As String = "", Optional ByVal blnCallFromDayBeginForLoanInt As Boolean = False, Optional ByVal pWorkingDate As DateTime = #12:00:00 AM#, Optional ByVal pLastWorkDate As DateTime = #12:00:00 AM#)
        Dim strMsg As String = ""
        Try
            Dim bankNature As BankNatureEnum = getBankNature()
            Dim pDateTime As DateTime
            Dim BatchNumber As Integer
            Dim strTODMsg As String
            Dim arrDr() As DataRow
            ' The new data object is kept in the class field objDInt, so the fApply* routines and
            ' later calls work through this same instance.
            objDInt = New CBSData.dIntCalc
            Dim dsForIntApplication As DataSet
            ' A normal run filters parameter rows by account number, branch and type range.
            ' Day-begin runs take loan account types, using the EMI variant when mvarIsForEMIInt
            ' is set, and that variant is restricted by mtmpEMItable.
            If blnCallFromDayBeginForLoanInt = False Then
                dsForIntApplication = objDInt.gDataSetForIntApplication(pDateTime, txtFromAcNo, txtToAcNo, txtFromBr, txtToBr, pFromAcType, pToAcType, pCurrencyCode, mvarBasetype)
            Else
                If mvarIsForEMIInt Then
                    dsForIntApplication = objDInt.gDataSetForActypeAndAcTypeBrParameterForEMI(BaseTypeEnum.LoanAccounts, mtmpEMItable)
                    pDateTime = pWorkingDate
                Else
                    dsForIntApplication = objDInt.gDataSetForActypeAndAcTypeBrParameter(BaseTypeEnum.LoanAccounts)
                    pDateTime = pWorkingDate
                End If
            End If
            ' Both tables are read by name from the returned dataset, so the data layer must
            ' supply "AccountTypeBrParam" and "AccountType".
            If Not dsForIntApplication Is Nothing Then
                rsAcTypeBr = dsForIntApplication.Tables("AccountTypeBrParam")
                rsAcType = dsForIntApplication.Tables("AccountType")
            End If
            ' Appending "" turns a missing setting into an empty string, so ToUpper cannot fail.
            ' Only a case-insensitive match of one configured short name sets blnTotalPrinfromSch.
            Dim strBankName As String = System.Configuration.ConfigurationManager.AppSettings("BankShortName") & ""
            If strBankName.ToUpper = "VALVATIA" Then
                blnTotalPrinfromSch = True
            Else
                blnTotalPrinfromSch = False
            End If
            ' Each row is one branch and account-type pair with its currency. Everything down to
            ' the acknowledgement repeats per pair.
            For Each dr In rsAcTypeBr.Rows
                ' The branch totals are reset per pair, so the acknowledgement written for this
                ' pair carries only its own amounts.
                vnBrNormalDr = 0
                vnBrNormalCr = 0
                vnBrTaxAmount = 0
                vnBrPenal = 0
                vnBrFLDSI = 0
                vnBrAccum = 0
                vnBrInd7 = 0
                vnBrInd7NPA = 0
                vnBrInd7Penal = 0
                vnBrAccumCr = 0
                vnBrInd7Cr = 0
                Dim dblOldDebit As Decimal = 0
                vnBrNormalAgCl = 0
                drAcType = Nothing
                ' Only the first account type matching code and currency is used. The pair
                ' is skipped if none matches.
                arrDr = rsAcType.Select("code = " & dr("code") & " and currencycode = '" & dr("currencycode") & "'")
                If arrDr.Length > 0 Then
                    drAcType = arrDr(0)
                Else
                    Continue For
                End If
                ' The pair's currency is kept in a class field for the routines called below.
                mVarCurrencyCode = dr("currencycode")

                ' EMI runs use the EMI account query. Otherwise base type 5 passes True as the
                ' first of the two trailing flags and all other base types pass False.
                If mvarIsForEMIInt Then
                    rsAcMst = objDInt.gDataTableForAcMstIntApplForEMI(txtFromAcNo, txtToAcNo, dr("BranchCode"), dr("Code"), pCurrencyCode, pLastWorkDate, pWorkingDate, mtmpEMItable)
                Else
                    If drAcType("BaseType") = 5 Then
                        rsAcMst = objDInt.gDataTableForAcMstIntAppl(txtFromAcNo, txtToAcNo, dr("BranchCode"), dr("Code"), pCurrencyCode, blnCallFromDayBeginForLoanInt, pWorkingDate, True, True)
                    Else
                        rsAcMst = objDInt.gDataTableForAcMstIntAppl(txtFromAcNo, txtToAcNo, dr("BranchCode"), dr("Code"), pCurrencyCode, blnCallFromDayBeginForLoanInt, pWorkingDate, False, True)
                    End If
                End If
                ' IFDS banks and prematurecompounded types get extra columns. The per-account loop
                ' later reads Old7Int, DrAppliedAmt and PnlAppliedAmt from them, and IFDS branch
                ' totals are summed from them. Old7Int has no declared type, while the other two
                ' are Decimal.
                If bankNature = BankNatureEnum.IFDS Or Val(drAcType("prematurecompounded") & "") = 1 Then
                    rsAcMst.Columns.Add("Old7Int")
                    rsAcMst.Columns.Add("DrAppliedAmt", GetType(Decimal))
                    rsAcMst.Columns.Add("PnlAppliedAmt", GetType(Decimal))
                End If

                ' A pair with no accounts jumps to ContinueLoan. That skips all fApply* calls, the
                ' aggregate posting and the per-account updates, but the acknowledgement check and
                ' per-pair cleanup still run.
                If rsAcMst Is Nothing OrElse rsAcMst.Rows.Count = 0 Then
                    GoTo ContinueLoan
                End If

                ' blnIsActypeAgainstBorrow is set again for every pair. For non-EVBEFEN banks it
                ' is always False.
                If bankNature = BankNatureEnum.EVBEFEN Then
                    Dim objDActtype As New Solroza.Banking.CBS.CBSData.dAccountType
                    blnIsActypeAgainstBorrow = objDActtype.IsActypeAgainsBorrower(Val(drAcType("code") & ""))
                Else
                    blnIsActypeAgainstBorrow = False
                End If

                ' DoEvents pumps the Windows message queue so the calling form keeps repainting
                ' during this long loop. The loop therefore runs on the UI thread.
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                ' A non-zero PrematureAllow value is handed to the normal debit routine and also
                ' suppresses penal application below.
                Dim iPremature As Int16
                iPremature = Val(drAcType("PrematureAllow") & "")

                ' BankingMethod is honoured only for base type 2 in a normal, non-EMI run. Every
                ' other case forces 0, which keeps credit interest on fApplyNormalCr.
                If drAcType("basetype") = 2 And blnCallFromDayBeginForLoanInt = False And mvarIsForEMIInt = False Then
                    mvarBankingMethod = Val(drAcType("BankingMethod") & "")
                Else
                    mvarBankingMethod = 0
                End If

                ' The routines run in a fixed order: normal debit, credit, penal, FLDSIQ,
                ' accumulated, Ind7, credit accumulated and Ind7, credit tax, against clearing.
                ' All of them finish before the aggregate posting and before the per-account loop
                ' reads columns such as DrInterest and CrInterest.
                If ChkApplyDrInt = 1 Then fApplyNormalDr(iPremature)
                If ChkApplyCrInt = 1 Then
                    If drAcType("basetype") = 2 And mvarBankingMethod <> 0 Then
                        fApplyNormalCrIslamic()
                    Else
                        fApplyNormalCr()
                    End If
                End If
                If ChkApplyPnlInt = 1 And iPremature = 0 Then fApplyPenalDr()


                ' fApplyFLDSIQDr runs for every pair whatever the Chk* flags are.
                fApplyFLDSIQDr()
                If ChkApplyDrInt = 1 Then
                    If bankNature = BankNatureEnum.EVBEFEN Then
                        fApplyAccumEVBEFEN()
                    Else
                        fApplyAccum()
                    End If
                    '---------------------------
                    Dim objDLoanType As New CBSData.dLoanAccountTypePara
                    ' The receivable-party check is made per code and currency. When it is true,
                    ' or the bank is CBD or GMS, Ind7 is skipped while blnApplyAtTimeTrn is set.
                    ' For example, GMS with blnApplyAtTimeTrn True skips it, while another bank
                    ' with blnIs40 False always runs it.
                    Dim blnIs40 As Boolean = objDLoanType.IsReceivablePartyDebit(CInt(dr("code")), CStr(dr("currencycode")))
                    objDLoanType = Nothing
                    If bankNature = BankNatureEnum.CBD OrElse bankNature = BankNatureEnum.GMS OrElse blnIs40 = True Then
                        If Not blnApplyAtTimeTrn Then
                            fApplyInd7()
                        End If
                    Else
                        fApplyInd7()
                    End If
                    '-------------------------------
                End If
                If ChkApplyCrInt = 1 Then
                    fApplyAccumCr()
                    fApplyInd7Cr()
                End If
                If ChkApplyCrInt = 1 Then fApplyTaxOnCrInt()
                If ChkApplyAgClInt = 1 Then fApplyNormalAgCl()


                ' For IFDS the branch debit and penal totals are replaced by sums of the
                ' per-account applied columns. If every value is null, Compute gives DBNull,
                ' ToString gives "" and Val gives 0.
                If bankNature = BankNatureEnum.IFDS Then
                    vnBrNormalDr = Val(rsAcMst.Compute("SUM(DrAppliedAmt)", "").ToString)
                    vnBrPenal = Val(rsAcMst.Compute("SUM(PnlAppliedAmt)", "").ToString)
                End If
                '====================== Post aggregrate entries in GL, Currency and Daily Transaction
                sPostAggAcEntry()
                ' Progress text goes to listeners only through the InfoMsg event.
                strMsg = "Aggregriate Entries Completed"
                RaiseEvent InfoMsg(strMsg)

                ' A null minimum becomes 0, so the floor below then raises no non-negative debit.
                Dim MinDebitToApply As Decimal = IIf(IsDBNull(dr("MinDebitInterestTocharge")), 0, dr("MinDebitInterestTocharge"))
                For Each drAcMst In rsAcMst.Rows
                    ' Null indicators read as 0, which matches none of the 1, 2 or 9 cases tested
                    ' later.
                    Dim intIndDr As Int16 = IIf(IsDBNull(drAcMst("InterestIndDr")), 0, drAcMst("InterestIndDr"))
                    Dim intIndCr As Int16 = IIf(IsDBNull(drAcMst("InterestIndCr")), 0, drAcMst("InterestIndCr"))
                    Dim intIndPnl As Int16 = IIf(IsDBNull(drAcMst("InterestIndPenal")), 0, drAcMst("InterestIndPenal"))
                    Dim PenalOnNPA As Int16 = IIf(IsDBNull(drAcMst("PenalOnNPA")), 0, drAcMst("PenalOnNPA"))
                    strMsg = "Final Update : " & drAcMst("AcNo") & " - " & drAcMst("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(drAcMst("CurrencyCode")), "", drAcMst("CurrencyCode"))
                    RaiseEvent InfoMsg(strMsg)
                    Dim CrIntApplDt As DateTime
                    ' #12:00:00 AM# is the default DateTime value. Here it serves as the "no date"
                    ' marker that is tested again when the apply date is chosen.
                    If IsDBNull(drAcMst("CrInterestApplDate")) Then CrIntApplDt = #12:00:00 AM# Else CrIntApplDt = drAcMst("CrInterestApplDate")

                    Dim CrInt As Decimal = IIf(IsDBNull(drAcMst("CrInterest")), 0, drAcMst("CrInterest"))
                    Dim DrIntApplDt As DateTime
                    If IsDBNull(drAcMst("DrInterestApplDate")) Then
                        DrIntApplDt = #12:00:00 AM#
                    Else
                        DrIntApplDt = drAcMst("DrInterestApplDate")
                    End If

                    Dim DrInt As Decimal = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                    ' Worked case with a minimum of 50. A DrInt of 20 becomes 50 for every bank. A
                    ' DrInt of 0 stays 0 for CBD but becomes 50 for all other banks.
                    If DrInt < MinDebitToApply Then
                        If bankNature = BankNatureEnum.CBD Then
                            If DrInt <> 0 Then
                                DrInt = MinDebitToApply
                            End If
                        Else
                            DrInt = MinDebitToApply
                        End If
                    End If

                    Dim PnlInt As Decimal = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                    ' The penal minimum applies only to EVBEFEN and only to non-zero penal.
                    If PnlInt < MinDebitToApply And bankNature = BankNatureEnum.EVBEFEN Then
                        If PnlInt <> 0 Then
                            PnlInt = MinDebitToApply
                        End If
                    End If

                    Dim AgClgIntdt As DateTime
                    If IsDBNull(drAcMst("AgClgInterestApplDate")) Then
                        AgClgIntdt = #12:00:00 AM#
                    Else
                        AgClgIntdt = drAcMst("AgClgInterestApplDate")
                    End If

                    Dim AgClgInt As Decimal = IIf(IsDBNull(drAcMst("AgClgInterest")), 0, drAcMst("AgClgInterest"))
                    Dim AccuInt As Decimal = IIf(IsDBNull(drAcMst("AccumulatedInt")), 0, drAcMst("AccumulatedInt"))
                    ' Loan details for base type 5 are updated before the detail row is written.
                    ' These calls read DrInterest straight from the row, so the minimum floor
                    ' applied to DrInt above does not reach them. For indicators 1 or 2, only GMS
                    ' makes the call.
                    If Val(drAcType("BaseType") & "") = 5 Then
                        If bankNature = BankNatureEnum.IFDS AndAlso (Val(drAcMst("DrAppliedAmt").ToString) > 0 Or Val(drAcMst("PnlAppliedAmt").ToString) > 0) Then
                            UpdateLoanDetails(drAcMst("BranchCode"), drAcMst("AcNo"), Val(drAcMst("DrAppliedAmt").ToString), Val(drAcMst("PnlAppliedAmt").ToString), Nothing)
                        ElseIf intIndDr = 1 Or intIndDr = 2 Then
                            If bankNature = BankNatureEnum.GMS Then
                                UpdateLoanDetails(drAcMst("BranchCode"), drAcMst("AcNo"), IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest")), IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest")), Nothing)
                            End If
                        ElseIf ChkApplyPnlInt = 1 Then
                            UpdateLoanDetails(drAcMst("BranchCode"), drAcMst("AcNo"), Val(drAcMst("DrInterest") & ""), IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest")), Nothing)
                        Else
                            UpdateLoanDetails(drAcMst("BranchCode"), drAcMst("AcNo"), Val(drAcMst("DrInterest") & ""), 0, Nothing)
                        End If
                    End If

                    ' The period start is the debit apply date if set, else the credit apply date,
                    ' else the marker. For example, a null debit date and a credit date of March
                    ' 31 give March 31.
                    Dim IntApplyDt As DateTime
                    If DrIntApplDt <> #12:00:00 AM# Then
                        IntApplyDt = DrIntApplDt
                    End If
                    If CrIntApplDt <> #12:00:00 AM# And IntApplyDt = #12:00:00 AM# Then
                        IntApplyDt = CrIntApplDt
                    End If

                    Dim FLDSIQCrInt As Decimal = IIf(IsDBNull(drAcMst("FLDSIQInterest")), 0, drAcMst("FLDSIQInterest"))
                    ' Ind7 and the amounts below are read before any folding, so the detail row
                    ' records the pending amounts as they stood.
                    Dim Ind7 As Decimal
                    ' Quasanex accounts with NPA code above 1 take Ind7 from npainterest
                    ' instead of InterestInd7.
                    If bankNature = BankNatureEnum.Quasanex And Val(drAcMst("NPACODE") & "") > 1 Then
                        Ind7 = IIf(IsDBNull(drAcMst("npainterest")), 0, drAcMst("npainterest"))
                    Else
                        Ind7 = IIf(IsDBNull(drAcMst("InterestInd7")), 0, drAcMst("InterestInd7"))
                    End If
                    Dim TaxOnDrInt As Decimal = IIf(IsDBNull(drAcMst("TaxOnDrInt")), 0, drAcMst("TaxOnDrInt"))
                    Dim dblTaxOnCrInt As Decimal = IIf(IsDBNull(drAcMst("TaxOnCrInt")), 0, drAcMst("TaxOnCrInt"))
                    Dim PenalInterestInd7 As Decimal = IIf(IsDBNull(drAcMst("PenalInterestInd7")), 0, drAcMst("PenalInterestInd7"))
                    Dim SilentInterest As Decimal = IIf(IsDBNull(drAcMst("silentinterest")), 0, drAcMst("silentinterest"))

                    ' Detail rows are routed three ways: EVBEFEN date rules, a stored-procedure
                    ' insert on SQL Server, or the direct insert. Outside EVBEFEN the period
                    ' always ends on ApplyDate.
                    If ChkApplyDrInt = 1 Then
                        If bankNature = BankNatureEnum.EVBEFEN Then
                            Dim objDAccounts As New CBSData.dAccounts
                            ' The opening date comes back as Object and is compared directly with
                            ' IntApplyDt.
                            Dim dblacOpeningDate As Object = objDAccounts.GetAcOpeningDate(drAcMst("AcNo"))
                            ' Under EVBEFEN, an account opened on its last application date
                            ' starts its detail period on that date. Otherwise the period
                            ' starts the next day, because the last application date was
                            ' already covered. The end date is IntToDate when it holds a date,
                            ' else ApplyDate.
                            If dblacOpeningDate = IntApplyDt Then
                                If IsDate(drAcMst("IntToDate")) = True Then
                                    objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt, drAcMst("IntToDate"), CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                                Else
                                    objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt, ApplyDate, CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                                End If
                            Else
                                If IsDate(drAcMst("IntToDate")) = True Then
                                    objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt.AddDays(1), drAcMst("IntToDate"), CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                                Else
                                    objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt.AddDays(1), ApplyDate, CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                                End If
                            End If
                        ElseIf objDInt.DBType = DataBaseTypeEnum.SQLSERVER Then
                            objDInt.InsertIntApplDtl_FromIntApply_Through_SP(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt, ApplyDate, CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                        Else
                            objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt, ApplyDate, CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)

                        End If
                        ' Base types 4 and 5 also copy the account row to the interest master,
                        ' using pDateTime. In a day-begin run pDateTime is the working date.
                        If drAcMst("BaseType") = 4 Or drAcMst("BaseType") = 5 Then
                            fTrsfDataToInterestMaster(drAcMst, pDateTime)
                        End If
                    Else
                        ' Without debit application the detail row still goes through the direct
                        ' insert, whatever the database type or bank.
                        objDInt.InsertIntApplDtl_FromIntApply(drAcMst("Acno"), drAcMst("BranchCode"), ApplyDate, IntApplyDt, ApplyDate, CrInt, DrInt, PnlInt, AgClgInt, FLDSIQCrInt, AccuInt, Ind7, intIndDr, intIndCr, intIndPnl, dblTaxOnCrInt, TaxOnDrInt)
                        If drAcMst("BaseType") = 4 Or drAcMst("BaseType") = 5 Then
                            fTrsfDataToInterestMaster(drAcMst, pDateTime)
                        End If
                    End If

                    ' Once the detail row is written, pending debit is folded in. Indicator 1
                    ' goes into accumulated interest (silent interest for EVBEFEN base type 5) as an absolute
                    ' value, and indicator 2 goes into Ind7. For example, AccuInt 100 + DrInt
                    ' 40 + PnlInt 10 gives 150. The pending fields are then zeroed so the
                    ' account master stores nothing outstanding.
                    If ChkApplyDrInt = 1 Then
                        ' The debit apply date moves to ApplyDate only here, so the master keeps
                        ' its old debit date when debit interest is not applied.
                        DrIntApplDt = ApplyDate
                        If Not IsDBNull(drAcMst("InterestIndDr")) Then
                            If drAcMst("InterestIndDr") = 1 Then
                                If bankNature = BankNatureEnum.EVBEFEN AndAlso drAcMst("BaseType") = 5 Then
                                    SilentInterest = SilentInterest + DrInt + PnlInt
                                    SilentInterest = Math.Abs(SilentInterest)
                                Else
                                    AccuInt = AccuInt + DrInt + PnlInt
                                    AccuInt = Math.Abs(AccuInt)
                                End If
                            End If

                            'Premature loan reduction of interest
                            If bankNature = BankNatureEnum.IFDS And drAcMst("BaseType") = 4 And Val(drAcMst("npacode").ToString) <= 4 Then
                                If drAcMst("InterestIndDr") = 2 And Val(drAcMst("Old7Int") & "") <> 0 Then
                                    If PenalOnNPA = 0 Then
                                        Dim rNo As Integer
                                        ' The rounding digits come from the parameter row's
                                        ' DebitInterestRoundOff, with null read as 0.
                                        rNo = Convert.ToInt32(CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff"))))
                                        Ind7 = Ind7 + PnlInt + RoundOff(Val(drAcMst("Old7Int") & ""), rNo)
                                    Else
                                        Ind7 = Ind7 + DrInt
                                        PenalInterestInd7 = PenalInterestInd7 + PnlInt
                                    End If
                                End If

                            ElseIf Val(drAcType("prematurecompounded") & "") = 1 And Val(drAcMst("npacode").ToString) < 2 And bankNature <> BankNatureEnum.IFINB Then
                                If drAcMst("InterestIndDr") = 2 And Val(drAcMst("Old7Int") & "") <> 0 Then
                                    If PenalOnNPA = 0 Then
                                        Ind7 = Ind7 + PnlInt + Val(drAcMst("Old7Int") & "")
                                    Else
                                        Ind7 = Ind7 + DrInt
                                        PenalInterestInd7 = PenalInterestInd7 + PnlInt
                                    End If
                                End If

                            ElseIf drAcMst("InterestIndDr") = 2 Then
                                If PenalOnNPA = 0 Then
                                    Ind7 = Ind7 + DrInt + PnlInt
                                Else
                                    Ind7 = Ind7 + DrInt
                                    PenalInterestInd7 = PenalInterestInd7 + PnlInt
                                End If
                            End If
                        End If
                        ' A TOD check runs only when debit plus penal is positive and the
                        ' indicator is not 2. For example, DrInt 30 and PnlInt 0 passes 30.
                        ' strTODMsg only receives output.
                        If DrInt + PnlInt > 0 Then
                            If Val(drAcMst("InterestIndDr") & "") <> 2 Then
                                CheckAndGenerateTODEntryAtInterestApply(True, lngDailyAuto, drAcMst("BranchCode"), ApplyDate, drAcMst("Acno"), TransactionNatureEnum.Interest_Payable, DrInt + PnlInt, OperatorID, mvarEntryNode, strTODMsg)
                            End If
                        End If
                        ' Pending debit, penal and debit tax are zeroed after folding, so the
                        ' master update stores no outstanding amount for them.
                        DrInt = 0
                        PnlInt = 0
                        TaxOnDrInt = 0
                    End If
                    ' Against-clearing and credit amounts are cleared the same way only when their
                    ' own flag is set. Otherwise the values read from the row are written back
                    ' unchanged.
                    If ChkApplyAgClInt = 1 Then
                        AgClgIntdt = ApplyDate
                        AgClgInt = 0
                    End If
                    If ChkApplyCrInt = 1 Then
                        CrIntApplDt = ApplyDate
                        CrInt = 0
                        dblTaxOnCrInt = 0
                    End If
                    ' Loans of base type 4 or 5 with indicator 9 get no account master update at
                    ' all.
                    If Val(drAcMst("InterestIndDr") & "") = 9 And (drAcMst("BaseType") = 5 Or drAcMst("BaseType") = 4) Then
                    ElseIf bankNature = BankNatureEnum.Norvirex AndAlso PenalInterestInd7 <> 0 Then
                        ' Norvirex with a non-zero PenalInterestInd7 is the only call that passes
                        ' the row's BaseType. All other calls pass 0 in that place.
                        objDInt.UpdateAccountMstWhileIntApply(drAcMst("Acno"), DrIntApplDt, DrInt, CrIntApplDt, CrInt, PnlInt, AgClgIntdt, AgClgInt, AccuInt, Ind7, dblTaxOnCrInt, TaxOnDrInt, PenalInterestInd7, drAcMst("BaseType"), 0, False)
                    Else
                        ' ind becomes 1 only for EVBEFEN accounts with indicator 1. Together with
                        ' base type 5, this selects the SilentInterest call.
                        Dim ind As Integer = 0
                        If bankNature = BankNatureEnum.EVBEFEN Then
                            If Val(drAcMst("InterestIndDr") & "") = 1 Then
                                ind = 1
                            End If
                        End If
                        ' Only EVBEFEN loans with indicator 1 pass SilentInterest, since that is
                        ' where their folded debit was kept.
                        If ind <> 0 And drAcMst("BaseType") = 5 AndAlso intIndDr = 1 Then
                            objDInt.UpdateAccountMstWhileIntApply(drAcMst("Acno"), DrIntApplDt, DrInt, CrIntApplDt, CrInt, PnlInt, AgClgIntdt, AgClgInt, AccuInt, Ind7, dblTaxOnCrInt, TaxOnDrInt, PenalInterestInd7, 0, SilentInterest, False)
                        ElseIf bankNature = BankNatureEnum.CBD OrElse bankNature = BankNatureEnum.GMS Then
                            If Not blnApplyAtTimeTrn Then
                                objDInt.UpdateAccountMstWhileIntApply(drAcMst("Acno"), DrIntApplDt, DrInt, CrIntApplDt, CrInt, PnlInt, AgClgIntdt, AgClgInt, AccuInt, Ind7, dblTaxOnCrInt, TaxOnDrInt, PenalInterestInd7, 0, 0, False)
                            End If
                        ElseIf bankNature = BankNatureEnum.Quasanex AndAlso Val(drAcMst("NPACODE") & "") > 1 Then
                            ' The True flag mirrors the use of npainterest for Quasanex NPA
                            ' accounts.
                            objDInt.UpdateAccountMstWhileIntApply(drAcMst("Acno"), DrIntApplDt, DrInt, CrIntApplDt, CrInt, PnlInt, AgClgIntdt, AgClgInt, AccuInt, Ind7, dblTaxOnCrInt, TaxOnDrInt, PenalInterestInd7, 0, 0, True)
                        Else
                            objDInt.UpdateAccountMstWhileIntApply(drAcMst("Acno"), DrIntApplDt, DrInt, CrIntApplDt, CrInt, PnlInt, AgClgIntdt, AgClgInt, AccuInt, Ind7, dblTaxOnCrInt, TaxOnDrInt, PenalInterestInd7, 0, 0, False)
                        End If
                    End If
                    ' Ind7 loan details are always written as absolute values. Norvirex and
                    ' EVBEFEN pass ApplyDate, the others pass Nothing.
                    If ChkApplyDrInt = 1 Or ChkApplyPnlInt = 1 Then
                        ' Indicator 2 loans write Ind7 and penal Ind7. EVBEFEN indicator 1 loans
                        ' write their silent interest, and no other account writes Ind7 loan
                        ' details here.
                        If Val(drAcMst("InterestIndDr") & "") = 2 And drAcMst("BaseType") = 5 Then
                            If bankNature = BankNatureEnum.Norvirex Then
                                objDInt.gUpdateLoanDetailIntInd7Details(drAcMst("AcNo"), Math.Abs(Ind7), Math.Abs(PenalInterestInd7), ApplyDate)
                            ElseIf bankNature = BankNatureEnum.CBD Or bankNature = BankNatureEnum.GMS Then
                                If Not blnApplyAtTimeTrn Then
                                    objDInt.gUpdateLoanDetailIntInd7Details(drAcMst("AcNo"), Math.Abs(Ind7), Math.Abs(PenalInterestInd7), Nothing)
                                End If
                            Else
                                objDInt.gUpdateLoanDetailIntInd7Details(drAcMst("AcNo"), Math.Abs(Ind7), Math.Abs(PenalInterestInd7), Nothing)
                            End If
                        ElseIf bankNature = BankNatureEnum.EVBEFEN And Val(drAcMst("InterestIndDr") & "") = 1 And drAcMst("BaseType") = 5 Then
                            objDInt.gUpdateLoanDetailIntInd7Details(drAcMst("AcNo"), Math.Abs(SilentInterest), 0, ApplyDate)
                        End If
                    End If
                Next
' ContinueLoan is reached both after the account loop and from an empty account set. In both cases
' rsAcMst.Rows.Count is 0 or more.
ContinueLoan:
                '-------------------------Update the ApplyStatus to True after Interest is applied and if no rows in ACMST
                If IntAppFrom > 0 Then
                    BatchNumber = 0
                    If Not objDailyTrans Is Nothing Then
                        BatchNumber = objDailyTrans.TDBatchNumber
                    End If

                    If BatchNumber > 0 Then
                        ' A single-account pair records that account's number. Otherwise 0 is
                        ' passed in its place.
                        If rsAcMst.Rows.Count = 1 Then
                            objDInt.IntertForIntApplAcknowledgement(dr("BranchCode"), dr("Code"), dr("currencycode"), ApplyDate, ChkApplyCrInt, ChkApplyDrInt, ChkApplyAgClInt, ChkApplyPnlInt, 0, 0, rsAcMst.Rows.Count, vnBrNormalDr + vnBrInd7 + vnBrInd7NPA, vnBrNormalCr + vnBrInd7Cr, vnBrNormalAgCl, vnBrPenal + vnBrInd7Penal, vnBrTaxAmount, 0, 0, 0, vnBrAccum, vnBrTaxOnDrInt, 0, BatchNumber, CInt(OperatorID), mVarWorkingDate, mvarEntryNode, IntAppFrom, SingleIntAppBranch, rsAcMst.Rows(0)("AcNo"))
                        Else
                            objDInt.IntertForIntApplAcknowledgement(dr("BranchCode"), dr("Code"), dr("currencycode"), ApplyDate, ChkApplyCrInt, ChkApplyDrInt, ChkApplyAgClInt, ChkApplyPnlInt, 0, 0, rsAcMst.Rows.Count, vnBrNormalDr + vnBrInd7 + vnBrInd7NPA, vnBrNormalCr + vnBrInd7Cr, vnBrNormalAgCl, vnBrPenal + vnBrInd7Penal, vnBrTaxAmount, 0, 0, 0, vnBrAccum, vnBrTaxOnDrInt, 0, BatchNumber, CInt(OperatorID), mVarWorkingDate, mvarEntryNode, IntAppFrom, SingleIntAppBranch, 0)
                        End If
                    End If
                End If

                ' Clearing objDailyTrans means a later pair reports a batch number only if the
                ' object is set again before its acknowledgement.
                objDailyTrans = Nothing
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
            Next
            ' After every pair is done, apply dates are stamped once over the whole account range,
            ' only for the debit, credit and against-clearing kinds that were enabled.
            objDInt.UpdateAccountmasterForIntApplyDate(ApplyDate, txtFromAcNo, txtToAcNo, (ChkApplyDrInt <> 0), (ChkApplyCrInt <> 0), (ChkApplyAgClInt <> 0))

            ' Distribution to multiple accounts runs once, after all pairs and the date stamp.
            fDistributeIntInMultiAc(0)

        Catch ex As Exception
            ' Every exception is wrapped with the method name and module name before rethrowing,
            ' so callers never see the raw exception type.
            Throw basGen.LANVOVEXError(ex, "fBrAcTypeWise", g_modName)
        End Try
    End Function
End Class
