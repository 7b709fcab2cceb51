' Works out one charge for one account over a charge period and adds it to the class's running
' totals. The account's charge pattern row, the sub-pattern's slabs and its rules row are each
' kept in class fields (rsPatNoMain, rsCalSlabsMain, rsCalRulesMain) and reused on the next call
' when their keys match, so repeated calls for accounts of the same type do not go back to
' dChargeCalc. The period starts at the pattern's last application date, Startdate or the opening
' date, and ends at EndDate. The rules row then picks how the basis amount is measured
' (ApplyAmtType) and which slab function turns it into a charge (BaseType), either once per window
' in a loop or once over the whole span. Each charge is added to mvarAcCloseTotalChg, stored in
' mvarChgForAcNo, optionally written as a row to rsFinalOutPut and reported through the InfoMsg
' event.
#Region "Imports"

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSDeclares
Imports Solroza.Banking.CBS.CBSData
Imports System
Imports Solroza.Banking.CBS.Enums
#End Region
Partial Public Class bChargeCalcARS
    Inherits BusinessCommon




    ''' <summary>
    ''' The charge is not handed back as the function's value; callers read mvarChgForAcNo and
    ''' mvarAcCloseTotalChg afterwards. pSubPatNo is padded to three characters with leading zeros.
    ''' pCalBasisValue is used only for the DaysBelowMinBal base type when blnFollowBaseTypeRules is
    ''' False. mYearlyFolio feeds the folio cap for cash payments, and the last three decimals go
    ''' straight to FChGForMthsBelowMinBal.
    ''' </summary>
    Private Function fCalculateChgForAcNo(pAcNo As Double, pBranchCode As Integer, pSubPatNo As Object, _
                                        ByVal pChargeNo As Integer, _
                                        ByVal pChargeDesc As String, _
                                        Optional ByVal blnFollowBaseTypeRules As Boolean = True, _
                                        Optional ByVal pCalBasisValue As Object = Nothing, _
                                        Optional ByVal pIsForChgCal As Boolean = False, _
                                        Optional ByVal pActype As Short = 0, Optional ByVal pBrGrade As Short = 0, Optional ByVal mYearlyFolio As Integer = 0, Optional mwithBalLimit As Decimal = 0, Optional mMonthminBal As Decimal = 0, Optional mClearBal As Decimal = 0) As Object
        ' Set to True once the opening date has been read in this call, so the
        ' MthsBelowMinLmtSingVch branch can reuse dtOpDate instead of reading it again.
        Dim blnIsDataAvail As Boolean

        Dim dtOpDate As Date

        ' Cleared first so that any early exit, such as no pattern, no slabs or too short a
        ' period, leaves a charge of 0 for this account; mvarAcCloseTotalChg is not cleared here
        ' and keeps accumulating across calls.
        mvarChgForAcNo = 0
        Dim objAc As dAccounts


        Dim objChgCalc As dChargeCalc

        Try
            objChgCalc = New dChargeCalc

            Dim rsPat As DataTable
            Dim rsSubPat As DataTable
            Dim rsSubSlabs As DataTable
            Dim ApplAmtType As Short
            Dim BaseType As Short
            ' Holds the whole number of days between the start date and the application date, used
            ' by the frequency checks below.
            Dim DateDiff As Short
            Dim RoundApplicable As Short
            Dim mvarRoundType As Enums.EnumClass.ChgCalcBasisEnum
            Dim mvarMinChgPerMonth As Single
            Dim vnFrequency As Short
            Dim vnInitialFreqGraceDays As Short
            Dim vnChgAppDate As Object
            Dim vnChgFromDate As Object
            Dim vnChgAppFalg As Boolean
            Dim vnStartDateMinBal, vnEndDateMinBal As Object

            Dim pMinBal As Decimal
            Dim pVal As Object
            Dim pClosureCharge As Decimal
            Dim pItterator As Integer
            Dim mDate As Date
            ' Folio cap handed to FChGForAllWithdrawEntry; it is set only in the cash payment
            ' basis branch and stays 0 otherwise.
            Dim nMaxFolio As Integer
            Dim pPatStr As String
fExitHere:
            If True Then
                ' The cached pattern row is reused only when the account number is positive and
                ' the cache's account type, charge number and branch grade all match this call;
                ' otherwise rsPat stays Nothing and is fetched below.
                If Not rsPatNoMain Is Nothing AndAlso rsPatNoMain.Rows.Count > 0 Then
                    If pAcNo > 0 AndAlso rsPatNoMain.Rows(0).Item("acType") = Me.gAccountType(pAcNo) Then
                        If rsPatNoMain.Rows(0).Item("chargesNo") = pChargeNo AndAlso Val(rsPatNoMain.Rows(0).Item("branchgrade").ToString) = pBrGrade Then
                            rsPat = rsPatNoMain
                        End If
                    End If

                End If
                If rsPat Is Nothing Then
                    ' pActype and pBrGrade are passed through to the lookup along with the
                    ' account, charge and branch.
                    rsPat = objChgCalc.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, pBranchCode, pActype, pBrGrade)
                    If rsPatNoMain IsNot Nothing Then
                        ' The previous cache is emptied and released before being replaced, so the
                        ' class field only ever holds the table for the latest key.
                        rsPatNoMain.Clear()
                        rsPatNoMain.Rows.Clear()
                        rsPatNoMain.Dispose()
                        rsPatNoMain = Nothing
                    End If
                    ' The cache keeps a copy, so the table used in this call and the one reused by
                    ' the next call are separate objects.
                    rsPatNoMain = rsPat.Copy
                End If


                ' With no pattern row for this account and charge, nothing is calculated and
                ' mvarChgForAcNo stays 0.
                If rsPat.Rows.Count <> 0 Then
                    ' A null PatternNo is treated as the text "0", and that value is used both as
                    ' a lookup key and as a cache key.
                    pPatStr = IIf(IsDBNull(rsPat.Rows(0).Item("PatternNo")), "0", rsPat.Rows(0).Item("PatternNo"))
                    ' A null, blank or "0" sub-pattern falls back to vcDefMstSubPatNo.
                    If IsDBNull(pSubPatNo) OrElse ((Trim(pSubPatNo) = "") Or pSubPatNo = "0") Then
                        pSubPatNo = vcDefMstSubPatNo
                    Else
                        ' Pads with leading zeros up to three characters: the loop runs 3 - Len
                        ' times, so "5" runs twice and becomes "005", while a three-character
                        ' value does not run at all.
                        For pItterator = 3 To Len(pSubPatNo) + 1 Step -1
                            pSubPatNo = "0" & pSubPatNo
                        Next
                    End If

                    ' Runs again after the If so that the vcDefMstSubPatNo fallback is padded the
                    ' same way; for a value that is already padded this loop does nothing.
                    For pItterator = 3 To Len(pSubPatNo) + 1 Step -1
                        pSubPatNo = "0" & pSubPatNo
                    Next

                    ' The slabs cache is keyed on the PatternNo and padded SubPatternNo of its
                    ' first row, which are kept in pSubPatNoMain and vnPatnoMain.
                    If Not rsCalSlabsMain Is Nothing AndAlso rsCalSlabsMain.Rows.Count > 0 Then
                        pSubPatNoMain = rsCalSlabsMain.Rows(0).Item("SubPatternNo").ToString.Trim
                        vnPatnoMain = IIf(IsDBNull(rsCalSlabsMain.Rows(0).Item("PatternNo")), "0", rsCalSlabsMain.Rows(0).Item("PatternNo"))
                        If (IsDBNull(pSubPatNoMain) Or ((Trim(pSubPatNoMain) = "") Or pSubPatNoMain = "0")) Then
                            pSubPatNoMain = vcDefMstSubPatNo
                        Else
                            For pItterator = 3 To Len(pSubPatNoMain) + 1 Step -1
                                pSubPatNoMain = "0" & pSubPatNoMain
                            Next
                        End If

                        For pItterator = 3 To Len(pSubPatNoMain) + 1 Step -1
                            pSubPatNoMain = "0" & pSubPatNoMain
                        Next
                        ' Both keys must match, for example cached "005" with pattern "12" against
                        ' this call's "005" and "12", before the cached slabs are reused.
                        If pSubPatNoMain = pSubPatNo And vnPatnoMain = pPatStr Then
                            rsSubSlabs = rsCalSlabsMain
                        End If
                    End If
                    If rsSubSlabs Is Nothing Then
                        ' Fresh slab lookup for this pattern and sub-pattern when the cache is
                        ' empty or its keys differ.
                        rsSubSlabs = objChgCalc.GetPatSubPatSlabs(pPatStr, pSubPatNo)
                        If rsCalSlabsMain IsNot Nothing Then
                            rsCalSlabsMain.Clear()
                            rsCalSlabsMain.Rows.Clear()
                            rsCalSlabsMain.Dispose()
                            rsCalSlabsMain = Nothing
                        End If
                        ' Clearing the stored keys makes the rules cache check below fail, so
                        ' whenever the slabs are fetched again the rules row is fetched again too;
                        ' this keeps slabs and rules from the same pattern.
                        pSubPatNoMain = ""
                        vnPatnoMain = ""
                        rsCalSlabsMain = rsSubSlabs.Copy
                    End If
                    ' The class-level SubPattern and Pattern are updated on every call that finds
                    ' a pattern row, even if no charge is produced later.
                    SubPattern = pSubPatNo
                    Pattern = pPatStr
                    ' The rules cache is reused only when the slab keys survived, that is, when
                    ' the slabs also came from the cache.
                    If rsCalRulesMain IsNot Nothing AndAlso rsCalRulesMain.Rows.Count > 0 Then
                        If pSubPatNoMain = pSubPatNo And vnPatnoMain = pPatStr Then
                            rsSubPat = rsCalRulesMain
                        End If
                    End If

                    If rsSubPat Is Nothing Then
                        ' mvarRoundType, mvarMinChgPerMonth, RoundApplicable and vnFrequency are
                        ' handed to the rules lookup only on this fetch path; when the rules come
                        ' from the cache these locals are not touched.
                        rsSubPat = objChgCalc.GetPatSubPatTypeRule(pPatStr, pSubPatNo, _
                            mvarRoundType, mvarMinChgPerMonth, RoundApplicable, vnFrequency)
                        If rsCalRulesMain IsNot Nothing Then
                            rsCalRulesMain.Clear()
                            rsCalRulesMain.Rows.Clear()
                            rsCalRulesMain.Dispose()
                            rsCalRulesMain = Nothing
                        End If
                        rsCalRulesMain = rsSubPat.Copy
                    End If

                    ' Both a rules row and at least one slab are required; without either, no
                    ' charge is worked out for this account.
                    If rsSubPat.Rows.Count <> 0 And rsSubSlabs.Rows.Count <> 0 Then
                        ApplAmtType = rsSubPat.Rows(0).Item("ApplyAmtType")
                        ' BaseType is read here only when base type rules are followed, but the
                        ' dispatch below reads BaseType from the rules row directly.
                        If blnFollowBaseTypeRules Then
                            BaseType = rsSubPat.Rows(0).Item("BaseType")
                        End If
                        ' The period starts from the pattern's last application date when it holds
                        ' a valid date, otherwise from the class-level Startdate.
                        If Not IsDBNull(rsPat.Rows(0).Item("LastApplDate")) And IsDate(rsPat.Rows(0).Item("LastApplDate")) Then
                            vnChgFromDate = rsPat.Rows(0).Item("LastApplDate")
                        Else
                            vnChgFromDate = Startdate
                        End If


                        ' If neither gave a usable date, the account's opening date is used
                        ' instead.
                        If Not IsDate(vnChgFromDate) Then
                            objAc = New dAccounts
                            dtOpDate = objAc.GetAcOpeningDate(pAcNo)
                            blnIsDataAvail = True
                            If Not IsDate(dtOpDate) Then
                                ' With no usable opening date either, the running total
                                ' mvarAcCloseTotalChg is reset to 0 and the method leaves without
                                ' charging.
                                mvarAcCloseTotalChg = 0
                                GoTo fExitPoint
                            Else
                                vnChgFromDate = dtOpDate
                            End If
                        End If

                        ' The class-level EndDate is the application date and the upper bound for
                        ' every window below.
                        vnChgAppDate = EndDate

                        Dim pDateDiff As Date
                        'this logic is to check whether a charge application can be done before the frequency end
                        'hence we are checking the difference in days it should be greater than the number of days lesser than that wont be applicable to and account
                        pDateDiff = vnChgAppDate
                        ' Day count taken from the OLE Automation date values, for example 1 Jan
                        ' to 10 Jan gives 9.
                        DateDiff = pDateDiff.ToOADate - CDate(vnChgFromDate).ToOADate
                        ' A pattern row with Frequency 2 needs at least 15 days since the start,
                        ' Frequency 3 needs at least 60 and Frequency 4 needs at least 150; a
                        ' shorter span exits with no charge, and Frequency 5 or any other value
                        ' has no minimum.
                        If rsPat.Rows(0).Item("Frequency") = 2 Then
                            If DateDiff < 15 Then
                                vnChgAppFalg = True
                                GoTo fExitPoint
                            End If
                        ElseIf rsPat.Rows(0).Item("Frequency") = 3 Then
                            If DateDiff < 60 Then
                                vnChgAppFalg = True
                                GoTo fExitPoint
                            End If
                        ElseIf rsPat.Rows(0).Item("Frequency") = 4 Then
                            If DateDiff < 150 Then
                                vnChgAppFalg = True
                                GoTo fExitPoint
                            End If
                        ElseIf rsPat.Rows(0).Item("Frequency") = 5 Then
                        End If
                        ' The rules row's Period chooses the mode: 1 charges once over the whole
                        ' span, any other value charges window by window; a null Period counts as
                        ' 0.
                        vnInitialFreqGraceDays = IIf(IsDBNull(rsSubPat.Rows(0).Item("Period")), 0, rsSubPat.Rows(0).Item("Period"))

                        ' Windowed mode: the span is cut into windows and each window gets its own
                        ' basis amount and charge.
                        If vnInitialFreqGraceDays <> 1 Then
                            '' start 0f the month
                            If CDate(vnChgFromDate).Day = Date.DaysInMonth(CDate(vnChgFromDate).Year, CDate(vnChgFromDate).Month) Then
                                vnChgFromDate = CDate(vnChgFromDate).AddDays(1)
                            End If
                            vnStartDateMinBal = CDate(vnChgFromDate)
                            ' The first window never starts on or before mvarOpDt; it starts the
                            ' day after it instead.
                            If mvarOpDt >= vnStartDateMinBal Then
                                vnStartDateMinBal = CDate(mvarOpDt).AddDays(1)

                            End If

                            ' First window end by Period: for 0 it is one month less a day (1 Feb
                            ' gives 28 or 29 Feb), for 2 it is three months less a day (1 Feb
                            ' gives 30 Apr), and for 3 it is six months with no day taken off.
                            If vnInitialFreqGraceDays = 0 Then  ''//monthly
                                vnEndDateMinBal = DateAdd("d", -1, DateAdd("m", 1, vnStartDateMinBal))
                            ElseIf vnInitialFreqGraceDays = 2 Then  ''//quarterly
                                vnEndDateMinBal = DateAdd("d", -1, DateAdd("m", 3, vnStartDateMinBal))
                            ElseIf vnInitialFreqGraceDays = 3 Then ''//half yearly
                                vnEndDateMinBal = DateAdd("m", 6, vnStartDateMinBal)
                            End If

                            ' Each pass works out one window; the window then moves forward by one
                            ' month, sharing its boundary day, until the window reaches the
                            ' application date.
                            While vnStartDateMinBal <= vnChgAppDate

                                ' When IsCalForPeriodical is 1, each window adds one row to
                                ' rsFinalOutPut, and the branch code is written into its brGrade
                                ' column.
                                If IsCalForPeriodical = 1 Then
                                    With rsFinalOutPut
                                        Dim pRow As DataRow
                                        pRow = .NewRow
                                        pRow.Item("PatternNo") = pPatStr
                                        pRow.Item("SubPatternNo") = pSubPatNo
                                        pRow.Item("brGrade") = pBranchCode
                                        pRow.Item("ApplAmtType") = rsSubPat.Rows(0).Item("ApplyAmtType")
                                        pRow.Item("Acno") = pAcNo
                                        pRow.Item("PLAcNo") = rsPat.Rows(0).Item("PLAcNo")
                                        pRow.Item("ChargeDesc") = pChargeDesc
                                        pRow.Item("ChargesNo") = pChargeNo
                                        .Rows.Add(pRow)
                                    End With
                                End If
                                ' ApplyAmtType decides how the basis amount pMinBal is measured
                                ' for the window; for None, LastFinYearIntPaid and
                                ' LastSingleYearInt nothing is measured and pMinBal keeps its
                                ' current value, which is 0 on the first window.
                                If rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.None Then

                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AvgBal Then
                                    ' mMinBalWithAvgBal chooses between the two average balance
                                    ' routines for the same window.
                                    If mMinBalWithAvgBal = True Then
                                        pMinBal = GetAvgBalanceARS(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                                    Else
                                        pMinBal = GetAvgBalance(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                                    End If
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.MinBal Then

                                    pMinBal = GetMinBalance(pAcNo, vnStartDateMinBal, vnEndDateMinBal, vnInitialFreqGraceDays)
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.Limit Then
                                    pMinBal = GetLimitBal(pAcNo, pBranchCode, vnStartDateMinBal, vnEndDateMinBal)
                                    ' When ForLimitExpire is set and the window shows a positive
                                    ' limit balance, the loop ends with a charge of 0 and nothing
                                    ' more is added to the totals.
                                    If ForLimitExpire And pMinBal > 0 Then
                                        pClosureCharge = 0
                                        Exit While
                                    End If
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.LastFinYearIntPaid Then

                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.LastSingleYearInt Then

                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.FlatType Then

                                    ' The flat charge is worked out once, over the first window
                                    ' only, and added to the running total here. Leaving the loop
                                    ' skips the progress message below.
                                    pClosureCharge = FChGForFlat(pAcNo, rsSubSlabs, vnStartDateMinBal, vnEndDateMinBal)
                                    mvarAcCloseTotalChg = mvarAcCloseTotalChg + pClosureCharge
                                    mvarChgForAcNo = pClosureCharge
                                    Exit While
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeCashRcpt Then

                                    pMinBal = FindCashDeposits(pAcNo, vnStartDateMinBal, vnEndDateMinBal, False, False, "")
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeCashRcptByVouch Then

                                    pMinBal = FindCashDeposits(pAcNo, vnStartDateMinBal, vnEndDateMinBal, False, True, mStrTmptable)
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeInterBranch Then

                                    pMinBal = FindInterBranchTrnAmt(pAcNo, pBranchCode)
                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeCashPayment Then

                                    ' The cash payment basis counts withdrawal entries in the
                                    ' window, using the temporary table named in mStrTmptable.
                                    pMinBal = FindAllNoOfCashWithdrawalEntry(pAcNo, vnStartDateMinBal, vnEndDateMinBal, mStrTmptable)
                                    nMaxFolio = 0
                                    ' With the yearly folio check on, the cap mYearlyFolio is
                                    ' applied to every window except one whose end falls in the
                                    ' same month and year as the financial year start, where the
                                    ' cap stays 0.
                                    If mIsYearlyFolioCheck = True Then
                                        If mFinYearStDate.Month = vnEndDateMinBal.Month And mFinYearStDate.Year = vnEndDateMinBal.Year Then
                                        Else

                                            nMaxFolio = mYearlyFolio
                                        End If
                                    End If

                                ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeNoOfOperationinPeriod Then

                                    pMinBal = GetNoOfOperationinPeriod(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                                End If

                                ' BaseType picks the slab function that turns pMinBal and the
                                ' slabs into the window's charge; several base types share
                                ' FChGForFolioEntryLeaves and FChGForCashWithdrawal with a
                                ' different base type argument.
                                If rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FolioEntryLeaves Then
                                    pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                                   vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                    CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeBranchCharges Then
                                    ' Only charge number 153 with the LastSingleYearInt basis goes
                                    ' to FChGForChequeDeposit, which also gets the branch, the
                                    ' basis type and the pattern's PLAcNo; other branch charges
                                    ' use the folio routine.
                                    If rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.LastSingleYearInt And pChargeNo = 153 Then
                                        pClosureCharge = FChGForChequeDeposit(pAcNo, pMinBal, rsSubSlabs, _
                                    vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                     pBranchCode, rsSubPat.Rows(0).Item("ApplyAmtType"), rsPat.Rows(0).Item("PLAcNo"))
                                    Else

                                        pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                                      vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                        CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)
                                    End If
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeLeafRatio Then
                                    pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                         CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeCashWithDraw Then
                                    pClosureCharge = FChGForCashWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                          vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AllWithDrawal Then
                                    pClosureCharge = FChGForAllWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                          vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.DaysBelowMinBal Then
                                    ' When base type rules are not followed, the caller's
                                    ' pCalBasisValue, converted to Short, takes the place of the
                                    ' rules row's BaseType.
                                    If blnFollowBaseTypeRules = False Then
                                        pClosureCharge = FChGForDaysBelowMinBal(pAcNo, pMinBal, rsSubSlabs, _
                                            vnStartDateMinBal, vnEndDateMinBal, CType(pCalBasisValue, Short), Nothing)
                                    Else
                                        pClosureCharge = FChGForDaysBelowMinBal(pAcNo, pMinBal, rsSubSlabs, _
                                           vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                    End If

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                                    ' The three decimals from the caller and PerMonthCharges are
                                    ' passed through only on this base type.
                                    pClosureCharge = FChGForMthsBelowMinBal(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal, PerMonthCharges, mwithBalLimit, mMonthminBal, mClearBal)

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AverageBalance Then
                                    pClosureCharge = FChGForAverageBalance(pAcNo, pMinBal, rsSubSlabs, _
                                    vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.Limit Then
                                    pClosureCharge = FChGForLimit(pAcNo, pBranchCode, pMinBal, rsSubSlabs, _
                                           vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, ForLimitExpire)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.UnUtilisedLimit Then
                                    pClosureCharge = FChGForUnUtilLimit(pAcNo, pBranchCode, pMinBal, rsSubSlabs, _
                                       vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposits Then
                                    pClosureCharge = FChGForCashDeposit(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashWithDrawalForDraftMrkt Then
                                    ' Pattern "9050" is compared as a number; only that pattern
                                    ' passes its pattern string to the withdrawal routine, while
                                    ' every other pattern passes Nothing.
                                    If pPatStr = 9050 Then
                                        pClosureCharge = FChGForCashWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                   vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), pPatStr)
                                    Else
                                        pClosureCharge = FChGForCashWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                   vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                                    End If

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposit Then

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashReceiptEntryByVouchNo Then
                                    pClosureCharge = FChGForAmountBalance(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal)

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDepositForAmount Then
                                    pClosureCharge = FChGForCashDepositForAmount(pAcNo, pMinBal, rsSubSlabs, _
                                       vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.InterBranchTrnChg Then
                                    pClosureCharge = FChGForInterBranchTrnChg(pAcNo, pMinBal, rsSubSlabs, _
                                         vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal)

                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.WithdrawalAmount Then
                                    ' CInt(pIsForChgCal) turns True into -1 and False into 0, and
                                    ' nMaxFolio carries the yearly cap worked out above.
                                    pClosureCharge = FChGForAllWithdrawEntry(pAcNo, pMinBal, rsSubSlabs,
                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, CInt(pIsForChgCal), 0, 0, nMaxFolio)

                                ElseIf rsSubPat.Rows(0).Item("Basetype") = EnumClass.ChgCalBaseTypeEnum.MthsBelowMinLmtSingVch Then
                                    ' The opening date is read again unless it was already read
                                    ' earlier in this call.
                                    If blnIsDataAvail = False Then
                                        objAc = New dAccounts
                                        dtOpDate = objAc.GetAcOpeningDate(pAcNo)
                                    End If
                                    If IsDate(dtOpDate) = True Then
                                        ' For an account opened after the start, the start moves
                                        ' to the first of the opening month, for example a start
                                        ' of 1 Jan and opening on 17 Mar gives 1 Mar; the window
                                        ' end is not recomputed.
                                        If dtOpDate > vnChgFromDate Then
                                            vnChgFromDate = dtOpDate
                                            mDate = New Date(CDate(vnChgFromDate).Year, CDate(vnChgFromDate).Month, 1)
                                            vnChgFromDate = mDate
                                            vnStartDateMinBal = vnChgFromDate
                                        End If
                                    End If
                                    ' Cleared so that the next window reads the opening date again
                                    ' instead of trusting dtOpDate.
                                    blnIsDataAvail = False
                                    pClosureCharge = FChGForMthsBelowMinBalForSingleVch(pAcNo, pMinBal, rsSubSlabs, vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal, PerMonthCharges)
                                ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.LockerCashDeposit Then
                                    pClosureCharge = FChgForLockerOperation(pAcNo, pMinBal, rsSubSlabs, vnStartDateMinBal, vnEndDateMinBal)
                                End If

                                ' pVal keeps the end of the window just charged, which the exit
                                ' test below compares with the application date.
                                pVal = CDate(vnEndDateMinBal)
                                ' The next window starts on the previous end day and runs one
                                ' calendar month, whatever the Period was.
                                vnStartDateMinBal = CDate(vnEndDateMinBal)
                                vnEndDateMinBal = DateAdd("m", 1, vnStartDateMinBal)
                                ' Each window's charge is added to the running total, while
                                ' mvarChgForAcNo holds only the latest window's charge.
                                mvarAcCloseTotalChg = mvarAcCloseTotalChg + pClosureCharge
                                mvarChgForAcNo = pClosureCharge
                                ' Progress message per window: account, charge and mTotalMsg.
                                RaiseEvent InfoMsg(pAcNo & " - " & pClosureCharge & "           " & mTotalMsg)
                                ' Example with an application date of 31 Mar: after 28 Feb to 28
                                ' Mar, the next window of 28 Mar to 28 Apr is cut to 28 Mar to 31
                                ' Mar; after that the next end of 30 Apr is past the date, pVal
                                ' equals 31 Mar, and the loop exits.
                                If vnEndDateMinBal > vnChgAppDate Then
                                    If vnChgAppDate = pVal Then
                                        Exit While
                                    ElseIf vnStartDateMinBal < vnChgAppDate Then
                                        vnEndDateMinBal = vnChgAppDate
                                    End If
                                End If
                            End While

                        Else '' else of If vnInitialFreqGraceDays <> 1
                            'the point is, the frequency applies from the first day of the month or some other day 
                            'if this is the case then 


                            If CDate(vnChgFromDate).Day = Date.DaysInMonth(CDate(vnChgFromDate).Year, CDate(vnChgFromDate).Month) Then
                                ' Same last-day-of-month shift as in the windowed mode, for
                                ' example 30 Apr becomes 1 May.
                                vnChgFromDate = CDate(vnChgFromDate).AddDays(1)
                            End If
                            ' As in the windowed mode, the start never falls on or before
                            ' mvarOpDt.
                            vnStartDateMinBal = CDate(vnChgFromDate)
                            If mvarOpDt >= vnStartDateMinBal Then
                                vnStartDateMinBal = CDate(mvarOpDt).AddDays(1)
                            End If

                            ' The single span runs from the adjusted start straight to the
                            ' application date.
                            vnEndDateMinBal = CDate(vnChgAppDate)


                            ' One output row for the whole span; unlike the windowed rows, it has
                            ' no brGrade and the description is cut.
                            If IsCalForPeriodical = 1 Then
                                With rsFinalOutPut
                                    Dim pRow As DataRow
                                    pRow = .NewRow
                                    pRow.Item("PatternNo") = pPatStr
                                    pRow.Item("SubPatternNo") = pSubPatNo
                                    pRow.Item("ApplAmtType") = rsSubPat.Rows(0).Item("ApplyAmtType")
                                    pRow.Item("PLAcNo") = rsPat.Rows(0).Item("PLAcNo")
                                    pRow.Item("Acno") = pAcNo
                                    ' The description is cut to its first 25 characters and
                                    ' trimmed before it is stored.
                                    pRow.Item("ChargeDesc") = Trim(Left(pChargeDesc, 25))
                                    pRow.Item("ChargesNo") = pChargeNo
                                    .Rows.Add(pRow)
                                End With
                            End If
                            ''Check minimum balance conditions

                            If rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.None Then

                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AvgBal Then

                                ' Same choice of average balance routine as in the windowed mode,
                                ' over the whole span.
                                If mMinBalWithAvgBal = True Then
                                    pMinBal = GetAvgBalanceARS(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                                Else
                                    pMinBal = GetAvgBalance(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                                End If
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.MinBal Then

                                pMinBal = GetMinBalance(pAcNo, vnStartDateMinBal, vnEndDateMinBal, vnInitialFreqGraceDays)
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.Limit Then

                                ' Unlike the windowed mode, a positive limit balance does not end
                                ' the calculation here, even when ForLimitExpire is set.
                                pMinBal = GetLimitBal(pAcNo, pBranchCode, vnStartDateMinBal, vnEndDateMinBal)
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.LastFinYearIntPaid Then

                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.FlatType Then
                                ' The flat charge is worked out over the whole span and added to
                                ' the total here. Jumping to fExitPoint skips the progress message.
                                pClosureCharge = FChGForFlat(pAcNo, rsSubSlabs, vnStartDateMinBal, vnEndDateMinBal)
                                mvarAcCloseTotalChg = mvarAcCloseTotalChg + pClosureCharge
                                mvarChgForAcNo = pClosureCharge
                                GoTo fExitPoint
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeCashRcpt Then

                                pMinBal = FindCashDeposits(pAcNo, vnStartDateMinBal, vnEndDateMinBal, False, False, "")
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeCashRcptByVouch Then

                                ' Unlike the windowed mode, the voucher-based cash receipt lookup
                                ' here gets an empty table name instead of mStrTmptable.
                                pMinBal = FindCashDeposits(pAcNo, vnStartDateMinBal, vnEndDateMinBal, False, True, "")
                            ElseIf rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.AppTrnTypeNoOfOperationinPeriod Then

                                pMinBal = GetNoOfOperationinPeriod(pAcNo, vnStartDateMinBal, vnEndDateMinBal)
                            End If


                            ' Same BaseType dispatch as in the windowed mode, but with fewer
                            ' cases: InterBranchTrnChg, WithdrawalAmount and
                            ' MthsBelowMinLmtSingVch are not handled, and CashDeposit or
                            ' CashReceiptEntryByVouchNo produce no charge.
                            If rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.FolioEntryLeaves Then

                                pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                               vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)
                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeBranchCharges Then
                                If rsSubPat.Rows(0).Item("ApplyAmtType") = EnumClass.ChgCalcBasisEnum.LastSingleYearInt And pChargeNo = 153 Then
                                    pClosureCharge = FChGForChequeDeposit(pAcNo, pMinBal, rsSubSlabs, _
                                     vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                      pBranchCode, rsSubPat.Rows(0).Item("ApplyAmtType"), rsPat.Rows(0).Item("PLAcNo"))
                                Else
                                    pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                                 vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                  CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)
                                End If

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeLeafRatio Then

                                pClosureCharge = FChGForFolioEntryLeaves(pAcNo, pMinBal, rsSubSlabs, _
                                    vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, _
                                     CType(pChargeNo, Short), pIsForChgCal, FolioPerEntry)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.BaseTypeCashWithDraw Then

                                pClosureCharge = FChGForCashWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                      vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AllWithDrawal Then

                                pClosureCharge = FChGForAllWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                      vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.DaysBelowMinBal Then
                                ' In single-span mode the rules row's BaseType is always used,
                                ' whatever blnFollowBaseTypeRules says.
                                pClosureCharge = FChGForDaysBelowMinBal(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)


                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                                pClosureCharge = FChGForMthsBelowMinBal(pAcNo, pMinBal, rsSubSlabs, _
                                        vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal, PerMonthCharges, mwithBalLimit, mMonthminBal, mClearBal)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.AverageBalance Then

                                pClosureCharge = FChGForAverageBalance(pAcNo, pMinBal, rsSubSlabs, _
                                vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, pIsForChgCal)
                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.Limit Then
                                pClosureCharge = FChGForLimit(pAcNo, pBranchCode, pMinBal, rsSubSlabs, _
                                              vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing, ForLimitExpire)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.UnUtilisedLimit Then
                                pClosureCharge = FChGForUnUtilLimit(pAcNo, pBranchCode, pMinBal, rsSubSlabs, _
                                              vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)
                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposits Then

                                pClosureCharge = FChGForCashDeposit(pAcNo, pMinBal, rsSubSlabs, _
                                    vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashWithDrawalForDraftMrkt Then

                                pClosureCharge = FChGForCashWithdrawal(pAcNo, pMinBal, rsSubSlabs, _
                                            vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDeposit Or rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashReceiptEntryByVouchNo Then

                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.CashDepositForAmount Then


                                pClosureCharge = FChGForCashDepositForAmount(pAcNo, pMinBal, rsSubSlabs, _
                                  vnStartDateMinBal, vnEndDateMinBal, rsSubPat.Rows(0).Item("BaseType"), Nothing)


                            ElseIf rsSubPat.Rows(0).Item("BaseType") = EnumClass.ChgCalBaseTypeEnum.LockerCashDeposit Then

                                pClosureCharge = FChgForLockerOperation(pAcNo, pMinBal, rsSubSlabs, vnStartDateMinBal, vnEndDateMinBal)

                            End If

                            ' The single charge is added to the running total and becomes this
                            ' account's charge.
                            mvarAcCloseTotalChg = mvarAcCloseTotalChg + pClosureCharge
                            mvarChgForAcNo = pClosureCharge
                            RaiseEvent InfoMsg(pAcNo & " - " & pClosureCharge & "           " & mTotalMsg)

                        End If ''end of If vnInitialFreqGraceDays <> 1

                    End If 'End of If rsSubPat.Rows.Count <> 0 And rsSubSlabs.Rows.Count <> 0 Then

                End If ' End of If rsPat.Rows.Count <> 0 Then

            End If

' Common exit for the normal end and for every GoTo above, including short periods, missing dates
' and the flat charge.
fExitPoint:

            ' Exit Function inside Try still runs the Finally block below.
            objChgCalc = Nothing
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with the method name and
            ' gModuleName.
            Throw LANVOVEXError(ex, "fCalculateChgForAcNo", gModuleName)
        Finally
            ' Runs on both normal and failing exits; it only drops the reference to the data
            ' object.
            If Not objChgCalc Is Nothing Then objChgCalc = Nothing
        End Try


    End Function

End Class
