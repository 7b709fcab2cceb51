' Works out and records account charges from charge patterns, sub-pattern type rules and slab
' tables. TrnChgForBaseTypeOnly takes one account through a one-month window: it reads the charge
' master and the account's charge row, picks a balance by the rule's ApplyAmtType, then passes
' that balance to a calculator chosen by BaseType. FindMinBalCharges and SweepCharges narrow the
' shared range properties to one account and one charge, reset mvarChgForAcNo, and run
' fCalculateChargesForPeriod, which fills that field. The private helpers update applied dates,
' add rows to rsPendingChg, and raise PrintData and PrintNewChgType events for a fixed-width
' listing. Much of this state sits in class-level fields and properties, so the order of calls
' matters.
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bChargeCalc
    Inherits BusinessCommon



    ''' <summary>
    ''' Returns the charge for one account and one charge number over one month, starting at
    ''' pTrnDate, rounded to two decimals. pPLAcno receives the charge's PL account, or 0 when that
    ''' column is null. Periodical charges return 0 with no other effect. A missing account charge
    ''' row raises ErrorProcess and returns 0.
    ''' </summary>
    Public Function TrnChgForBaseTypeOnly(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pSubPatNo As Object, _
                                          ByVal pChargeNo As Integer, ByVal pBTCalcBasis As Object, ByVal pTrnDate As Object, _
                                          ByRef pPLAcno As Double) As Decimal
        Dim vRuleVal1 As Short
        Dim vBalance As Decimal
        Dim vRuleVal2 As Short
        Dim vCalcBasis As ChgCalcBasisEnum
        Dim vCharges As Decimal
        Dim vRate As Single
        Dim rsChgMaster As bChargesMaster
        Dim obj As dChargeCalc
        Dim dtTypeRule As DataTable
        Dim dtSlabs As DataTable
        Dim dtChg As DataTable
        Dim sSubPatNo As String = ""
        Dim vEndDate As Object
        Dim vApplyAmtType As Short
        Dim vBaseType As Short
        Dim vFromDate As Object
        Dim vPatternNo As Object
        Dim vToDate As Object
        Dim vTrnDate As Object
        Dim vPrevToDate As Object
        Dim drNew As DataRow

        Try
            ' Runs on every call as well as in the constructor, so rsFinalOutPut is set up before
            ' this method adds a row to it.
            sCreateFinalRs()
            obj = New dChargeCalc
            rsChgMaster = New bChargesMaster
            If rsChgMaster.GetRecord(pChargeNo) Then
                ' A null IsPeriodical counts as periodical, so the function exits with its default
                ' of 0.
                If IsDBNull(rsChgMaster.IsPeriodical) Or rsChgMaster.IsPeriodical = 1 Then
                    Exit Function
                End If

                ' The three zeros go to the lookup's other key arguments, so only the account
                ' number and charge number narrow the search.
                dtChg = obj.GetAcNoBrGradeAcTypeChg(pAcNo, pChargeNo, 0, 0, 0)
                ErrorStr = ""
                ' A Nothing result and an empty table get the same message and the same return
                ' value of 0.
                If dtChg Is Nothing Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    TrnChgForBaseTypeOnly = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                End If
                If dtChg.Rows.Count = 0 Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0211")
                    TrnChgForBaseTypeOnly = 0
                    RaiseEvent ErrorProcess(ErrorStr)
                    Exit Function
                End If

                ' Only the first account charge row is used, both for the pattern number and for
                ' the PL account.
                vPatternNo = dtChg.Rows(0)("PatternNo")
                pPLAcno = If(IsDBNull(dtChg.Rows(0)("PLAcNo")), 0, dtChg.Rows(0)("PLAcNo"))
                dtSlabs = obj.GetPatSubPatSlabs(vPatternNo, pSubPatNo)
                ' Only the first type-rule row is read, so ApplyAmtType and BaseType must be
                ' non-null there or CShort throws and the error is wrapped by LANVOVEXError.
                sSubPatNo = pSubPatNo & ""
                dtTypeRule = obj.GetPatSubPatTypeRule(vPatternNo, sSubPatNo, vCalcBasis, vRate, vRuleVal1, vRuleVal2)
                vApplyAmtType = CShort(dtTypeRule.Rows(0)("ApplyAmtType"))
                vBaseType = CShort(dtTypeRule.Rows(0)("BaseType"))
                ' The start and end dates are both the transaction date. The window built below
                ' runs from that date to one month later.
                vTrnDate = CDate(pTrnDate)
                vEndDate = CDate(pTrnDate)

                ' In a periodical run, a charge whose frequency is null or 1 gives 0 and takes no
                ' other action. Outside a periodical run, frequency is ignored.
                If (IsDBNull(dtChg.Rows(0)("Frequency")) OrElse dtChg.Rows(0)("Frequency") = 1) And IsCalForPeriodical = 1 Then
                    TrnChgForBaseTypeOnly = 0
                Else
                    vFromDate = CDate(vTrnDate)
                    ' DateAdd keeps the day of the month where it can and clamps it otherwise. A
                    ' window starting on the 31st of a 31-day month ends on the last day of a
                    ' following 30-day month.
                    vToDate = DateAdd(DateInterval.Month, 1, CDate(vFromDate))

                    ' In periodical mode each call appends one output row. Its brGrade column
                    ' holds the branch code that was passed in.
                    If IsCalForPeriodical = 1 Then
                        With rsFinalOutPut
                            drNew = .NewRow
                            drNew("PatternNo") = vPatternNo
                            drNew("SubPatternNo") = pSubPatNo
                            drNew("brGrade") = pBranchCode
                            drNew("ApplAmtType") = dtTypeRule.Rows(0)("ApplyAmtType")
                            drNew("Acno") = pAcNo
                            drNew("PLAcNo") = dtChg.Rows(0)("PLAcNo")
                            .Rows.Add(drNew)
                        End With
                    End If

                    ' ApplyAmtType 1, 5 and 6 read no balance, so vBalance stays at the Decimal
                    ' default of 0 for the calculator.
                    If dtTypeRule.Rows(0)("ApplyAmtType") = 1 Then
                    ElseIf dtTypeRule.Rows(0)("ApplyAmtType") = 2 Then
                        vBalance = GetAvgBalance(pAcNo, vFromDate, vToDate)
                    ElseIf dtTypeRule.Rows(0)("ApplyAmtType") = 3 Then
                        vBalance = GetMinBalance(pAcNo, vFromDate, vToDate, 0)
                    ElseIf dtTypeRule.Rows(0)("ApplyAmtType") = 4 Then
                        vBalance = GetLimitBal(pAcNo, pBranchCode, vFromDate, vToDate)
                    ElseIf dtTypeRule.Rows(0)("ApplyAmtType") = 5 Or dtTypeRule.Rows(0)("ApplyAmtType") = 6 Then
                    End If

                    ' Folio, Entries and Leaves share one calculator, which gets BaseType so it
                    ' can tell them apart. Withdrawals and CashWithdrawals both go to the cash
                    ' withdrawal calculator. Deposits, Transfers and unmatched base types leave
                    ' vCharges at 0.
                    If dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Folio Then
                        vCharges = FChGForFolioEntryLeaves(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Entries Then
                        vCharges = FChGForFolioEntryLeaves(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Leaves Then
                        vCharges = FChGForFolioEntryLeaves(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis, pChargeNo, False, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Withdrawals Then
                        vCharges = FChGForCashWithdrawal(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Deposits Then
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.DaysBelowMinBal Then
                        vCharges = FChGForDaysBelowMinBal(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.MonthsBelowMinBal Then
                        vCharges = FChGForMthsBelowMinBal(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis, False, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.AverageBalance Then
                        ' Unlike the other branches, the average balance calculator gets Nothing
                        ' in place of pBTCalcBasis.
                        vCharges = FChGForAverageBalance(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), Nothing, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Limit Then
                        vCharges = FChGForLimit(pAcNo, pBranchCode, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis, False)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.UnUtilisedLimit Then
                        vCharges = FChGForUnUtilLimit(pAcNo, pBranchCode, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.CashDeposits Then
                        vCharges = FChGForCashDeposit(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.CashWithdrawals Then
                        vCharges = FChGForCashWithdrawal(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.Transfers Then
                    ElseIf dtTypeRule.Rows(0)("BaseType") = ChgCalBaseTypeEnum.TransAmount Then
                        vCharges = FChGForTransAmount(pAcNo, vBalance, dtSlabs, vFromDate, vToDate, dtTypeRule.Rows(0)("BaseType"), pBTCalcBasis)
                    End If

                    vPrevToDate = CDate(vToDate)
                    vFromDate = CDate(vToDate)
                    vToDate = DateAdd(DateInterval.Month, 1, CDate(vFromDate))
                    If CDate(vToDate) > CDate(vEndDate) AndAlso CDate(vFromDate) < CDate(vEndDate) Then
                        vToDate = CDate(vEndDate)
                    End If
                End If
                ' Math.Round on a Decimal rounds a midpoint to the even digit: 2.345 becomes 2.34
                ' and 2.355 becomes 2.36.
                TrnChgForBaseTypeOnly = Math.Round(vCharges, 2)
            End If
        Catch ex As Exception
            ' Every exception is wrapped with the method name and module name before it goes back
            ' to the caller.
            Throw LANVOVEXError(ex, "TrnChgForBaseTypeOnly", gModuleName)
        Finally
            obj = Nothing
            rsChgMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the final output table as soon as the object exists. A failure here is wrapped in the
    ''' same way as in the other methods.
    ''' </summary>
    Public Sub New()
        Try
            sCreateFinalRs()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "New", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the last applied date and the applied-up-to date of the branch grade, account type and
    ''' charge record to EndDate. It writes to the database only when PartyEffect is True. It
    ''' returns True whenever no exception occurs, even if the record is not found.
    ''' </summary>
    Private Function UpdateChgPaidDates(ByVal pBranchCode As Integer, ByVal pAcType As Short, ByVal pChargeNo As Integer) As Boolean
        Dim rs As bBrGradeAcTypeCharges
        Dim rsBranchMaster As bBranchMaster
        Dim lngBrGrade As Object
        Dim sSql As String
        Dim obj As dChargeCalc

        lngBrGrade = ""
        Try
            obj = New dChargeCalc
            rs = New bBrGradeAcTypeCharges
            rsBranchMaster = New bBranchMaster


            ' lngBrGrade stays "" when the branch is not found, and CShort("") then throws.
            ' That reaches the caller as a LANVOVEXError.
            If rsBranchMaster.GetRecord(pBranchCode) = True Then lngBrGrade = rsBranchMaster.BranchGrade

            If rs.GetRecord(CShort(lngBrGrade), pAcType, pChargeNo) = True Then

                ' These properties hold EndDate as text in dd/MMM/yyyy form. The SQL below builds
                ' its own date strings through GetDateStringForSQL.
                rs.LastApplDate = Format(EndDate, "dd/MMM/yyyy")
                rs.AppliedUpToDt = Format(EndDate, "dd/MMM/yyyy")
                If PartyEffect = True Then
                    Dim objUpdate As New dBrGradeAcTypeCharges
                    ' The row is keyed on branch grade, charge number and account type. These are
                    ' the same three values used to load rs above.
                    sSql = "update brgradeactypecharges set LastAppldate='" & objUpdate.GetDateStringForSQL(CDate(EndDate), False) & "',AppliedUpToDt='" & objUpdate.GetDateStringForSQL(CDate(EndDate), False) & "'" & " where BranchGrade = " & lngBrGrade & " and ChargesNo = " & pChargeNo & " And AcType= " & pAcType
                    objUpdate.ExecCmd(sSql)

                End If
            End If
            UpdateChgPaidDates = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChgPaidDates", gModuleName)
        Finally
            obj = Nothing
            rs = Nothing

            rsBranchMaster = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one fixed-width listing line for an account and raises it through PrintData. Each
    ''' field is cut to its width with Left and right-aligned with leading spaces; an average
    ''' balance of 1234.5 becomes "1234.50", preceded by eight spaces to fill 15 columns. pAcName,
    ''' pOpenDate and pMaxBal are not written to the line.
    ''' </summary>
    Private Function PrintList(ByVal pAcNo As Double, ByVal pAcName As String, ByVal pOpenDate As Object, ByVal pNoofEntries As Integer, ByVal pAvgBal As Decimal, _
                                ByVal pFixedChg As Decimal, ByVal pFlatChg As Decimal, ByVal pCharges As Decimal, _
                                ByVal pPatternNo As String, ByVal pSubPatNo As String, _
                                ByVal pMinBal As Decimal, ByVal pMaxBal As Decimal) As String

        Dim sTemp As String
        Dim sReturn As String
        Dim s As String

        Try

            ' With bank nature 20, accounts with a zero charge are left out of the listing.
            If GetBankNature() = 20 And pCharges = 0 Then Return Nothing

            sReturn = ""
            s = Left(pAcNo, 14)
            ' The account number is the only left-aligned column: it is padded after the text to
            ' 14 characters.
            sReturn = sReturn & Left(s, 14) & Space(14 - Len(s)) & " "

            s = Left(System.Convert.ToString(mvarBrGrade), 2)
            sReturn = sReturn & Space(2 - Len(s)) & Left(s, 2) & " "

            s = Left(pPatternNo, 5)
            sReturn = sReturn & Space(5 - Len(s)) & Left(s, 5) & " "

            s = Left(pSubPatNo, 5)
            sReturn = sReturn & Space(5 - Len(s)) & Left(s, 5) & " "

            s = Left(pAvgBal.ToString("0.00"), 15)
            sReturn = sReturn & Space(15 - Len(s)) & Left(s, 15) & " "

            ' The entry count is cut to 7 characters but padded to a 10-character column.
            s = Left(System.Convert.ToString(pNoofEntries), 7)
            sReturn = sReturn & Space(10 - Len(s)) & Left(s, 10) & " "

            ' The minimum balance column is 8 wide, so a value such as 12345.67 exactly fills it.
            ' A wider formatted value is cut to its first 8 characters.
            s = Left(Format(pMinBal, "####0.00"), 8)
            sReturn = sReturn & Space(8 - Len(s)) & Left(s, 10) & " "

            s = Left(Format(pFlatChg, "####0.00"), 10)
            sReturn = sReturn & Space(10 - Len(s)) & Left(s, 10) & " "

            s = Left(Format(pFixedChg, "####0.00"), 10)
            sReturn = sReturn & Space(10 - Len(s)) & Left(s, 10) & " "

            s = Left(Format(pCharges, "#####0.00"), 10)
            sReturn = sReturn & Space(10 - Len(s)) & Left(s, 10) & " "


            RaiseEvent PrintData(sReturn)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Each array has ten slots, indices 0 to 9, since VB array bounds give the upper index.
    ''' </summary>
    Dim mCol1 As Integer() = New Integer(9) {}
    Dim mcol6 As Double() = New Double(9) {}
    Dim mcol3 As Double() = New Double(9) {}
    Dim mCol4 As Double() = New Double(9) {}
    Dim mCol5 As Double() = New Double(9) {}
    Dim dtACTotal As New DataTable
    Public mvarCustomerBasetype As String = ""
    Public mInoprPeriod As Short = 0
    Public mClearBalance As Short = 0
    Public mParticulars As String = ""
    ''' <summary>
    ''' Starts at -1 rather than 0.
    ''' </summary>
    Private mPassingLevel As Integer = -1
    Dim pClearBalance As Decimal = 0
    ''' <summary>
    ''' Only raises PrintNewChgType with the charge description, so the listing can start a new
    ''' section.
    ''' </summary>
    Private Function PrintAcTypeTitle(ByVal pChargeDesc As String) As Boolean

        Try

            RaiseEvent PrintNewChgType(pChargeDesc)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintAcTypeTitle", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Adds one pending charge row built from a calculated charge row. Amount and PendingAmount
    ''' both take FinalApplChg, so the charge starts fully outstanding.
    ''' </summary>
    Private Function AddRecToPendingCharges(ByVal pBranchCode As Integer, ByVal dr1 As DataRow) As Boolean
        Try



            Dim drNew1 As DataRow
            '/ Temporary solution for not entering negetive Charges in PendingCharges table for
            '/ Total Deposit Statement only Branch Code is being taken for all the Charges Debited
            '/ so now the charge calculater passes Charge Branch cod also
            With rsPendingChg
                drNew1 = .NewRow
                drNew1("Auto") = vlngPendingAuto
                drNew1("Acno") = dr1("Acno")
                drNew1("ChargesDate") = ApplyDate
                drNew1("Amount") = dr1("FinalApplChg")
                drNew1("PendingAmount") = dr1("FinalApplChg")
                drNew1("ChargesNo") = dr1("ChargesNo")
                drNew1("Operator") = Operator1
                drNew1("Supervisor") = Supervisor
                drNew1("EntryNode") = NodeID
                drNew1("PLAcNo") = dr1("PLAcNo")
                drNew1("BranchCode") = pBranchCode
                ' The Auto counter advances once per added row, so rows added in one batch get
                ' consecutive values.
                vlngPendingAuto = vlngPendingAuto + 1

                .Rows.Add(drNew1)
            End With

            AddRecToPendingCharges = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToPendingCharges", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Also stores the result in ApplyAmtType, so later code that reads that property sees this
    ''' pattern's value.
    ''' </summary>
    Public Function GetBaseTypeForPatSubPat(ByVal pPatternNo As String, _
                ByVal pSubPatterNo As String) As ChgApplyAmtTypeEnum
        Dim objSubPat As dChargesSubPattern
        Dim pBaseType As ChgApplyAmtTypeEnum
        Try
            objSubPat = New dChargesSubPattern
            pBaseType = objSubPat.GetBaseTypeForPatSubPat(pPatternNo, pSubPatterNo)
            ApplyAmtType = pBaseType
            Return pBaseType
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeForPatSubPat", gModuleName)
        Finally
            objSubPat = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs charge number 158 for a single account as on pChargesAsOn and returns the total that
    ''' fCalculateChargesForPeriod leaves in mvarChgForAcNo.
    ''' </summary>
    Public Function FindMinBalCharges(ByVal pAcNo As Double, ByRef pChargesAsOn As Object) As Decimal
        Try
            With Me
                ' Reads the account type from characters 5 to 7 and the branch from characters 1
                ' to 4 of the account number. For 10120030000451, the branch is 1012 and the
                ' account type is 3.
                .StartAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .EndAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .StartBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .EndBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .StartChargeNo = 158
                .EndChargeNo = 158
                ' The apply date, start date and end date are set to the same date, and periodical
                ' mode is off, so only a single-date calculation runs.
                .ApplyDate = CDate(pChargesAsOn)
                .Startdate = CDate(pChargesAsOn)
                .EndDate = CDate(pChargesAsOn)
                .IsCalForPeriodical = 0
                ' Reset before the run, because the result is read from this field afterwards.
                mvarChgForAcNo = 0
                ' Staff accounts are skipped only for one configured bank short name. Appending ""
                ' turns a missing setting into an empty string, so ToUpper does not act on
                ' Nothing.
                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "ZALDEVIA" Then
                    .DoNotCalcForStaff = True
                End If
                .fCalculateChargesForPeriod(pAcNo, True, Nothing, Nothing)
                FindMinBalCharges = mvarChgForAcNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindMinBalCharges", gModuleName)
        End Try
    End Function
    ' Like FindMinBalCharges: the sweep charge ("A", code 172) or reverse sweep charge ("R", code
    ' 173) of one account as on the working date. With no account given in pSweepTo, the charge's PL
    ' account is returned there.
    Public Function SweepCharges(ByVal pAcNo As Double, ByVal pSweepType As String, ByRef pSweepTo As Double) As Decimal
        Dim lChargeNo As EnumCharges.ChargesEnum
        Try
            ' Any sweep type other than "R" gets the ordinary sweep charge.
            If pSweepType = "R" Then
                lChargeNo = EnumCharges.ChargesEnum.chgSweepReverseCharges
            Else
                lChargeNo = EnumCharges.ChargesEnum.chgSweepCharges
            End If
            With Me
                .StartAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .EndAcType = CInt(Mid(CStr(pAcNo), 5, 3))
                .StartBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .EndBranch = CInt(Mid(CStr(pAcNo), 1, 4))
                .StartChargeNo = lChargeNo
                .EndChargeNo = lChargeNo
                ' The date comes from the working date of the branch that owns the account, not
                ' from a date the caller passes in.
                .ApplyDate = FetchWorkingDate(gBranchCode(pAcNo))
                .Startdate = .ApplyDate
                .EndDate = .ApplyDate
                .IsCalForPeriodical = 0
                mvarChgForAcNo = 0
                .fCalculateChargesForPeriod(pAcNo, True, Nothing, Nothing)
                ' The PL account is looked up only when the caller passes 0, so a nonzero pSweepTo
                ' is returned unchanged.
                If pSweepTo = 0 Then pSweepTo = GetPlAcNoForChg(lChargeNo, pAcNo)
                SweepCharges = mvarChgForAcNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SweepCharges", gModuleName)
        End Try
    End Function
End Class
