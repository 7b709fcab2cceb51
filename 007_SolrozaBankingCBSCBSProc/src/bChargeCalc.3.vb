' Works out the charge due on one account for one charge number and accumulates it into
' class-level totals and an output table rather than a return value. It first loads the account's
' charge setup row, then the slab table and the rule row for that setup's pattern and sub-pattern;
' each of the three is kept in a class-level cache table and re-read only when its key changes. It
' then checks that enough days have passed since the charge was last applied. Next it splits the
' span up to EndDate into windows according to the rule's Period, and for each window measures a
' quantity chosen by ApplyAmtType. It passes that quantity and the slabs to a calculator chosen by
' BaseType. It reads shared fields such as Startdate, EndDate, mvarOpDt, IsCalForPeriodical and
' rsFinalOutPut, which must be set up before it is called.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bChargeCalc
    Inherits BusinessCommon
	''' <summary>
	''' pSubPatNo is typed Object so it can arrive as DBNull; it is padded in place before use.
	''' pCalBasisValue replaces the rule's BaseType only for the days-below-minimum-balance
	''' calculator, and only when blnFollowBaseTypeRules is False.
	''' </summary>
	Private Function fCalculateChgForAcNo(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, ByVal pChargeNo As Integer, ByVal pChargeDesc As String, Optional ByVal blnFollowBaseTypeRules As Boolean = True, Optional ByVal pCalBasisValue As Object = Nothing, Optional ByVal pIsForChgCal As Boolean = False, Optional ByVal pActype As Short = 0, Optional ByVal pBrGrade As Short = 0, Optional ByVal mYearlyFolio As Integer = 0) As Object

        Dim mRecAcChg As dChargeCalc
        Try
            ' Reset first, so every early Exit Function below leaves the published per-account
            ' charge at zero.
            mvarChgForAcNo = 0
            mRecAcChg = New dChargeCalc
            Dim rsPatType, rsPatSubPat As DataTable
            Dim rsAcBrCharge As DataTable
            Dim mDays As Short
            Dim mBalanceForChgCal As Decimal
            Dim mPeriod As Short
            Dim mapplyLastAmtTypeFlg As Short
            Dim lnMods As Short
            Dim lnRegType As Short
            Dim dteLastApplDate As Object
            Dim dteFrom, dteDateMax As Object
            Dim dtPatDate As Date
            Dim vnIsDefault As Boolean
            Dim varToDate As Object
            Dim lnPeriodLength As Single
            Dim calBasisEnum As EnumClass.ChgCalcBasisEnum
            Dim varAcOpDate As Object
            Dim mChgForAcNo As Decimal
            Dim pYearlyFolio As Integer
            ' Reuse the setup table cached by the previous call only when it describes the same
            ' account type (the value Me(pAcNo) returns), the same charge number and the same
            ' branch grade. Otherwise rsAcBrCharge stays Nothing and is fetched below.
            If rsPatNoMain IsNot Nothing AndAlso rsPatNoMain.Rows.Count > 0 Then
                If pAcNo > 0 AndAlso rsPatNoMain.Rows(0)("acType") = Me(pAcNo) AndAlso rsPatNoMain.Rows(0)("chargesNo") = pChargeNo AndAlso Val(rsPatNoMain.Rows(0)("branchgrade").ToString) = pBrGrade Then
                    rsAcBrCharge = rsPatNoMain
                End If
            End If

            If rsAcBrCharge Is Nothing Then
                ' Cache miss: fetch the setup row, release the old cache and store a Copy. The
                ' cache then holds its own table, independent of the one used in the rest of this
                ' call.
                rsAcBrCharge = mRecAcChg.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, pBranchCode, pActype, pBrGrade)
                If rsPatNoMain IsNot Nothing Then
                    rsPatNoMain.Clear()
                    rsPatNoMain.Rows.Clear()
                    rsPatNoMain.Dispose()
                    rsPatNoMain = Nothing
                End If
                rsPatNoMain = rsAcBrCharge.Copy()
            End If
            ' With no setup row nothing is calculated, and the method falls through to Return
            ' Nothing with mvarChgForAcNo still 0.
            If Not rsAcBrCharge.Rows.Count = 0 Then
                ' A null PatternNo becomes "0", so the string comparisons against the cached
                ' pattern key below still work.
                Dim pPatNo As String = IIf(IsDBNull(rsAcBrCharge.Rows(0)("PatternNo")), "0", rsAcBrCharge.Rows(0)("PatternNo"))
                ' A null, blank or "0" sub-pattern is replaced by the default vcDefMstSubPatNo.
                If IsDBNull(pSubPatNo) OrElse Trim(pSubPatNo) = "" OrElse pSubPatNo = "0" Then
                    pSubPatNo = vcDefMstSubPatNo
                Else
                    ' The loop bounds are evaluated once, so this runs 3 - Len times and left-pads
                    ' to three characters. For example, "7" has Len 1, the loop runs for i = 3 and
                    ' 2, and the result is "007". A value already three or more characters long is
                    ' left unchanged.
                    For i As Object = 3 To Len(pSubPatNo) + 1 Step -1
                        pSubPatNo = "0" & pSubPatNo
                    Next i
                End If
                ' Runs again after both branches so the default sub-pattern is padded the same
                ' way; an already padded value passes through untouched.
                For i As Object = 3 To Len(pSubPatNo) + 1 Step -1
                    pSubPatNo = "0" & pSubPatNo
                Next i

                If rsCalSlabsMain IsNot Nothing Then
                    If rsCalSlabsMain.Rows.Count > 0 Then
                        ' The cached slab table's own pattern and sub-pattern are normalised
                        ' exactly like the incoming ones, so the equality test below compares like
                        ' with like.
                        pSubPatNoMain = rsCalSlabsMain.Rows(0)("SubPatternNo").ToString.Trim
                        vnPatnoMain = IIf(IsDBNull(rsCalSlabsMain.Rows(0)("PatternNo")), "0", rsCalSlabsMain.Rows(0)("PatternNo"))
                        If IsDBNull(pSubPatNoMain) Or Trim(pSubPatNoMain) = "" Or pSubPatNoMain = "0" Then
                            pSubPatNoMain = vcDefMstSubPatNo
                        Else
                            For i As Object = 3 To Len(pSubPatNoMain) + 1 Step -1
                                pSubPatNoMain = "0" & pSubPatNoMain
                            Next i
                        End If
                        For i As Object = 3 To Len(pSubPatNoMain) + 1 Step -1
                            pSubPatNoMain = "0" & pSubPatNoMain
                        Next i
                        ' Only an exact match on both the padded sub-pattern and the pattern lets
                        ' the cached slabs be reused.
                        If pSubPatNoMain = pSubPatNo And vnPatnoMain = pPatNo Then
                            rsPatSubPat = rsCalSlabsMain
                        End If

                    End If
                End If
                If rsPatSubPat Is Nothing Then
                    ' Cache miss: load fresh slabs and replace the slab cache with a copy.
                    rsPatSubPat = mRecAcChg.GetPatSubPatSlabs(pPatNo, pSubPatNo)
                    If rsCalSlabsMain IsNot Nothing Then
                        rsCalSlabsMain.Clear()
                        rsCalSlabsMain.Rows.Clear()
                        rsCalSlabsMain.Dispose()
                        rsCalSlabsMain = Nothing
                    End If
                    ' Blanking the cache keys makes the rule-cache test below fail, because the
                    ' padded pSubPatNo is never empty. So rules are always re-read whenever slabs
                    ' are.
                    pSubPatNoMain = ""
                    vnPatnoMain = ""
                    rsCalSlabsMain = rsPatSubPat.Copy()
                End If
                ' Publish the pattern and sub-pattern actually used, after defaulting and padding.
                SubPattern = pSubPatNo
                Pattern = pPatNo
                If rsCalRulesMain IsNot Nothing Then
                    If rsCalRulesMain.Rows.Count > 0 Then
                        ' The rule cache is keyed by the same pSubPatNoMain/vnPatnoMain pair as
                        ' the slab cache, so both caches are reused together or not at all.
                        If pSubPatNoMain = pSubPatNo And vnPatnoMain = pPatNo Then
                            rsPatType = rsCalRulesMain
                        End If
                    End If
                End If
                If rsPatType Is Nothing Then
                    ' Cache miss: load the rule row for this pattern and sub-pattern and keep a
                    ' copy as the new rule cache.
                    rsPatType = mRecAcChg.GetPatSubPatTypeRule(pPatNo, pSubPatNo, calBasisEnum, lnPeriodLength, lnMods, lnRegType)
                    If rsCalRulesMain IsNot Nothing Then
                        rsCalRulesMain.Clear()
                        rsCalRulesMain.Rows.Clear()
                        rsCalRulesMain.Dispose()
                        rsCalRulesMain = Nothing
                    End If
                    rsCalRulesMain = rsPatType.Copy()

                End If
                Dim mFrequencyCond As Boolean = True
                ' A charge is computed only when both a rule row and at least one slab row exist;
                ' otherwise the method ends with no charge.
                If rsPatType.Rows.Count <> 0 AndAlso rsPatSubPat.Rows.Count <> 0 Then

                    mapplyLastAmtTypeFlg = rsPatType.Rows(0)("ApplyAmtType")

                    If blnFollowBaseTypeRules = True Then
                        ' When base-type rules are followed, lnMods is taken from the rule's
                        ' BaseType column, overriding anything the rule lookup set.
                        lnMods = rsPatType.Rows(0)("BaseType")
                    End If
                    ' The start point is the setup row's LastApplDate when it holds a real date,
                    ' otherwise the class-level Startdate.
                    If Not IsDBNull(rsAcBrCharge.Rows(0)("LastApplDate")) And IsDate(rsAcBrCharge.Rows(0)("LastApplDate")) Then
                        dteLastApplDate = rsAcBrCharge.Rows(0)("LastApplDate")
                    Else
                        dteLastApplDate = Startdate
                    End If
                    ' If neither gives a date, the account opening date is used instead.
                    ' vnIsDefault records that it has already been read, so the single-voucher
                    ' branch below can skip a second read.
                    If IsDate(dteLastApplDate) = False Then
                        Dim objAc As New dAccounts
                        dtPatDate = objAc.GetAcOpeningDate(pAcNo)
                        vnIsDefault = True
                        ' No usable opening date: the running total mvarAcCloseTotalChg is zeroed
                        ' and nothing is charged.
                        If IsDate(dtPatDate) = 0 Then
                            mvarAcCloseTotalChg = 0
                            Exit Function
                        End If
                        dteLastApplDate = dtPatDate
                    End If
                    dteDateMax = EndDate
                    mFrequencyCond = True
                    ' Whole days between the start point and EndDate, taken from the OLE
                    ' Automation date values. For example, a start of 1 Jan and an EndDate of 31
                    ' Jan give 30.
                    mDays = CDate(dteDateMax).ToOADate - CDate(dteLastApplDate).ToOADate
                    ' Frequency 2, 3 and 4 need at least 15, 60 and 150 elapsed days respectively.
                    ' Frequency 5 and any unlisted value leave the condition True, so the charge
                    ' proceeds.
                    If rsAcBrCharge.Rows(0)("Frequency") = 2 Then
                        If mDays >= 15 Then
                            mFrequencyCond = True
                        Else
                            mFrequencyCond = False
                        End If
                    ElseIf rsAcBrCharge.Rows(0)("Frequency") = 3 Then
                        If mDays >= 60 Then
                            mFrequencyCond = True
                        Else
                            mFrequencyCond = False
                        End If
                    ElseIf rsAcBrCharge.Rows(0)("Frequency") = 4 Then
                        If mDays >= 150 Then
                            mFrequencyCond = True
                        Else
                            mFrequencyCond = False
                        End If
                    ElseIf rsAcBrCharge.Rows(0)("Frequency") = 5 Then
                        mFrequencyCond = True

                    End If
                    ' Too soon since the last application: leave with no charge and no output row.
                    If mFrequencyCond = False Then Exit Function


                    ' A null Period is treated as 0. Period 1 takes the single-span branch further
                    ' down, and every other value is handled by the window loop here.
                    mPeriod = IIf(IsDBNull(rsPatType.Rows(0)("Period")), 0, rsPatType.Rows(0)("Period"))
                    If mPeriod <> 1 Then

                        ' A start on the last day of a month is moved to the first of the next
                        ' month, for example 31 Mar becomes 1 Apr. Windows then begin on a month
                        ' boundary.
                        If CDate(dteLastApplDate).Day = Date.DaysInMonth(CDate(dteLastApplDate).Year, CDate(dteLastApplDate).Month) Then
                            dteLastApplDate = CDate(dteLastApplDate).AddDays(1)
                        End If
                        dteFrom = CDate(dteLastApplDate)
                        ' The window never starts on or before mvarOpDt; in that case it begins
                        ' the day after mvarOpDt.
                        If CDate(mvarOpDt) >= CDate(dteFrom) Then
                            dteFrom = CDate(mvarOpDt).AddDays(1)
                        End If

                        ' First window end: Period 0 runs one month less a day (1 Apr to 30 Apr).
                        ' Period 2 runs three months less a day (1 Apr to 30 Jun). Period 3 runs
                        ' six months with no day subtracted (1 Apr to 1 Oct).
                        If mPeriod = 0 Then
                            varToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(dteFrom)))

                        ElseIf mPeriod = 2 Then
                            varToDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, CDate(dteFrom)))
                        ElseIf mPeriod = 3 Then
                            varToDate = DateAdd(DateInterval.Month, 6, CDate(dteFrom))
                        End If

                        ' One pass per window until the window start passes EndDate. Each pass
                        ' measures a quantity, computes a charge, adds it to the totals and then
                        ' advances the window.
                        Do Until CDate(dteFrom) > CDate(dteDateMax)

                            ' In periodical mode one output row is added per window. Its
                            ' CalcBasicAmt and CalcTotalChg columns are filled in only after the
                            ' loop, and only for the last row.
                            If IsCalForPeriodical = 1 Then
                                With rsFinalOutPut
                                    Dim nRowX As DataRow = .NewRow
                                    nRowX("PatternNo") = pPatNo
                                    nRowX("SubPatternNo") = pSubPatNo
                                    nRowX("brGrade") = pBranchCode
                                    nRowX("ApplAmtType") = rsPatType.Rows(0)("ApplyAmtType")
                                    nRowX("Acno") = pAcNo

                                    nRowX("PLAcNo") = rsAcBrCharge.Rows(0)("PLAcNo")
                                    nRowX("ChargeDesc") = pChargeDesc
                                    nRowX("ChargesNo") = pChargeNo


                                    .Rows.Add(nRowX)
                                End With
                            End If
                            ' ApplyAmtType picks the quantity that feeds the slabs. Types 1 and 6
                            ' measure nothing, so mBalanceForChgCal keeps its value from the
                            ' previous window, or 0 on the first pass.
                            If rsPatType.Rows(0)("ApplyAmtType") = 1 Then

                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 2 Then
                                ' Average balance: for bank nature 11 it is always taken over the
                                ' whole span from the start point to EndDate, not the current
                                ' window. Otherwise mMinBalWithAvgBal chooses between the two
                                ' window-based average routines.
                                If mMinBalWithAvgBal = True Then
                                    If (getBankNature() = 11) Then
                                        mBalanceForChgCal = GetAvgBalForAcBRISAREL(pAcNo, dteLastApplDate, dteDateMax)

                                    Else

                                        mBalanceForChgCal = GetAvgBalanceARS(pAcNo, dteFrom, varToDate)
                                    End If
                                Else
                                    If (getBankNature() = 11) Then
                                        mBalanceForChgCal = GetAvgBalForAcBRISAREL(pAcNo, dteLastApplDate, dteDateMax)
                                    Else
                                        mBalanceForChgCal = GetAvgBalance(pAcNo, dteFrom, varToDate)
                                    End If
                                End If
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 3 Then
                                ' The minimum balance is also given the rule's Period.
                                mBalanceForChgCal = GetMinBalance(pAcNo, dteFrom, varToDate, mPeriod)
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 4 Then

                                mBalanceForChgCal = GetLimitBal(pAcNo, pBranchCode, dteFrom, varToDate)
                                ' With ForLimitExpire set, a positive limit balance ends the
                                ' method with no charge for this account.
                                If ForLimitExpire And mBalanceForChgCal > 0 Then
                                    mChgForAcNo = 0
                                    Exit Function
                                End If
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 5 Then
                                ' Type 5 is acted on only when StartChargeNo is 154. It then
                                ' delegates to the inoperative-account calculator, passing
                                ' mClearBalance for bank nature 15 and mInoprPeriod otherwise. The
                                ' method exits straight after the call, without the total updates
                                ' at the end of the loop.
                                If StartChargeNo = 154 Then

                                    If getBankNature() = 15 Then
                                        mChgForAcNo = FChGForInoperativeAC(pAcNo, mClearBalance, rsPatSubPat, dteFrom, varToDate)
                                        Exit Function
                                    Else
                                        mChgForAcNo = FChGForInoperativeAC(pAcNo, mInoprPeriod, rsPatSubPat, dteFrom, varToDate)
                                        Exit Function
                                    End If
                                End If
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 6 Then
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 7 Then
                                ' A flat charge is taken once, for the first window only. It is
                                ' added to the totals and the method exits without looping
                                ' further.
                                mChgForAcNo = FChGForFlat(pAcNo, rsPatSubPat, dteFrom, varToDate)
                                mvarAcCloseTotalChg += mChgForAcNo
                                mvarChgForAcNo = mChgForAcNo
                                Exit Function
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 8 Then
                                mBalanceForChgCal = FindCashDeposits(pAcNo, dteFrom, varToDate, False, False, "")
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 9 Then
                                ' Types 8 and 9 both count cash deposits; they differ in the flag
                                ' passed and in type 9 also passing mStrTmptable.
                                mBalanceForChgCal = FindCashDeposits(pAcNo, dteFrom, varToDate, False, True, mStrTmptable)
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 10 Then
                                mBalanceForChgCal = FindInterBranchTrnAmt(pAcNo, pBranchCode)
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 11 Then
                                ' Type 11 counts cash withdrawal entries in the window and also
                                ' decides the yearly folio figure passed to the withdrawal-entry
                                ' calculator.
                                mBalanceForChgCal = FindAllNoOfCashWithdrawalEntry(pAcNo, dteFrom, varToDate, mStrTmptable)
                                pYearlyFolio = 0
                                ' With the yearly folio check on, mYearlyFolio is passed through,
                                ' except when the window ends in the same month and year as
                                ' mFinYearStDate, when 0 is passed. pYearlyFolio stays 0 whenever
                                ' the check is off.
                                If mIsYearlyFolioCheck Then
                                    If mFinYearStDate.Month = CDate(varToDate).Month And mFinYearStDate.Year = CDate(varToDate).Year Then
                                        pYearlyFolio = 0
                                    Else
                                        pYearlyFolio = mYearlyFolio
                                    End If
                                End If
                            ElseIf rsPatType.Rows(0)("ApplyAmtType") = 12 Then
                                mBalanceForChgCal = GetNoOfOperationinPeriod(pAcNo, dteFrom, varToDate)
                            End If

                            ' BaseType picks the calculator that turns the measured quantity and
                            ' slab table into a charge for the current window. A BaseType with no
                            ' branch leaves mChgForAcNo at its earlier value.
                            If rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.FolioEntryLeaves Then 'Baisis
                                mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.ChqLeavesIssued Then 'Baisis
                                ' Cheque-leaf rules use the cheque-deposit calculator only for
                                ' ApplyAmtType 6 together with charge 153. That calculator also
                                ' receives the branch and the setup row's PLAcNo; every other case
                                ' falls back to the folio/leaves calculator.
                                If rsPatType.Rows(0)("ApplyAmtType") = 6 And pChargeNo = 153 Then
                                    mChgForAcNo = FChGForChequeDeposit(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pBranchCode, rsPatType.Rows(0)("ApplyAmtType"), rsAcBrCharge.Rows(0)("PLAcNo"))
                                Else
                                    mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                                End If
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.DDPOStmpLeavesIssued Then
                                mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisLeavesWithDraw Then
                                mChgForAcNo = FChGForCashWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.AllWithDrawal Then
                                mChgForAcNo = FChGForAllWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.DaysBelowMinBal Then
                                ' When base-type rules are not followed, the caller's
                                ' pCalBasisValue replaces the rule's BaseType as the basis
                                ' argument.
                                If blnFollowBaseTypeRules = False Then
                                    mChgForAcNo = FChGForDaysBelowMinBal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, pCalBasisValue, )
                                Else
                                    mChgForAcNo = FChGForDaysBelowMinBal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                                End If
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                                mChgForAcNo = FChGForMthsBelowMinBal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal, PerMonthCharges)
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.FlatCharge Then
                                mChgForAcNo = FChGForAverageBalance(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal)
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Limit Then           'Limit
                                mChgForAcNo = FChGForLimit(pAcNo, pBranchCode, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , ForLimitExpire) 'Basis
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.UnUtilisedLimit Then       'UnUtil Limit
                                mChgForAcNo = FChGForUnUtilLimit(pAcNo, pBranchCode, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), ) 'UnUtil
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposits Then   'Basis is CashDeposit
                                mChgForAcNo = FChGForCashDeposit(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Cashtransaction Then
                                ' Only pattern 9050 passes its pattern number through to the
                                ' cash-withdrawal calculator.
                                If CDbl(pPatNo) = 9050 Then
                                    mChgForAcNo = FChGForCashWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), pPatNo)
                                Else
                                    mChgForAcNo = FChGForCashWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                                End If
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisLeavesTransfer Then
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisAmount Then
                                mChgForAcNo = FChGForAmountBalance(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal)
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDepositForAmount Then
                                mChgForAcNo = FChGForCashDepositForAmount(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.InterBranchTrnChg Then
                                mChgForAcNo = FChGForInterBranchTrnChg(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal)
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.AllWithDrawalEntry Then
                                mChgForAcNo = FChGForAllWithdrawEntry(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal, 0, , pYearlyFolio)
                            ElseIf rsPatType.Rows(0)("Basetype") = EnumClass.ChgCalBaseTypeEnum.MthsBelowMinLmtSingVch Then

                                ' The opening date is read here unless the fallback above already
                                ' read it. Because vnIsDefault is cleared afterwards, later
                                ' windows read it again.
                                If vnIsDefault = False Then
                                    Dim objAc As New dAccounts
                                    dtPatDate = objAc.GetAcOpeningDate(pAcNo)
                                End If

                                If IsDate(dtPatDate) = True Then
                                    ' An account opened after the start point is charged from the
                                    ' first of its opening month. For example, an opening on 17
                                    ' Jun moves both the start point and the window start to 1
                                    ' Jun.
                                    If dtPatDate > dteLastApplDate Then
                                        dteLastApplDate = dtPatDate
                                        dteFrom = New Date(dteLastApplDate.Year, dteLastApplDate.Month, 1)
                                        dteLastApplDate = dteFrom
                                        dteFrom = dteLastApplDate
                                    End If
                                End If
                                vnIsDefault = False
                                mChgForAcNo = FChGForMthsBelowMinBalForSingleVch(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal, PerMonthCharges)
                            ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Lockeroperation Then
                                mChgForAcNo = FChgForLockerOperation(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate)
                            End If
                            ' Remember the end of the window just charged, so the EndDate
                            ' comparison below can tell when the final window has been processed.
                            varAcOpDate = CDate(varToDate)
                            ' Later windows start the day after the previous end and run a full
                            ' calendar month with no day subtracted. For example, after 1 Apr to
                            ' 30 Apr the next window is 1 May to 1 Jun.
                            dteFrom = CDate(varToDate).AddDays(1)
                            varToDate = DateAdd(DateInterval.Month, 1, CDate(dteFrom))
                            ' Every window's charge is added to the running total, while
                            ' mvarChgForAcNo holds only the most recent window's charge.
                            mvarAcCloseTotalChg += mChgForAcNo
                            mvarChgForAcNo = mChgForAcNo
                            ' Progress report: the account number, this window's charge and the
                            ' text in mTotalMsg.
                            RaiseEvent InfoMsg(pAcNo & " - " & mChgForAcNo & "           " & mTotalMsg)
                            ' A next window that would overrun EndDate is either skipped or
                            ' clipped. If EndDate was exactly the end of the window just charged,
                            ' the loop stops. Otherwise a start before EndDate has its end
                            ' clipped, so with EndDate 15 Jun, a window from 1 Jun is cut back
                            ' from 1 Jul to 15 Jun.
                            If CDate(varToDate) > CDate(dteDateMax) Then
                                If CDate(dteDateMax) = CDate(varAcOpDate) Then
                                    Exit Do
                                End If
                                If CDate(dteFrom) < CDate(dteDateMax) Then
                                    varToDate = CDate(dteDateMax)
                                End If

                            End If
                        Loop
                    Else

                        ' Period 1: the same month-end and mvarOpDt adjustments as the loop, but a
                        ' single window from there to EndDate.
                        If CDate(dteLastApplDate).Day = Date.DaysInMonth(CDate(dteLastApplDate).Year, CDate(dteLastApplDate).Month) Then
                            dteLastApplDate = CDate(dteLastApplDate).AddDays(1)
                        End If
                        dteFrom = CDate(dteLastApplDate)
                        If CDate(mvarOpDt) >= CDate(dteFrom) Then
                            dteFrom = CDate(mvarOpDt).AddDays(1)
                        End If

                        ' The only window ends exactly at EndDate.
                        varToDate = CDate(dteDateMax)
                        If IsCalForPeriodical = 1 Then
                            With rsFinalOutPut
                                Dim nRowX As DataRow = .NewRow
                                nRowX("PatternNo") = pPatNo
                                nRowX("SubPatternNo") = pSubPatNo
                                nRowX("ApplAmtType") = rsPatType.Rows(0)("ApplyAmtType")

                                nRowX("PLAcNo") = rsAcBrCharge.Rows(0)("PLAcNo")
                                nRowX("Acno") = pAcNo

                                ' This row is added once per call, without brGrade, and its
                                ' ChargeDesc is trimmed to its first 25 characters.
                                nRowX("ChargeDesc") = Trim(Left(pChargeDesc, 25))
                                nRowX("ChargesNo") = pChargeNo


                                .Rows.Add(nRowX)
                            End With
                        End If
                        ' A smaller set of quantity types than the loop. Types 5, 6, 10 and 11
                        ' measure nothing here, so the quantity stays 0, and type 9 passes an
                        ' empty string instead of mStrTmptable.
                        If rsPatType.Rows(0)("ApplyAmtType") = 1 Then

                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 2 Then
                            If mMinBalWithAvgBal = True Then
                                If (getBankNature() = 11) Then
                                    mBalanceForChgCal = GetAvgBalForAcBRISAREL(pAcNo, dteLastApplDate, dteDateMax)

                                Else

                                    mBalanceForChgCal = GetAvgBalanceARS(pAcNo, dteFrom, varToDate)
                                End If
                            Else
                                If (getBankNature() = 11) Then
                                    mBalanceForChgCal = GetAvgBalForAcBRISAREL(pAcNo, dteLastApplDate, dteDateMax)
                                Else
                                    mBalanceForChgCal = GetAvgBalance(pAcNo, dteFrom, varToDate)
                                End If
                            End If
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 3 Then
                            mBalanceForChgCal = GetMinBalance(pAcNo, dteFrom, varToDate, mPeriod)
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 4 Then
                            mBalanceForChgCal = GetLimitBal(pAcNo, pBranchCode, dteFrom, varToDate)
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 5 Then
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 7 Then
                            ' A flat charge is added to the totals and the method exits before the
                            ' output-row update below.
                            mChgForAcNo = FChGForFlat(pAcNo, rsPatSubPat, dteFrom, varToDate)
                            mvarAcCloseTotalChg += mChgForAcNo
                            mvarChgForAcNo = mChgForAcNo
                            Exit Function
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 8 Then
                            mBalanceForChgCal = FindCashDeposits(pAcNo, dteFrom, varToDate, False, False, "")
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 9 Then
                            mBalanceForChgCal = FindCashDeposits(pAcNo, dteFrom, varToDate, False, True, "")
                        ElseIf rsPatType.Rows(0)("ApplyAmtType") = 12 Then
                            mBalanceForChgCal = GetNoOfOperationinPeriod(pAcNo, dteFrom, varToDate)
                        End If
                        ' The calculator choice mirrors the loop, with three differences.
                        ' Days-below-minimum always passes the rule's BaseType. Pattern 9050 gets
                        ' no special cash-withdrawal call. BasisAmount, InterBranchTrnChg,
                        ' AllWithDrawalEntry and MthsBelowMinLmtSingVch have no branch here, so
                        ' their charge stays 0.
                        If rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.FolioEntryLeaves Then 'Baisis
                            mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.ChqLeavesIssued Then 'Baisis
                            If rsPatType.Rows(0)("ApplyAmtType") = 6 And pChargeNo = 153 Then
                                mChgForAcNo = FChGForChequeDeposit(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pBranchCode, rsPatType.Rows(0)("ApplyAmtType"), rsAcBrCharge.Rows(0)("PLAcNo"))


                            Else
                                mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                            End If
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.DDPOStmpLeavesIssued Then
                            mChgForAcNo = FChGForFolioEntryLeaves(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pChargeNo, pIsForChgCal, FolioPerEntry) 'Baisis
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisLeavesWithDraw Then
                            mChgForAcNo = FChGForCashWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.AllWithDrawal Then
                            mChgForAcNo = FChGForAllWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.DaysBelowMinBal Then
                            mChgForAcNo = FChGForDaysBelowMinBal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                            mChgForAcNo = FChGForMthsBelowMinBal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal, PerMonthCharges)
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.FlatCharge Then
                            mChgForAcNo = FChGForAverageBalance(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , pIsForChgCal)
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Limit Then           'Limit
                            mChgForAcNo = FChGForLimit(pAcNo, pBranchCode, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), , ForLimitExpire) 'Basis
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.UnUtilisedLimit Then       'UnUtil Limit
                            mChgForAcNo = FChGForUnUtilLimit(pAcNo, pBranchCode, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), ) 'UnUtil
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposits Then   'Basis is CashDeposit
                            mChgForAcNo = FChGForCashDeposit(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Cashtransaction Then
                            mChgForAcNo = FChGForCashWithdrawal(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )

                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisLeavesTransfer Then
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.BasisAmount Then
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDepositForAmount Then
                            mChgForAcNo = FChGForCashDepositForAmount(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate, rsPatType.Rows(0)("BaseType"), )
                        ElseIf rsPatType.Rows(0)("BaseType") = EnumClass.ChgCalBaseTypeEnum.Lockeroperation Then
                            mChgForAcNo = FChgForLockerOperation(pAcNo, mBalanceForChgCal, rsPatSubPat, dteFrom, varToDate)

                        End If
                        ' For a single span the running total grows by exactly this charge, and
                        ' the per-account figure equals it.
                        mvarAcCloseTotalChg += mChgForAcNo
                        mvarChgForAcNo = mChgForAcNo
                        RaiseEvent InfoMsg(pAcNo & " - " & mChgForAcNo & "           " & mTotalMsg)
                    End If


                    ' Only the most recently added row in rsFinalOutPut receives the last measured
                    ' quantity and last computed charge. In the loop case that row belongs to the
                    ' final window.
                    If rsFinalOutPut.Rows.Count > 0 Then
                        rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1)("CalcBasicAmt") = mBalanceForChgCal
                        rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1)("CalcTotalChg") = mChgForAcNo
                    End If
                End If
            End If
            ' The result is never returned. Callers read mvarChgForAcNo, mvarAcCloseTotalChg and
            ' the rows of rsFinalOutPut instead.
            Return Nothing
        Catch ex As Exception
            ' Any failure is rethrown wrapped by basGen.LANVOVEXError, tagged with this method's
            ' name and gModuleName.
            Throw basGen.LANVOVEXError(ex, "fCalculateChgForAcNo", gModuleName)
        Finally
            ' Runs on every exit path, including the early Exit Function returns, and drops the
            ' reference to the data-access object.
            mRecAcChg = Nothing
        End Try
    End Function

End Class
