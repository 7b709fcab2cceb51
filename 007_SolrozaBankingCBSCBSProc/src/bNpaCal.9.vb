' Decides which NPA code one account should carry on the working date or on a projected date, then
' records that result together with provision entries, account marks and the related vouchers.
' NPAIdentificationForNPA first loads the account row, the zone's NPA parameter rows and the
' current NPA master record. It then runs a series of reason scans: document renewal, limit
' renewal, overdue installment, overdue interest, excess drawing power, stock renewal, receivable,
' credit transaction and NPA date. Each scan turns a reason date into a period and matches it
' against the start and end ranges of the parameter rows. The scans share the running NPACode, the
' prorate rates, NextPeriod, and a set of reason flags and period counters that live outside the
' method and are reset before the first scan. Depending on the mode and the flags, the method
' either adds one row to the caller's dtNPAList and returns, or writes the live or projection
' master tables, the provision records and the account marks.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSConstants
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Configuration
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Res.StringResources

Partial Public Class bNpaCal
    Inherits BusinessCommon

#Region "BASE"
    ''' <summary>
    ''' Returns False and puts a message ending in "|" into pOutError in five cases: the base type
    ''' is not 3, 4 or 5; there is no current NPA master record on the live path; the account row is
    ''' missing; the NPA sub code is zero for bank nature 11; or there are no parameter rows.
    ''' Several other paths leave through Exit Function, which returns the Boolean default False and
    ''' leaves pOutError unchanged. The method returns True once the classification has been
    ''' recorded or listed. Exceptions are wrapped and rethrown, never turned into a False result.
    ''' </summary>
    Public Function NPAIdentificationForNPA(ByVal pAcno As Double, ByVal pBaseType As Integer, ByVal pWorkingDate As Date, ByVal pBranchCode As Long, _
    ByVal pOpr As Long, ByVal pEntryNode As Long, ByVal pGenProvisionVch As Boolean, ByVal pFromDayEnd As Boolean, ByRef pOutError As String, _
    ByVal pCurrencyCode As String, Optional ByVal blnForOnlyCalculation As Boolean = False, Optional ByRef dtNPAList As DataTable = Nothing, _
    Optional ByVal blnProjection As Boolean = False, Optional ByVal pUptoEndDate As Date = Nothing) As Boolean

        ' Receives the result of the zone's interest-indicator lookup. When that lookup finds
        ' nothing, the method stops early.
        Dim blnShowNotificationMark As Boolean = False
        Dim blnLoanAccount As Boolean = False
        Dim blnProvisionApplicable As Boolean
        Dim blnMarkAsNPA As Boolean
        Dim dtResult As New DataTable
        Dim objAcc As bAccounts
        Dim objAcNo As dAccountMaster
        Try
            ' The bank nature code is read once here. Later checks call GetBankNature again, so
            ' both forms must agree for the branches below to stay consistent.
            Dim pNatureOfBank As Byte = GetBankNature()
            Dim intBaseType As Integer

            ' A base type of 0 from the caller means "look it up from the account". Any other
            ' value is trusted as given and is not checked against the account.
            If pBaseType = 0 Then
                intBaseType = gBaseType(pAcno)
            Else
                intBaseType = pBaseType
            End If

            ' blnLoanAccount decides the unit of every reason period. When it is True, periods
            ' stay in days. When it is False, each scan converts days into months. Natures 11, 14,
            ' 15 and 19 always count in days; nature 20 counts in days only for base type 4.
            If pNatureOfBank = 11 OrElse pNatureOfBank = 15 OrElse pNatureOfBank = 14 OrElse pNatureOfBank = 19 Then
                blnLoanAccount = True
            ElseIf pNatureOfBank = 20 AndAlso intBaseType = 4 Then
                blnLoanAccount = True
            End If

            ' Only base types 3, 4 and 5 are handled. The scans pair types 3 and 4 with the
            ' reason's AdvApply flag and type 5 with its LoanApply flag, so any other type could
            ' never match a range.
            If Not (intBaseType = 4) And Not (intBaseType = 5) And Not (intBaseType = 3) Then
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1075") & "|"
                Return False
            End If

            Dim pBusZoneCode As Integer
            ' The class's indexed default member, called with the account number, yields the zone
            ' code. That code selects the account detail, the indicator record and the parameter
            ' list used below.
            pBusZoneCode = Me(pAcno)

            Dim objNPAMRec As biNPAAcMaster

            Dim intCurrentNPACode As Integer
            Dim intMarkAsNPA As Integer
            Dim PrevIntIndicator As Integer
            Dim blnReason1 As Boolean
            Dim blnReason2 As Boolean
            Dim blnReason3 As Boolean
            Dim blnReason4 As Boolean
            Dim blnReason5 As Boolean
            Dim blnReason7 As Boolean
            Dim NPACode As Integer
            Dim intCurrentSubCode As Integer
            Dim dtNPAAcMast As DataTable

            ' The current NPA code comes from the live master on a normal run and from the
            ' projection master when blnProjection is set. Later steps compare the newly found
            ' code against this value to choose between insert, update or reversal.
            If Not blnProjection Then
                objNPAMRec = New biNPAAcMaster

                ' On the live path a missing current master record is an error. On the projection
                ' path an empty table is not, and the current code there simply stays 0.
                If objNPAMRec.GetCurrentNPAAcDetails(pAcno) Then
                    With objNPAMRec
                        blnReason1 = IIf(.NpaReasion1 = 0, False, True)
                        blnReason2 = IIf(.NpaReasion2 = 0, False, True)
                        blnReason3 = IIf(.NpaReasion3 = 0, False, True)
                        blnReason4 = IIf(.NpaReasion4 = 0, False, True)
                        blnReason5 = IIf(.NpaReasion5 = 0, False, True)
                        blnReason7 = IIf(.NpaReasion7 = 0, False, True)
                        intCurrentNPACode = .NPACode
                    End With
                Else
                    pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1078") & "|"
                    Return False
                End If
            Else
                Dim objNPAProMaster As New diNPAAcMaster

                ' If the projection table has no row, intCurrentNPACode stays 0. Any code found
                ' later then differs from it, which sends the run down the code-change path.
                dtNPAAcMast = objNPAProMaster.GetCurrentNPAAcDetailsForProjection(pAcno)
                If dtNPAAcMast.Rows.Count > 0 Then
                    blnReason1 = IIf(dtNPAAcMast.Rows(0)("NpaReasion1") = 0, False, True)
                    blnReason2 = IIf(dtNPAAcMast.Rows(0)("NpaReasion2") = 0, False, True)
                    blnReason3 = IIf(dtNPAAcMast.Rows(0)("NpaReasion3") = 0, False, True)
                    blnReason4 = IIf(dtNPAAcMast.Rows(0)("NpaReasion4") = 0, False, True)
                    blnReason5 = IIf(dtNPAAcMast.Rows(0)("NpaReasion5") = 0, False, True)
                    blnReason7 = IIf(dtNPAAcMast.Rows(0)("NpaReasion7") = 0, False, True)
                    intCurrentNPACode = dtNPAAcMast.Rows(0)("NPACode")
                End If
            End If

            Dim objNPAcAcc As New dNpaCal
            Dim dtNPAAccount As DataTable
            ' The same account number is passed as both ends of the range, so at most one account
            ' is expected. Every later read uses Rows(0) only.
            dtNPAAccount = objNPAcAcc.GetAccountDetail(pBusZoneCode, pAcno, pAcno)
            If dtNPAAccount.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1077") & "|"
                Return False
            End If

            Dim objNPAIndicator As New biNPAINTIndicator
            ' The indicator record's Reason1 to Reason10 settings gate the individual scans below.
            ' When no record exists for the zone, the method ends here, returns False and writes
            ' no error text.
            blnShowNotificationMark = objNPAIndicator.GetRecord(pBusZoneCode, Nothing)
            If Not blnShowNotificationMark Then
                Exit Function
            End If

            Dim objNPAparm As New diNPAParameter
            Dim dtReasonList As DataTable
            ' Bank nature 11 reads parameters for the account's NPA sub code. Every other nature
            ' reads the zone-wide list. A zero sub code cannot select a list, so it fails with a
            ' message.
            If GetBankNature() = 11 Then
                intCurrentSubCode = dtNPAAccount.Rows(0)("NpaSubCode")
                If intCurrentSubCode = 0 Then
                    pOutError = "NPA Sub code not found|"
                    Return False
                End If
                dtReasonList = objNPAparm.GetListSubCodeWise(pBusZoneCode, intCurrentSubCode)
            Else
                dtReasonList = objNPAparm.GetList(pBusZoneCode)
            End If
            ' Each scan matches periods against these rows. With no rows there is nothing to
            ' classify against, so this is treated as an error.
            If dtReasonList.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1076") & "|"
                Return False
            End If

            Dim lngStartRangeInst As Long
            Dim lngStartRangeInt As Long
            Dim lngStartRangeRec As Long

            ' Both branches read the first parameter row only. These three start values are used
            ' later as day offsets for NextPeriod on accounts counted in days.
            If dtReasonList.Rows.Count > 1 Then
                lngStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeInstallment")) = True, 0, dtReasonList.Rows(0)("startRangeInstallment"))
                lngStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeInterest")) = True, 0, dtReasonList.Rows(0)("startRangeInterest"))
                lngStartRangeRec = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeReceivable")) = True, 0, dtReasonList.Rows(0)("startRangeReceivable"))
            Else
                lngStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeInstallment")) = True, 0, dtReasonList.Rows(0)("startRangeInstallment"))
                lngStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeInterest")) = True, 0, dtReasonList.Rows(0)("startRangeInterest"))
                lngStartRangeRec = IIf(IsDBNull(dtReasonList.Rows(0)("startRangeReceivable")) = True, 0, dtReasonList.Rows(0)("startRangeReceivable"))
            End If

            ' A missing or zero start range becomes 1. For example, a start of 0 makes NextPeriod
            ' the reason date plus 1 day rather than the reason date itself.
            lngStartRangeInst = IIf(lngStartRangeInst = 0, 1, lngStartRangeInst)
            lngStartRangeInt = IIf(lngStartRangeInt = 0, 1, lngStartRangeInt)
            lngStartRangeRec = IIf(lngStartRangeRec = 0, 1, lngStartRangeRec)

            Dim dblIntInd7 As Double
            Dim dblClearBal As Double
            Dim dtOpeningDate As Date
            Dim dtTODDate As Date
            Dim ReasonCode As Integer
            Dim dblNPAIntPrePeriod As Double
            Dim IntInd3 As Integer
            Dim intExemptedPeriod As Integer
            Dim dtLastReceivableRecDate As Date

            ' Null account columns fall back to neutral values. Balances and indicators become 0.
            ' A missing opening date becomes the working date, so periods measured from it come
            ' out as 0 days. A missing last receivable date also becomes the working date, which
            ' gives the receivable reason a zero period.
            dblIntInd7 = IIf(IsDBNull(dtNPAAccount.Rows(0)("InterestInd7")) = True, 0, dtNPAAccount.Rows(0)("InterestInd7"))
            dblClearBal = IIf(IsDBNull(dtNPAAccount.Rows(0)("ClearBalance")) = True, 0, dtNPAAccount.Rows(0)("ClearBalance"))
            dtOpeningDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("OpeningDate")) = True, pWorkingDate, dtNPAAccount.Rows(0)("OpeningDate"))
            ' A missing TOD date becomes Date.MinValue, which equals Nothing for a Date. The
            ' excess-drawing-power scan tests for that value and then leaves its period at 0.
            dtTODDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("TODDate")) = True, Date.MinValue, dtNPAAccount.Rows(0)("TODDate"))
            ReasonCode = IIf(IsDBNull(dtNPAAccount.Rows(0)("CustNPACode")) = True, 0, dtNPAAccount.Rows(0)("CustNPACode"))
            dblNPAIntPrePeriod = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPAInterest")) = True, 0, dtNPAAccount.Rows(0)("NPAInterest"))
            IntInd3 = IIf(IsDBNull(dtNPAAccount.Rows(0)("InterestIndDr")) = True, 0, dtNPAAccount.Rows(0)("InterestIndDr"))
            intExemptedPeriod = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPAExumptedPeriod")) = True, 0, dtNPAAccount.Rows(0)("NPAExumptedPeriod"))
            dtLastReceivableRecDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("LastReceivableRecDate")) = True, pWorkingDate, dtNPAAccount.Rows(0)("LastReceivableRecDate"))

            ' All reason periods are measured up to this date. A caller that passes no end date
            ' gets Nothing, which for Date is MinValue, so the working date is used.
            Dim ProjectionDate As Date = pWorkingDate
            If pUptoEndDate <> Nothing Then
                ProjectionDate = pUptoEndDate
            End If

            Dim objInterestMaster As New dInterestMaster
            Dim strOpeningDate As Date
            Dim IntInd3PendingSoFar As Double
            ' Loads the date from which interest has been pending and the total pending since
            ' then. The total later reduces the principal base and serves as the base for interest
            ' provision. When no start date comes back, the working date is used, which makes the
            ' interest-overdue period 0.
            objInterestMaster.GetStartDateSinceIntPending(pAcno, strOpeningDate)
            objInterestMaster.GetTotInterestPendingSince(pAcno, strOpeningDate, IntInd3PendingSoFar)
            If strOpeningDate = Nothing Then
                strOpeningDate = pWorkingDate
            End If

            ' dblNPAProRatedAmt and dblNPAProRatedPer hold the principal and interest provision
            ' rates of the row that currently decides NPACode. Each later scan compares its rows
            ' against these two running values.
            Dim dblNPAProRatedPer As Double = 0
            Dim dblNPAProRatedAmt As Double = 0
            Dim dblProvOnDI As Double = 0
            Dim dblProvOnSecuredPrin As Double = 0

            ' These flags and period counters are not declared in this method, so they would still
            ' hold values from a previous account. Resetting them here keeps one call's reasons
            ' from leaking into the next.
            blnDocRenewalDate = False
            blnLmtRenewalDate = False
            blnOverDueInstallment = False
            blnOverDueInterest = False
            blnExcessDP = False
            blnStockRenDate = False
            blnCreditTrn = False
            blnDueInterestChgRec = False
            blnNPADATE = False

            intLmtRenewalPrd = 0
            intDocRenewalPrd = 0
            intOverDueInstallmentPrd = 0
            intOverDueInterestPrd = 0
            intExcessDPPrd = 0
            intStockRenPrd = 0
            intDueInterestChgRecPrd = 0
            intNoofOverdueInstalment = 0

            ' NextPeriod starts as Nothing and collects the earliest effective date found across
            ' all scans. Prd is reused by every scan and is set back to 0 before each row is
            ' evaluated.
            Dim NextPeriod As Date
            Dim Prd As Integer
            Dim intStartRangeInst As Long
            ' This value is overwritten by every parameter row a scan reads. Its final value
            ' therefore comes from the last row read by the last scan that ran, and it chooses
            ' which principal-provision method is used at the end.
            Dim intInstallmentPrincipalProvision As Int16
            Dim dteReasonDate As Date
            Dim dteOIDueDateCR As Date
            Dim intOIFreq As Integer
            Dim dtLastCrTrnDate As Date
            Dim NoOfOverDueInst As Long

            Dim objNPARsn As New biNPAReason

            ' Bank nature 16 skips all the date-based reason scans below. For that nature, only
            ' the NPA-date scan further down can set a code.
            If pNatureOfBank <> 16 Then

                ' Using And rather than AndAlso means GetRecord(1) always runs. That call loads
                ' objNPARsn, whose AdvApply and LoanApply flags are read inside the loop, so the
                ' flags always belong to the reason being scanned.
                If objNPARsn.GetRecord(1) And objNPAIndicator.Reason1 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1
                        Dim intStdAssetsFromParam As Integer
                        ' Rows with a non-zero StdAssets value are skipped in every scan, so they
                        ' can never supply an NPA code.
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            ' intStartRangeInst is declared outside the loop. It keeps the last
                            ' row's adjusted value after the loop ends, and later scans and
                            ' NextPeriod calculations reuse that variable.
                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Prd = 0

                            ' The document renewal date is measured in days to the projection
                            ' date, falling back to the opening date. If neither the advance
                            ' branch nor the loan branch applies, Prd stays 0 and
                            ' blnProvisionApplicable keeps its earlier value.
                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("DocRenDate")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("DocRenDate"))
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                                dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("DocRenDate")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("DocRenDate"))
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            End If
                            ' For accounts counted in months, any part of a 30-day block counts as
                            ' a whole month. For example, 95 days gives Int(3.16)=3 with remainder
                            ' 5, so 4 months; 90 days gives 3 months; 20 days gives 0. A negative
                            ' day count also ends as 0, because Int floors below zero.
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            ' The exemption period shifts the band's start. With an exemption of
                            ' 6, a start of 3 becomes 6 and a start of 9 becomes 3. If the shifted
                            ' start passes the row's end, the whole scan for this reason stops,
                            ' not only the current row.
                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            ' In projection mode, the row's InstallmentsForProjection count is
                            ' taken off both ends of the range, but only when the result stays
                            ' above zero. For example, start 6 with 2 due becomes 4, while start 2
                            ' with 2 due stays at 2.
                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If

                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If

                            ' Reason 1 runs first and has no earlier code to beat, so the first
                            ' applicable row in range sets NPACode and its rates directly. Because
                            ' of this, the order in which the parameter rows are returned decides
                            ' the result.
                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                            And blnProvisionApplicable Then
                                intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                If Not blnLoanAccount Then
                                    ' For accounts counted in months, the candidate date is the
                                    ' reason date plus the adjusted start range in months. It
                                    ' replaces NextPeriod only when it is earlier or when
                                    ' NextPeriod is still unset.
                                    If dteReasonDate.AddMonths(intStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    ' NextPeriod starts as Nothing (Date.MinValue), and both tests
                                    ' treat that as unset. After that it keeps
                                    ' the earliest date found: the reason date plus the first
                                    ' row's start range in days.
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                ' The code read here becomes the bar that every later scan must
                                ' exceed before it can replace the classification.
                                NPACode = dtReasonList.Rows(i)("Code")
                                blnDocRenewalDate = True

                                intDocRenewalPrd = Prd

                                dblNPAProRatedAmt = dblAmtProrate
                                dblNPAProRatedPer = dblIntProrate

                                ' A row whose PrinProvReqd is 0 keeps its interest rate but sets
                                ' the principal rate to 0, so no principal provision is raised for
                                ' this code.
                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If
                                Exit For
                            End If
                        End If
                    Next
                End If
                ' Each scan sets blnProvisionApplicable only inside its own base-type branch.
                ' Clearing it between scans stops a True value from one reason from letting the
                ' next reason's rows match with a period of 0.
                blnProvisionApplicable = False

                ' Reason 2 follows the same pattern, but measures from the limit renewal date,
                ' falling back to the opening date.
                If objNPARsn.GetRecord(2) And objNPAIndicator.Reason2 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1
                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("LimitRenDate")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("LimitRenDate"))
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                                dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("LimitRenDate")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("LimitRenDate"))
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If

                            ' The first test records the flag and period for any applicable row in
                            ' range, even one whose code is not higher. The second test decides
                            ' whether the row may take over NPACode, and only that second test
                            ' ends the loop.
                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                blnLmtRenewalDate = True
                                intLmtRenewalPrd = Prd
                            End If

                            ' Once a row has a higher code, it is adopted if either its principal
                            ' rate or its interest rate is at least the current one. For example,
                            ' with current rates 10 and 20, a row with 15 and 10 is taken by the
                            ' first test. The second test then compares 10 with the new 10 and
                            ' takes the same row again.
                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnLmtRenewalDate = True
                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                ' The comparison uses the reason date plus Prd months, but the
                                ' stored value is the reason date plus the start range in months.
                                ' NextPeriod therefore records the date on which the matched band
                                ' began.
                                If Not blnLoanAccount Then
                                    If dteReasonDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                ' Zeroing the principal rate only after the comparisons means a
                                ' later scan compares against 0 and can adopt its own row on the
                                ' principal test alone.
                                If dblprin = 0 Then dblNPAProRatedAmt = 0

                                ' Exit For is reached only from the branch where a row has a
                                ' higher code. A row that is in range but carries a lower code
                                ' sets the flag and lets the loop continue.
                                Exit For

                            End If

                        End If

                    Next
                End If
                blnProvisionApplicable = False

                ' Reason 3 measures how long installments have been overdue. Its date comes from
                ' the installment schedule and the paid and due installment counts in the account
                ' row.
                If objNPARsn.GetRecord(3) And objNPAIndicator.Reason3 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                ' For advance base types this reason never applies. The month
                                ' difference is computed and then discarded, Prd ends at 0, and
                                ' blnProvisionApplicable is False.
                                Prd = DateDiff("m", strOpeningDate, ProjectionDate)
                                Prd = 0
                                blnProvisionApplicable = False
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then

                                Dim lngOIDueInst As Long
                                Dim lngOIPaidDueInst As Long

                                ' dteOIDueDateCR and intOIFreq are kept after this scan. The
                                ' overdue-interest scan later reuses the first installment date,
                                ' and the special-configuration check uses the frequency.
                                dteOIDueDateCR = IIf(IsDBNull(dtNPAAccount.Rows(0)("FirstInstDate")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("FirstInstDate"))
                                intOIFreq = IIf(IsDBNull(dtNPAAccount.Rows(0)("InstFrequency")) = True, 0, dtNPAAccount.Rows(0)("InstFrequency"))
                                lngOIDueInst = IIf(IsDBNull(dtNPAAccount.Rows(0)("DueInstalment")) = True, 0, dtNPAAccount.Rows(0)("DueInstalment"))
                                lngOIPaidDueInst = IIf(IsDBNull(dtNPAAccount.Rows(0)("PaidInstalment")) = True, 0, dtNPAAccount.Rows(0)("PaidInstalment"))
                                ' The overdue installment count is due minus paid. It is worked
                                ' out before the paid count is adjusted below, so an account with
                                ' nothing paid keeps its full count.
                                intNoofOverdueInstalment = lngOIDueInst - lngOIPaidDueInst
                                ' For natures other than 14 and 15, a paid count of 0 becomes 1.
                                ' The reason date then lands on the first installment date itself
                                ' rather than one period before it.
                                If GetBankNature() <> 15 AndAlso GetBankNature() <> 14 Then
                                    If lngOIPaidDueInst = 0 Then
                                        lngOIPaidDueInst = 1
                                    End If
                                End If
                                ' For natures 14 and 15 with installments overdue, the method
                                ' first asks for the paid date of the next unpaid installment. It
                                ' falls back to the schedule when that lookup returns Nothing.
                                ' With nothing overdue, the reason date is the projection date, so
                                ' the period is 0.
                                If GetBankNature() = 15 OrElse GetBankNature() = 14 Then
                                    If intNoofOverdueInstalment > 0 Then
                                        If IsNothing(objNPAcAcc.getLastInstPaidDate(pAcno, CInt(lngOIPaidDueInst + 1))) = False Then
                                            dteReasonDate = objNPAcAcc.getLastInstPaidDate(pAcno, CInt(lngOIPaidDueInst + 1))
                                        Else
                                            If intOIFreq = 30 Or intOIFreq = 31 Then
                                                ' For monthly frequencies, the paid count minus one
                                                ' is added as months to the first installment date.
                                                ' For example, a first date of 10 Jan with 3 paid
                                                ' gives 10 Mar. With a 7-day frequency and 3 paid,
                                                ' the result is 14 days after the first date.
                                                dteReasonDate = DateAdd("m", lngOIPaidDueInst - 1, dteOIDueDateCR)
                                            Else
                                                dteReasonDate = DateAdd("d", (lngOIPaidDueInst - 1) * intOIFreq, dteOIDueDateCR)
                                            End If
                                        End If
                                    Else
                                        dteReasonDate = ProjectionDate
                                    End If
                                Else
                                    If intOIFreq = 30 Or intOIFreq = 31 Then
                                        dteReasonDate = DateAdd("m", lngOIPaidDueInst - 1, dteOIDueDateCR)
                                    Else
                                        dteReasonDate = DateAdd("d", (lngOIPaidDueInst - 1) * intOIFreq, dteOIDueDateCR)
                                    End If
                                End If

                                blnProvisionApplicable = True

                                ' When the bankshortname setting equals one particular value, the
                                ' period comes from getOverdueDays using Overdue5 and the
                                ' installment amount instead of the schedule dates. For accounts
                                ' counted in months, that figure is then divided by the
                                ' installment frequency.
                                If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "SSBL" Then
                                    Prd = getOverdueDays(GetDecimalValue(dtNPAAccount.Rows(0)("Overdue5")), intOIFreq, GetDecimalValue(dtNPAAccount.Rows(0)("InstalmentAmount")), False)
                                    If Not blnLoanAccount Then
                                        Prd = Int(Prd / intOIFreq)
                                    End If
                                Else
                                    ' An account whose paid count has reached the due count is not
                                    ' overdue, so its period is 0 whatever the dates say.
                                    If lngOIPaidDueInst >= lngOIDueInst Then
                                        Prd = 0
                                    Else
                                        Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                        If Not blnLoanAccount Then
                                            ' A conversion happens only after at least one full
                                            ' installment frequency has elapsed. Nature 20 then
                                            ' floors to months and other natures round up. For
                                            ' example, 45 days at frequency 30 gives 1 month for
                                            ' nature 20 and 2 months for the others.
                                            If Int(Prd / intOIFreq) > 0 Then
                                                If pNatureOfBank = 20 Then
                                                    Prd = Int(Prd / 30)
                                                Else
                                                    If Prd Mod 30 > 0 Then
                                                        Prd = Int(Prd / 30) + 1
                                                    Else
                                                        Prd = Int(Prd / 30)
                                                    End If
                                                End If
                                            Else
                                                Prd = 0
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                blnOverDueInstallment = True
                                intOverDueInstallmentPrd = Prd
                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnOverDueInstallment = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If Not blnLoanAccount Then
                                    If dteReasonDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                If dblprin = 0 Then dblNPAProRatedAmt = 0

                                Exit For

                            End If
                        End If
                    Next
                End If
                blnProvisionApplicable = False

                ' Reason 4 measures overdue interest. Under the special bankshortname value, it
                ' jumps past the whole scan to AA in two cases: when getOverdueDays with its last
                ' argument True returns less than 3, or when the paid installment count exceeds
                ' the due count.
                If objNPARsn.GetRecord(4) And objNPAIndicator.Reason4 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then

                    If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "SSBL" AndAlso getOverdueDays(GetDecimalValue(dtNPAAccount.Rows(0)("Overdue5")), intOIFreq, GetDecimalValue(dtNPAAccount.Rows(0)("InstalmentAmount")), True) < 3 Then
                        GoTo AA
                    End If
                    If (IIf(IsDBNull(dtNPAAccount.Rows(0)("PaidInstalment")) = True, 0, dtNPAAccount.Rows(0)("PaidInstalment")) > GetIntegerValue(IIf(IsDBNull(dtNPAAccount.Rows(0)("DueInstalment")) = True, 0, dtNPAAccount.Rows(0)("DueInstalment")))) AndAlso (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "SSBL" Then
                        GoTo AA
                    End If

                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                ' For advance base types, the period runs from the date since
                                ' which interest has been pending, which was loaded earlier from
                                ' the interest master.
                                Prd = DateDiff("d", strOpeningDate, ProjectionDate)
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then

                                Dim dteOverDueSinceDate As Date

                                ' For loans, the start is the later of the interest-pending date
                                ' and the first installment date, capped at the projection date.
                                ' If the installment scan did not run, the first installment date
                                ' is still Nothing, and the pending date is used unchanged.
                                dteOverDueSinceDate = strOpeningDate

                                If IsDate(dteOverDueSinceDate) And IsDate(dteOIDueDateCR) Then
                                    If (dteOverDueSinceDate <> Nothing And dteOIDueDateCR <> Nothing) Then
                                        If dteOIDueDateCR > dteOverDueSinceDate Then
                                            dteOverDueSinceDate = dteOIDueDateCR
                                            If dteOverDueSinceDate > ProjectionDate Then
                                                dteOverDueSinceDate = ProjectionDate
                                            End If
                                        End If
                                    End If
                                End If
                                ' For example, with interest pending since 1 Mar, a first
                                ' installment on 15 Mar and a projection date of 14 Apr, the start
                                ' becomes 15 Mar and the period is 30 days.
                                Prd = DateDiff("d", dteOverDueSinceDate, ProjectionDate)
                                blnProvisionApplicable = True
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                blnOverDueInterest = True
                                intOverDueInterestPrd = Prd

                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnOverDueInterest = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If

                                If Not blnLoanAccount Then
                                    If dteReasonDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                ' This scan's NextPeriod is based on dteReasonDate, which is the
                                ' value left by the most recent earlier scan that assigned it.
                                Exit For
                            End If
                        End If
                    Next
' This is the target of the two skips above. Execution resumes with the excess drawing power scan.
AA:
                End If

                blnProvisionApplicable = False

                ' Reason 5 applies to advance base types only. For loans the period is forced to 0
                ' and blnProvisionApplicable is False.
                If objNPARsn.GetRecord(5) And objNPAIndicator.Reason5 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                ' The period runs from the TOD date. When that date was null it
                                ' was set to MinValue, so Prd stays 0 and only a band starting at
                                ' 0 could match.
                                If IsDate(dtTODDate) And dtTODDate <> Nothing Then
                                    Prd = DateDiff("d", dtTODDate, ProjectionDate)
                                End If
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                                Prd = 0
                                blnProvisionApplicable = False
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If
                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                blnExcessDP = True
                                intExcessDPPrd = Prd

                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnExcessDP = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If

                                If Not blnLoanAccount Then
                                    If dteReasonDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                Exit For

                            End If
                        End If
                    Next
                End If

                blnProvisionApplicable = False

                ' The stock renewal scan loads reason record 7 but is gated by the indicator's
                ' Reason6 setting. The results are stored in blnStockRenDate and intStockRenPrd.
                If objNPARsn.GetRecord(7) And objNPAIndicator.Reason6 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            ' A null stockrendate makes both branches fail. blnProvisionApplicable
                            ' then stays False, so no row can match for this reason.
                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes And Not IsDBNull(dtNPAAccount.Rows(0)("stockrendate")) Then
                                dteReasonDate = dtNPAAccount.Rows(0)("stockrendate")
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes And Not IsDBNull(dtNPAAccount.Rows(0)("stockrendate")) Then
                                dteReasonDate = dtNPAAccount.Rows(0)("stockrendate")
                                Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                                blnProvisionApplicable = True
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                blnStockRenDate = True
                                intStockRenPrd = Prd

                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnStockRenDate = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If Not blnLoanAccount Then
                                    If dteReasonDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dteReasonDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dteReasonDate.AddDays(lngStartRangeInst)
                                    End If
                                End If

                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If

                                Exit For

                            End If
                        End If
                    Next
                End If
                blnProvisionApplicable = False

                ' Reason 10 uses the receivable ranges rather than the installment ranges. Unlike
                ' the other scans, it applies no exemption period and no projection adjustment.
                If objNPARsn.GetRecord(10) And objNPAIndicator.Reason10 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV Then
                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intStartRangeRec As Long
                            Dim intEndRangeRec As Long

                            ' StartRangeReceivable and EndRangeReceivable are compared directly
                            ' with the period, which is in months for accounts counted in months
                            ' and in days for the others.
                            intStartRangeRec = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeReceivable")) = True, 0, dtReasonList.Rows(i)("StartRangeReceivable"))
                            intEndRangeRec = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeReceivable")) = True, 0, dtReasonList.Rows(i)("EndRangeReceivable"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                Prd = DateDiff("d", dtLastReceivableRecDate, ProjectionDate)
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                                Prd = DateDiff("d", dtLastReceivableRecDate, ProjectionDate)
                                blnProvisionApplicable = True
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If Prd >= intStartRangeRec And Prd <= intEndRangeRec _
                                    And blnProvisionApplicable Then

                                blnDueInterestChgRec = True
                                intDueInterestChgRecPrd = Prd
                            End If

                            If Prd >= intStartRangeRec And Prd <= intEndRangeRec _
                                    And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnDueInterestChgRec = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If

                                If Not blnLoanAccount Then
                                    ' For accounts counted in months with a start above 1, the
                                    ' date is the last receivable date plus start-1 months plus
                                    ' one day. For example, a start of 3 and a last date of 15 Jan
                                    ' gives 16 Mar. A start of 1 gives 15 Feb.
                                    If dtLastReceivableRecDate.AddMonths(intStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        If intStartRangeRec > 1 Then
                                            NextPeriod = dtLastReceivableRecDate.AddMonths(intStartRangeRec - 1)
                                            NextPeriod = NextPeriod.AddDays(1)
                                        Else
                                            NextPeriod = dtLastReceivableRecDate.AddMonths(intStartRangeRec)
                                        End If
                                    End If
                                Else
                                    ' For accounts counted in days, the offset is the first
                                    ' parameter row's receivable start, which defaults to 1, not
                                    ' the matching row's own start.
                                    If dtLastReceivableRecDate.AddDays(lngStartRangeRec) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dtLastReceivableRecDate.AddDays(lngStartRangeRec)
                                    End If
                                End If

                                Exit For
                            End If
                        End If
                    Next
                End If
                blnProvisionApplicable = False

                ' The credit-transaction reason checks no indicator setting. It runs whenever
                ' reason record 11 exists.
                If objNPARsn.GetRecord(11) Then

                    Dim objDailyTrn As New dDailytransactions
                    ' A credit posted today makes the period 0. Otherwise the last credit date is
                    ' used, and if there has never been a credit, the opening date.
                    If objDailyTrn.IsCreditTrnToday(pAcno) Then
                        dtLastCrTrnDate = pWorkingDate
                    Else
                        objDailyTrn.GetLastCreditTrnDate(pAcno, dtLastCrTrnDate)
                        If dtLastCrTrnDate = Nothing Then
                            dtLastCrTrnDate = dtOpeningDate
                        End If
                    End If

                    For i As Integer = 0 To dtReasonList.Rows.Count - 1

                        Dim intStdAssetsFromParam As Integer
                        intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                        If intStdAssetsFromParam = 0 Then

                            Dim intEndRangeInst As Long
                            Dim intStartRangeInt As Long
                            Dim intEndRangeInt As Long

                            intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                            intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                            intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                            intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                            Dim dblAmtProrate As Double
                            dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                            Dim dblIntProrate As Double
                            dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                            Dim dblprin As Integer
                            dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                            intInstallmentPrincipalProvision = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvOn")) = True, 0, dtReasonList.Rows(i)("PrinProvOn"))

                            Dim UnSecAmtProvRatePrm As Double
                            UnSecAmtProvRatePrm = IIf(IsDBNull(dtReasonList.Rows(i).Item("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))

                            Dim IntDueInstallment As Integer
                            IntDueInstallment = IIf(IsDBNull(dtReasonList.Rows(i).Item("InstallmentsForProjection")) = True, 0, dtReasonList.Rows(i)("InstallmentsForProjection"))

                            Prd = 0

                            If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                                ' The loan branch checks dtTODDate with IsDate but uses the credit
                                ' date for the period. Only the not-Nothing test on
                                ' dtLastCrTrnDate limits it.
                                If IsDate(dtLastCrTrnDate) And dtLastCrTrnDate <> Nothing Then
                                    Prd = DateDiff("d", dtLastCrTrnDate, ProjectionDate)
                                End If
                                blnProvisionApplicable = True
                            ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                                If IsDate(dtTODDate) And dtLastCrTrnDate <> Nothing Then
                                    Prd = DateDiff("d", dtLastCrTrnDate, ProjectionDate)
                                End If
                                blnProvisionApplicable = True
                            End If
                            If Not blnLoanAccount Then
                                If Int(Prd / 30) > 0 Then
                                    If Prd Mod 30 > 0 Then
                                        Prd = Int(Prd / 30) + 1
                                    Else
                                        Prd = Int(Prd / 30)
                                    End If
                                Else
                                    Prd = 0
                                End If
                            End If

                            If intExemptedPeriod > 0 Then
                                If intStartRangeInst < intExemptedPeriod Then
                                    intStartRangeInst = intExemptedPeriod
                                Else
                                    intStartRangeInst = intStartRangeInst - intExemptedPeriod
                                End If
                                If intStartRangeInst > intEndRangeInst Then
                                    Exit For
                                End If
                            End If

                            If blnProjection Then
                                If intStartRangeInst - IntDueInstallment > 0 Then
                                    intStartRangeInst = intStartRangeInst - IntDueInstallment
                                End If
                                If intEndRangeInst - IntDueInstallment > 0 Then
                                    intEndRangeInst = intEndRangeInst - IntDueInstallment
                                End If
                            End If
                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                    And blnProvisionApplicable Then

                                ' This reason sets only its flag and keeps no period counter.
                                ' blnCreditTrn is not among the flags tested before the master and
                                ' provision writes below.
                                blnCreditTrn = True
                            End If

                            If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                                  And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                                blnCreditTrn = True

                                If dblAmtProrate >= dblNPAProRatedAmt Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedAmt = dblAmtProrate
                                    dblNPAProRatedPer = dblIntProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblIntProrate >= dblNPAProRatedPer Then
                                    intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                                    PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))
                                    dblNPAProRatedPer = dblIntProrate
                                    dblNPAProRatedAmt = dblAmtProrate
                                    NPACode = dtReasonList.Rows(i)("Code")
                                End If

                                If dblprin = 0 Then
                                    dblNPAProRatedAmt = 0
                                End If

                                If Not blnLoanAccount Then
                                    If dtLastCrTrnDate.AddMonths(Prd) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dtLastCrTrnDate.AddMonths(intStartRangeInst)
                                    End If
                                Else
                                    If dtLastCrTrnDate.AddDays(lngStartRangeInst) < NextPeriod OrElse NextPeriod = Nothing Then
                                        NextPeriod = dtLastCrTrnDate.AddDays(lngStartRangeInst)
                                    End If
                                End If
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            blnProvisionApplicable = False

            ' Only natures 16 and 20 run the NPA-date scan, and only when the account's stored NPA
            ' code is above NPA1 and reason 9 is enabled. AndAlso means GetRecord(9) is not called
            ' when the nature or code test fails.
            If (GetBankNature() = 20 OrElse GetBankNature() = 16) And GetIntegerValue(dtNPAAccount.Rows(0)("NPAcode")) > EnumClass.EnumNPACode.NPA1 AndAlso (objNPARsn.GetRecord(9) And objNPAIndicator.Reason9 = EnumClass.EnumIntIndicator.DOTRENDATE_INTJV) Then
                For i As Integer = 0 To dtReasonList.Rows.Count - 1
                    If i = 0 Then
                        ' The first parameter row's end range is kept as an offset. Later rows
                        ' subtract it so their bands count from where the first band ended.
                        NoOfOverDueInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i).Item("EndRangeInstallment"))
                    End If

                    Dim intStdAssetsFromParam As Integer
                    intStdAssetsFromParam = IIf(IsDBNull(dtReasonList.Rows(i).Item("StdAssets")) = True, 0, dtReasonList.Rows(i)("StdAssets"))
                    If intStdAssetsFromParam = 0 Then

                        Dim intEndRangeInst As Long
                        Dim intStartRangeInt As Long
                        Dim intEndRangeInt As Long

                        intStartRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInstallment")) = True, 0, dtReasonList.Rows(i)("StartRangeInstallment"))
                        intEndRangeInst = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInstallment")) = True, 0, dtReasonList.Rows(i)("EndRangeInstallment"))
                        intStartRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("StartRangeInterest")) = True, 0, dtReasonList.Rows(i)("StartRangeInterest"))
                        intEndRangeInt = IIf(IsDBNull(dtReasonList.Rows(i).Item("EndRangeInterest")) = True, 0, dtReasonList.Rows(i)("EndRangeInterest"))

                        Dim dblAmtProrate As Double
                        dblAmtProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("AmtProRate")) = True, 0, dtReasonList.Rows(i)("AmtProRate"))

                        Dim dblIntProrate As Double
                        dblIntProrate = IIf(IsDBNull(dtReasonList.Rows(i).Item("IntProRate")) = True, 0, dtReasonList.Rows(i)("IntProRate"))

                        Dim dblprin As Integer
                        dblprin = IIf(IsDBNull(dtReasonList.Rows(i).Item("PrinProvReqd")) = True, 0, dtReasonList.Rows(i)("PrinProvReqd"))

                        Prd = 0

                        If (intBaseType = 3 Or intBaseType = 4) And objNPARsn.AdvApply = EnumClass.YesNoEnum.Yes Then
                            dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPADAte")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("NPADAte"))
                            Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                            blnProvisionApplicable = True
                        ElseIf intBaseType = 5 And objNPARsn.LoanApply = EnumClass.YesNoEnum.Yes Then
                            dteReasonDate = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPADAte")) = True, dtOpeningDate, dtNPAAccount.Rows(0)("NPADAte"))
                            Prd = DateDiff("d", dteReasonDate, ProjectionDate)
                            blnProvisionApplicable = True
                        End If
                        If Not blnLoanAccount Then
                            If Int(Prd / 30) > 0 Then
                                If Prd Mod 30 > 0 Then
                                    Prd = Int(Prd / 30) + 1
                                Else
                                    Prd = Int(Prd / 30)
                                End If
                            Else
                                Prd = 0
                            End If
                        End If

                        ' For example, with a first row ending at 3, a later row with range 4 to
                        ' 12 is tested as 1 to 9 months since the NPA date. The first row's own
                        ' range is never shifted.
                        If i > 0 And intStartRangeInst >= NoOfOverDueInst Then
                            intStartRangeInst = intStartRangeInst - NoOfOverDueInst
                        End If

                        If i > 0 And intEndRangeInst >= NoOfOverDueInst Then
                            intEndRangeInst = intEndRangeInst - NoOfOverDueInst
                        End If
                        ' Unlike the other scans, there is no separate test that sets the flag for
                        ' a lower code. blnNPADATE is set only when a row with a higher code takes
                        ' over.
                        If Prd >= intStartRangeInst And Prd <= intEndRangeInst _
                               And blnProvisionApplicable And dtReasonList.Rows(i).Item("Code") > NPACode Then

                            intMarkAsNPA = IIf(IsDBNull(dtReasonList.Rows(i).Item("MarkAcAsNPA")) = True, 0, dtReasonList.Rows(i)("MarkAcAsNPA"))
                            PrevIntIndicator = IIf(IsDBNull(dtReasonList.Rows(i).Item("DrIntIndicator")) = True, 0, dtReasonList.Rows(i)("DrIntIndicator"))

                            NPACode = dtReasonList.Rows(i)("Code")
                            blnNPADATE = True

                            dblNPAProRatedAmt = dblAmtProrate
                            dblNPAProRatedPer = dblIntProrate

                            If dblprin = 0 Then
                                dblNPAProRatedAmt = 0
                            End If

                            Exit For
                        End If

                    End If
                Next
            End If

            ' In calculation-only mode the method changes no tables. It only adds a candidate row
            ' to dtNPAList when the code would change.
            If blnForOnlyCalculation Then ' Only NPA Calculation
                ' A move to a lower code is suppressed when the current code's parameter has
                ' ReverseNotRequired set to 1. For nature 20 this applies only when the new code
                ' is above 1 outside projection. Exit Function returns False and no row is added.
                If intCurrentNPACode > NPACode Then
                    Dim objNPAMovParm As New biNPAParameter
                    If objNPAMovParm.GetRecordByCode(intCurrentNPACode) Then
                        If pNatureOfBank = 20 Then
                            If objNPAMovParm.ReverseNotRequired = 1 And NPACode > 1 And Not blnProjection Then
                                Exit Function
                            End If
                        ElseIf objNPAMovParm.ReverseNotRequired = 1 Then
                            Exit Function
                        End If
                    End If
                End If

                ' For natures 14 and 15, an account with any credit or debit transaction is listed
                ' even when its code is unchanged. When the code does change, OrElse skips the
                ' transaction lookup.
                If NPACode <> intCurrentNPACode OrElse (objNPAcAcc.IsAcCrDrTrn(pAcno) > 0 AndAlso (GetBankNature() = 15 OrElse GetBankNature() = 14)) Then

                    ' The caller must pass a dtNPAList that already has these columns. With the
                    ' default Nothing, NewRow fails and the exception is rethrown through the
                    ' Catch block.
                    Dim dtNewRow As DataRow = dtNPAList.NewRow()

                    dtNewRow("Acno") = pAcno
                    ' The branch code is the numeric value of the account number's first four
                    ' characters. For example, an account number of 1234567890 gives 1234.
                    dtNewRow("BranchCode") = Val(Mid(pAcno, 1, 4))
                    dtNewRow("DateofCal") = pWorkingDate
                    ' The effective date is the existing NPA date when there is one, and otherwise
                    ' the earliest NextPeriod found. In projection mode, natures other than 11
                    ' prefer NextPeriod and fall back to the NPA date or the working date only
                    ' when NextPeriod is unset.
                    If blnProjection Then
                        If GetBankNature() = 11 Then
                            If IsDBNull(dtNPAAccount.Rows(0)("Npadate")) Then
                                dtNewRow("EffDate") = NextPeriod
                            Else
                                dtNewRow("EffDate") = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPADate")) = True, pWorkingDate, dtNPAAccount.Rows(0)("NPADate"))
                            End If
                        Else
                            If NextPeriod = Nothing Then
                                dtNewRow("EffDate") = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPADate")) = True, pWorkingDate, dtNPAAccount.Rows(0)("NPADate"))
                            Else
                                dtNewRow("EffDate") = NextPeriod
                            End If
                        End If

                    Else
                        If IsDBNull(dtNPAAccount.Rows(0)("Npadate")) Then
                            dtNewRow("EffDate") = NextPeriod
                        Else
                            dtNewRow("EffDate") = IIf(IsDBNull(dtNPAAccount.Rows(0)("NPADate")) = True, pWorkingDate, dtNPAAccount.Rows(0)("NPADate"))
                        End If
                    End If

                    dtNewRow("NPACode") = NPACode
                    dtNewRow("NPASubCode") = intCurrentSubCode
                    dtNewRow("NPAReason1") = IIf(blnDocRenewalDate = True, 1, 0)
                    dtNewRow("NPAReason2") = IIf(blnLmtRenewalDate = True, 1, 0)
                    dtNewRow("NPAReason3") = IIf(blnOverDueInstallment = True, 1, 0)
                    dtNewRow("NPAReason4") = IIf(blnOverDueInterest = True, 1, 0)
                    dtNewRow("NPAReason5") = IIf(blnExcessDP = True, 1, 0)
                    dtNewRow("NPAReason7") = IIf(blnStockRenDate = True, 1, 0)
                    dtNewRow("NPAReason10") = IIf(blnDueInterestChgRec = True, 1, 0)
                    dtNewRow("NPAReason11") = IIf(blnCreditTrn = True, 1, 0)
                    dtNewRow("OperatorID") = pOpr
                    ' The base type stored is the one the caller passed, so a caller that passed 0
                    ' gets 0 here rather than the looked-up type.
                    dtNewRow("BaseType") = pBaseType
                    dtNewRow("CurrencyCode") = pCurrencyCode

                    dtNewRow("Name") = dtNPAAccount.Rows(0)("Name")

                    dtNPAList.Rows.Add(dtNewRow)

                End If
                Return True
            End If

            Dim blnCaseNPACodeChange As Boolean = False

            ' A result of 0 means no band matched. It is turned into code 1 and treated as a
            ' change, so the update path below still runs and records the reset.
            If NPACode = 0 Then
                NPACode = 1
                blnCaseNPACodeChange = True
            End If

            Dim objNPRMProv As diNPAProvisionMaster
            Dim dblIntProvAmt As Double
            Dim dblPrinProvAmt As Double
            Dim dblTotProvAmt As Double

            ' Because a zero code always sets blnCaseNPACodeChange, and every scan except the
            ' credit-transaction one sets a listed flag whenever it assigns a code, the Else
            ' branch runs only when the code came from the credit-transaction reason alone.
            If blnDocRenewalDate Or blnLmtRenewalDate Or blnOverDueInstallment Or blnOverDueInterest Or blnExcessDP Or blnStockRenDate Or blnDueInterestChgRec Or blnCaseNPACodeChange Or blnNPADATE Then

                ' On a downgrade that the current code's parameter marks ReverseNotRequired,
                ' nature 20 stops without writing anything outside projection. Other natures keep
                ' the current code, which then goes through the same-code update below.
                If intCurrentNPACode > NPACode Then
                    Dim objNPAMovParm As New biNPAParameter
                    If objNPAMovParm.GetRecordByCode(intCurrentNPACode) Then
                        If pNatureOfBank = 20 Then
                            If objNPAMovParm.ReverseNotRequired = 1 And NPACode > 1 And Not blnProjection Then
                                Exit Function
                            End If
                        ElseIf objNPAMovParm.ReverseNotRequired = 1 Then
                            NPACode = intCurrentNPACode
                        End If
                    End If
                End If

                ' blnMarkAsNPA is set only when the code changes and the account has no NPA count
                ' recorded in the account master.
                If intCurrentNPACode <> NPACode Then
                    objAcNo = New dAccountMaster

                    If objAcNo.GetNPAAccountCount(pAcno) = 0 Then
                        blnMarkAsNPA = True
                    End If

                End If

                ' On a code change, the live path closes the current master record and inserts a
                ' new one. The projection path does the same in the projection table.
                If NPACode <> intCurrentNPACode Then
                    If Not blnProjection Then
                        ' The current record is reloaded before it is flagged as reversed, so the
                        ' update writes its stored values plus the reversed flag.
                        If objNPAMRec.GetCurrentNPAAcDetails(pAcno) Then
                            objNPAMRec.IsReversed = EnumClass.YesNoEnum.Yes
                            objNPAMRec.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If

                        ' A fresh object is used for the insert so that none of the reversed
                        ' record's values carry into the new one.
                        objNPAMRec = New biNPAAcMaster 'Inseting a New Record with a new NPACode
                        With objNPAMRec
                            .Acno = pAcno
                            .BranchCode = Val(Mid(pAcno, 1, 4))
                            .DateofCal = pWorkingDate
                            .EffDate = pWorkingDate
                            .NPACode = NPACode
                            .NPASubCode = intCurrentSubCode
                            .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                            .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                            .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                            .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                            .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)
                            .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                            .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                            .NpaReasion11 = IIf(blnCreditTrn = True, 1, 0)
                            .OperatorID = pOpr
                            ' New records from a code change get Status 2 and IsFromMovement Yes.
                            ' The same-code update further down writes Status 1.
                            .Status = 2
                            .IsReversed = EnumClass.YesNoEnum.No
                            .IsFromMovement = EnumClass.YesNoEnum.Yes
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                        ' Under the special bankshortname value, an upgrade to NPA2 or below
                        ' reverses the interest held in indicator 7 and re-enables access from
                        ' other branches. A move from NPA2 or below to a higher code reverses
                        ' pending interest, disables that access and carries the change to the
                        ' customer's other accounts.
                        If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "SSBL" Then

                            objAcNo = New dAccountMaster
                            If NPACode <= EnumClass.EnumNPACode.NPA2 AndAlso intCurrentNPACode > NPACode Then
                                If dblIntInd7 > 0 Then
                                    GenerateInterestReverseVouchers(pAcno, dblIntInd7, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode, True)
                                    objAcNo.Updateinterestind7(pAcno, dblIntInd7, True)
                                End If
                                objAcNo.UpdateAllowAccessFromOtherBranch(pAcno, True)
                            ElseIf NPACode > EnumClass.EnumNPACode.NPA2 And intCurrentNPACode <= EnumClass.EnumNPACode.NPA2 Then
                                objAcNo = New dAccountMaster
                                If IntInd3PendingSoFar > 0 Then
                                    GenerateInterestReverseVouchers(pAcno, IntInd3PendingSoFar, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode, False)
                                    objAcNo.Updateinterestind7(pAcno, IntInd3PendingSoFar, False)
                                End If
                                objAcNo.UpdateAllowAccessFromOtherBranch(pAcno, False)
                                ' Reads the NPA codes of all accounts that belong to the same
                                ' customer as this account.
                                dtResult = New dAccounts().GetCustACNPACodeListNew(gCustomerID(pAcno))

                                For i As Integer = 0 To dtResult.Rows.Count - 1
                                    ' Not applies to the equality before And is evaluated, so
                                    ' every other account of the customer whose NPA code is NPA2
                                    ' or below is pulled up together with this one.
                                    If Not pAcno = GetDoubleValue(dtResult.Rows(i)("acno")) And GetDoubleValue(dtResult.Rows(i)("NPACode")) <= EnumClass.EnumNPACode.NPA2 Then

                                        MarkCustomerOtherAccount(GetDoubleValue(dtResult.Rows(i)("acno")), pWorkingDate, False, NextPeriod, pOpr, NPACode, intCurrentSubCode, PrevIntIndicator, False, True)

                                        IntInd3PendingSoFar = 0
                                        ' Pending interest is recomputed for each other account
                                        ' with no start date. The shared variable is reset first,
                                        ' so one account's total does not add to the next.
                                        objInterestMaster.GetTotInterestPendingSince(GetDoubleValue(dtResult.Rows(i)("acno")), Nothing, IntInd3PendingSoFar)

                                        If IntInd3PendingSoFar > 0 Then
                                            GenerateInterestReverseVouchers(GetDoubleValue(dtResult.Rows(i)("acno")), IntInd3PendingSoFar, pWorkingDate, pOpr, pEntryNode, "", CStr(dtResult.Rows(i)("currencycode")), False)
                                            objAcNo.Updateinterestind7(GetDoubleValue(dtResult.Rows(i)("acno")), IntInd3PendingSoFar, False)
                                        End If

                                        objAcNo.UpdateAllowAccessFromOtherBranch(GetDoubleValue(dtResult.Rows(i)("acno")), False)

                                    End If

                                Next
                            End If

                        ElseIf GetBankNature() = 20 Then

                            ' For bank nature 20, every account returned for the customer is
                            ' passed to MarkCustomerOtherAccount with the new code and NextPeriod.
                            dtResult = New dAccounts().GetListByCustomerID(gCustomerID(pAcno), 0)

                            For i As Integer = 0 To dtResult.Rows.Count - 1
                                MarkCustomerOtherAccount(GetDoubleValue(dtResult.Rows(i)("acno")), pWorkingDate, False, NextPeriod, pOpr, NPACode, intCurrentSubCode, PrevIntIndicator, True, False)
                            Next
                        End If

                    Else
                        ' Projection code change: the current projection row is flagged as
                        ' reversed. A new row is added to the same table and both are saved in one
                        ' call.
                        Dim objNPAProMstr As New diNPAAcMaster
                        dtNPAAcMast = objNPAProMstr.GetCurrentNPAAcDetailsForProjection(pAcno)
                        If dtNPAAcMast.Rows.Count > 0 Then
                            dtNPAAcMast.Rows(0)("IsReversed") = EnumClass.YesNoEnum.Yes
                        End If
                        Dim dtrow As DataRow

                        ' If no projection row exists, the table still receives the new row, and
                        ' nothing is flagged as reversed.
                        dtrow = dtNPAAcMast.NewRow
                        dtNPAAcMast.Rows.Add(dtrow)

                        dtrow("Acno") = pAcno
                        dtrow("BranchCode") = Val(Mid(pAcno, 1, 4))
                        dtrow("DateofCal") = pWorkingDate
                        ' On a projection change the effective and projected dates are the
                        ' caller's end date, not the working date.
                        dtrow("EffDate") = pUptoEndDate
                        dtrow("NPACode") = NPACode
                        dtrow("NPASubCode") = intCurrentSubCode

                        dtrow("NpaReasion1") = IIf(blnDocRenewalDate = True, 1, 0)
                        dtrow("NpaReasion2") = IIf(blnLmtRenewalDate = True, 1, 0)
                        dtrow("NpaReasion3") = IIf(blnOverDueInstallment = True, 1, 0)
                        dtrow("NpaReasion4") = IIf(blnOverDueInterest = True, 1, 0)
                        dtrow("NpaReasion5") = IIf(blnExcessDP = True, 1, 0)
                        dtrow("NpaReasion7") = IIf(blnStockRenDate = True, 1, 0)
                        dtrow("NpaReasion10") = IIf(blnDueInterestChgRec = True, 1, 0)
                        dtrow("DocRenewalPrd") = intDocRenewalPrd
                        dtrow("LmtRenewalPrd") = intLmtRenewalPrd
                        dtrow("OverDueInstallmentPrd") = intOverDueInstallmentPrd
                        dtrow("OverDueInterestPrd") = intOverDueInterestPrd
                        dtrow("ExcessDPPrd") = intExcessDPPrd
                        dtrow("StockRenPrd") = intStockRenPrd
                        dtrow("DueInterestChgRecPrd") = intDueInterestChgRecPrd
                        ' The overdue installment count is the overdue-installment period divided
                        ' by 30 and rounded up. For example, a period of 65 gives 3. It is 0 when
                        ' no overdue-installment band matched.
                        intNoofOverdueInstalment = IIf(intOverDueInstallmentPrd > 0, Math.Ceiling(intOverDueInstallmentPrd / 30), 0)
                        dtrow("NoofOverDueInstalment") = intNoofOverdueInstalment
                        dtrow("Projecteddate") = pUptoEndDate
                        dtrow("SanctionLimit") = dtNPAAccount.Rows(0)("LimitAmount")
                        Dim objLmtAcc As New dLimitAccount
                        Dim dblDP As Decimal
                        ' Drawing power is taken as at the projection end date. It becomes the
                        ' base for the overdue amount on non-loan accounts.
                        dblDP = objLmtAcc.getAcTotalLimit(pAcno, pUptoEndDate, False)
                        dtrow("DrawingPower") = dblDP
                        ' Both cells are set to 0 before the interest call, so they hold a number
                        ' even if that call writes nothing back into them.
                        dtrow("OverdueInterest") = 0
                        dtrow("OverduePenal") = 0
                        If objAcc Is Nothing Then objAcc = New bAccounts
                        objAcc.ApplyDebitInterestTillDate(pAcno, intBaseType, ProjectionDate.AddDays(1), dtrow("OverdueInterest"), dtrow("OverduePenal"), 0, 0, False, 0, 0, 0, False, False)

                        ' For base type 5, the overdue amount is the installment count times the
                        ' installment amount. For other types, it is the excess of the absolute
                        ' clear balance over drawing power. For example, a balance of -120000 with
                        ' drawing power 100000 gives 20000. With no excess the cell is left unset.
                        If intBaseType = 5 Then
                            dtrow("OverdueAmt") = intNoofOverdueInstalment * IIf(IsDBNull(dtNPAAccount.Rows(0)("InstalmentAmount")) = True, 0, dtNPAAccount.Rows(0)("InstalmentAmount"))
                        Else
                            If Math.Abs(dtNPAAccount.Rows(0)("clearbalance")) > dblDP Then
                                dtrow("OverdueAmt") = Math.Abs(dtNPAAccount.Rows(0)("clearbalance")) - dblDP
                            End If
                        End If
                        objLmtAcc = Nothing

                        dtrow("Operator") = pOpr
                        dtrow("Status") = 2
                        dtrow("IsReversed") = EnumClass.YesNoEnum.No

                        objNPAProMstr.InsertUpdateRecordForProjection(dtNPAAcMast)

                    End If

                Else 'change on same NPA Code

                    ' With the code unchanged, the live path updates the existing master record in
                    ' place. The reason flags are rewritten and Status is set to 1.
                    If Not blnProjection Then

                        If objNPAMRec.GetCurrentNPAAcDetails(pAcno) Then

                            With objNPAMRec

                                .NPACode = NPACode
                                .NPASubCode = intCurrentSubCode
                                .NpaReasion1 = IIf(blnDocRenewalDate = True, 1, 0)
                                .NpaReasion2 = IIf(blnLmtRenewalDate = True, 1, 0)
                                .NpaReasion3 = IIf(blnOverDueInstallment = True, 1, 0)
                                .NpaReasion4 = IIf(blnOverDueInterest = True, 1, 0)
                                .NpaReasion5 = IIf(blnExcessDP = True, 1, 0)

                                .NpaReasion7 = IIf(blnStockRenDate = True, 1, 0)
                                .NpaReasion10 = IIf(blnDueInterestChgRec = True, 1, 0)
                                .NpaReasion11 = IIf(blnCreditTrn = True, 1, 0)
                                .OperatorID = pOpr
                                .Status = 1
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End With
                        End If

                    Else
                        Dim objNPAProMstr As New diNPAAcMaster

                        ' The projection same-code update rewrites the first projection row, with
                        ' the effective date set to the working date and the overdue amount set to
                        ' 0. With no row, nothing is saved.
                        dtNPAAcMast = objNPAProMstr.GetCurrentNPAAcDetailsForProjection(pAcno)
                        If dtNPAAcMast.Rows.Count > 0 Then
                            Dim dtrow As DataRow
                            dtrow = dtNPAAcMast.Rows(0)
                            dtrow("NPACode") = NPACode
                            dtrow("NPASubCode") = intCurrentSubCode

                            dtrow("NpaReasion1") = IIf(blnDocRenewalDate = True, 1, 0)
                            dtrow("NpaReasion2") = IIf(blnLmtRenewalDate = True, 1, 0)
                            dtrow("NpaReasion3") = IIf(blnOverDueInstallment = True, 1, 0)
                            dtrow("NpaReasion4") = IIf(blnOverDueInterest = True, 1, 0)
                            dtrow("NpaReasion5") = IIf(blnExcessDP = True, 1, 0)
                            dtrow("NpaReasion7") = IIf(blnStockRenDate = True, 1, 0)
                            dtrow("NpaReasion10") = IIf(blnDueInterestChgRec = True, 1, 0)
                            dtrow("EffDate") = pWorkingDate
                            dtrow("DocRenewalPrd") = intDocRenewalPrd
                            dtrow("LmtRenewalPrd") = intLmtRenewalPrd
                            dtrow("OverDueInstallmentPrd") = intOverDueInstallmentPrd
                            dtrow("OverDueInterestPrd") = intOverDueInterestPrd
                            dtrow("ExcessDPPrd") = intExcessDPPrd
                            dtrow("StockRenPrd") = intStockRenPrd
                            dtrow("DueInterestChgRecPrd") = intDueInterestChgRecPrd
                            dtrow("Projecteddate") = pUptoEndDate
                            dtrow("OverdueAmt") = 0
                            dtrow("Operator") = pOpr
                            dtrow("Status") = 1
                            dtrow("OverdueInterest") = 0
                            dtrow("OverduePenal") = 0
                            If objAcc Is Nothing Then objAcc = New bAccounts
                            objAcc.ApplyDebitInterestTillDate(pAcno, intBaseType, ProjectionDate.AddDays(1), dtrow("OverdueInterest"), dtrow("OverduePenal"), 0, 0, False, 0, 0, 0, False, False)

                            objNPAProMstr.InsertUpdateRecordForProjection(dtNPAAcMast)
                        End If

                    End If

                End If

                ' Provisions, account marks and vouchers are produced only outside projection. A
                ' projection run only marks the account as projected with the new code.
                If Not blnProjection Then

                    Dim objNPAProv As New biNPAProvisionMaster

                    Dim dblUnSecuredAmount As Double
                    Dim dblSecuredAmount As Double
                    Dim dblNetAmount As Double
                    Dim dblProvRate3 As Double

                    dblIntProvAmt = 0
                    dblPrinProvAmt = 0

                    ' Provisions are rebuilt when the code changes, and for natures 14 and 15 also
                    ' when the account has any transactions. The old code's provision amounts are
                    ' read first so they can be reversed.
                    If intCurrentNPACode <> NPACode OrElse (objNPAcAcc.IsAcCrDrTrn(pAcno) > 0 AndAlso (GetBankNature() = 15 OrElse GetBankNature() = 14)) Then

                        objNPRMProv = New diNPAProvisionMaster
                        objAcNo = New dAccountMaster

                        ' Fills the interest, principal and total provision amounts held under the
                        ' current code as at the working date. Those amounts drive the reversal
                        ' vouchers that follow.
                        objNPRMProv.GetReverseInt_PrinProvAmt(pAcno, intCurrentNPACode, pWorkingDate, dblIntProvAmt, dblPrinProvAmt, "", dblTotProvAmt)

                        ' Under one particular bankshortname value, reversal vouchers are raised
                        ' for the old amounts before the provision records are marked reversed.
                        If (dblIntProvAmt > 0 Or dblPrinProvAmt > 0) AndAlso (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "MHC" Then
                            GenerateProvVouchers(True, dblIntProvAmt, dblPrinProvAmt, pAcno, pBranchCode, pWorkingDate, NPACode, pOpr, pEntryNode, "", "", pCurrencyCode)
                        End If

                        If (dblIntProvAmt > 0 Or dblPrinProvAmt > 0) And (GetBankNature() = 15 OrElse GetBankNature() = 14) Then

                            Dim dblAccNo As Double

                            ' For natures 14 and 15, the reversal is posted against the account
                            ' returned by GetNPAAccount for the old code. Nothing is posted when
                            ' that account number is 0 or less.
                            dblAccNo = GetNPAAccount(pAcno, pBranchCode, pWorkingDate, intCurrentNPACode, pOpr, pEntryNode, "", "", pCurrencyCode)

                            If dblAccNo > 0 Then
                                GenerateProvVouchersFORAB(True, dblNPAProRatedAmt, Math.Abs(dblPrinProvAmt), Math.Abs(dblTotProvAmt), pAcno, pBranchCode, pWorkingDate, intCurrentNPACode, pOpr, pEntryNode, "", "", pCurrencyCode, dblAccNo)
                            End If
                        End If

                        ' The amounts are cleared after the vouchers so that the final status
                        ' update and the new provisions start from zero.
                        dblIntProvAmt = 0
                        dblPrinProvAmt = 0

                        objNPRMProv.UpdateStatusWhenReversed(pAcno, intCurrentNPACode, pBranchCode, pWorkingDate)

                        ' When NPA interest from an earlier period is held under indicator 3,
                        ' vouchers are raised for it, the account is re-marked, and its interest
                        ' entries are moved from type 3 to type 1.
                        If dblNPAIntPrePeriod > 0 And IntInd3 = 3 Then
                            GenerateIndInd3Vouchers(pAcno, intBaseType, dblNPAIntPrePeriod, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)

                            objAcNo.MarkAccountNPA(pAcno, NPACode, pWorkingDate, 0, 0, intCurrentSubCode)

                            objInterestMaster.UpdateInterestType3To1(pAcno, pWorkingDate)

                        End If

                        ' Vouchers for indicator 7 interest are raised only for natures other than
                        ' 11, 14 and 15, when the bankshortname setting is not one excluded value,
                        ' and when the debit indicator is 2 with a positive amount.
                        If GetBankNature() <> 11 AndAlso GetBankNature() <> 15 AndAlso GetBankNature() <> 14 AndAlso (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() <> "RCBL" AndAlso (IntInd3 = 2 And dblIntInd7 > 0) Then
                            GenerateIntInd7Vouchers(pAcno, intBaseType, dblIntInd7, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                        End If

                        ' The interest provision is the pending interest times the interest rate
                        ' over 100. For example, 10000 pending at 15 gives 1500.00. It is written
                        ' only when the matched row says to mark the account as NPA.
                        If IntInd3PendingSoFar * dblNPAProRatedPer / 100 > 0 And intMarkAsNPA = EnumClass.YesNoEnum.Yes Then
                            With objNPAProv
                                .Acno = pAcno
                                .DateofCalculation = pWorkingDate
                                .NPACode = NPACode
                                .NPASubCode = intCurrentSubCode
                                .BaseAmount = IntInd3PendingSoFar
                                .ProvisionRate = dblNPAProRatedPer
                                ' Format rounds to two decimals as a string, which is then stored
                                ' as the provision amount. The same rounded value is kept for the
                                ' later vouchers.
                                .Provision = Format(IntInd3PendingSoFar * dblNPAProRatedPer / 100, "0.00")
                                .NpaNature = EnumClass.EnumProvisionType.ProvisionOnInterest
                                .NetAmount = .Provision
                                .OperatorID = pOpr
                                .Status = 2
                                .IsReversed = EnumClass.YesNoEnum.No
                                .ToGenerateVoucher = EnumClass.YesNoEnum.Yes

                                dblProvOnDI = .Provision

                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End With
                        End If

                        ' The PrinProvOn value of the last parameter row read decides between
                        ' splitting principal into secured and unsecured parts and applying one
                        ' rate to the whole balance.
                        If intInstallmentPrincipalProvision = EnumClass.YesNoEnum.Yes Then

                            dblNetAmount = objNPAcAcc.GetTotalSecurityAmount(pAcno, pWorkingDate)
                            ' An unsecured part exists only for a debit balance larger than the
                            ' total security. Except under one bankshortname value, pending
                            ' interest is also deducted, and a negative result is clamped to 0.
                            If (Math.Abs(dblClearBal) > Math.Abs(dblNetAmount)) And dblClearBal < 0 Then
                                If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "MHC" Then
                                    dblUnSecuredAmount = Math.Abs(dblClearBal) - Math.Abs(dblNetAmount)
                                Else
                                    dblUnSecuredAmount = Math.Abs(dblClearBal) - Math.Abs(dblNetAmount) - IntInd3PendingSoFar
                                End If

                                If dblUnSecuredAmount < 0 Then
                                    dblUnSecuredAmount = 0
                                End If
                            End If

                            ' For example, a balance of -500000, security of 300000 and pending
                            ' interest of 20000 give an unsecured part of 180000 and a secured
                            ' part of 300000. When no unsecured part was computed, the secured
                            ' part is the balance minus pending interest.
                            dblSecuredAmount = Math.Abs(dblClearBal) - dblUnSecuredAmount - IntInd3PendingSoFar

                            'Rate2-- Secured Principal

                            If (dblSecuredAmount * dblNPAProRatedAmt / 100) > 0 Then

                                With objNPAProv
                                    .Acno = pAcno
                                    .DateofCalculation = pWorkingDate
                                    .NPACode = NPACode
                                    .NPASubCode = intCurrentSubCode
                                    .BaseAmount = dblSecuredAmount
                                    .ProvisionRate = dblNPAProRatedAmt
                                    .Provision = Format(dblSecuredAmount * dblNPAProRatedAmt / 100, "0.00")
                                    .NpaNature = EnumClass.EnumProvisionType.ProvisionOnSecured
                                    .NetAmount = .Provision
                                    .OperatorID = pOpr
                                    .Status = 1
                                    .IsReversed = EnumClass.YesNoEnum.No
                                    .ToGenerateVoucher = EnumClass.YesNoEnum.Yes

                                    dblProvOnSecuredPrin = .Provision

                                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End With
                            End If

                            'Rate3-- UnSecured Principal

                            For i As Integer = 0 To dtReasonList.Rows.Count - 1
                                ' The unsecured rate is taken from the parameter row whose code
                                ' equals the final NPACode, and only when that row requires
                                ' principal provision. Otherwise the rate stays 0 and no unsecured
                                ' record is written.
                                If GetIntegerValue(dtReasonList.Rows(i)("Code")) = NPACode Then
                                    If GetIntegerValue(dtReasonList.Rows(i)("PrinProvReqd")) <> 0 Then dblProvRate3 = IIf(IsDBNull(dtReasonList.Rows(i)("UnSecAmtProvRate")) = True, 0, dtReasonList.Rows(i)("UnSecAmtProvRate"))
                                    Exit For
                                End If
                            Next

                            If (dblUnSecuredAmount * dblProvRate3 / 100) > 0 Then

                                With objNPAProv
                                    .Acno = pAcno
                                    .DateofCalculation = pWorkingDate
                                    .NPACode = NPACode
                                    .NPASubCode = intCurrentSubCode
                                    .BaseAmount = dblUnSecuredAmount
                                    .ProvisionRate = dblProvRate3
                                    .Provision = Format(dblUnSecuredAmount * dblProvRate3 / 100, "0.00")
                                    .NpaNature = EnumClass.EnumProvisionType.ProvisionOnUnsecured
                                    .NetAmount = .Provision
                                    .OperatorID = pOpr
                                    .Status = 1
                                    .IsReversed = EnumClass.YesNoEnum.No
                                    .ToGenerateVoucher = EnumClass.YesNoEnum.Yes

                                    ' The unsecured provision is added to the secured one, so the
                                    ' voucher step below posts the principal total as a single
                                    ' amount.
                                    dblProvOnSecuredPrin += .Provision

                                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End With

                            End If

                        Else
                            ' Without a secured/unsecured split, the rate is applied to the whole
                            ' absolute balance for natures 14 and 15. Other natures deduct pending
                            ' interest first. For example, 500000 less 20000 at rate 10 gives
                            ' 48000.
                            If GetBankNature() = 15 OrElse GetBankNature() = 14 Then
                                dblProvOnSecuredPrin = Math.Abs(dblClearBal) * dblNPAProRatedAmt / 100
                            Else
                                dblProvOnSecuredPrin = (Math.Abs(dblClearBal) - IntInd3PendingSoFar) * dblNPAProRatedAmt / 100
                            End If
                            ' This single provision is written when the matched row marks the
                            ' account as NPA, and always for natures 14 and 15 when the amount is
                            ' positive.
                            If (dblProvOnSecuredPrin > 0) And (intMarkAsNPA = EnumClass.YesNoEnum.Yes Or (GetBankNature() = 15 OrElse GetBankNature() = 14)) Then
                                With objNPAProv
                                    .Acno = pAcno
                                    .DateofCalculation = pWorkingDate
                                    .NPACode = NPACode
                                    .NPASubCode = intCurrentSubCode
                                    ' The signed clear balance is stored as the base here, unlike
                                    ' the split path, which stores a positive secured amount.
                                    .BaseAmount = dblClearBal
                                    .ProvisionRate = dblNPAProRatedAmt
                                    .Provision = (dblProvOnSecuredPrin)
                                    .NpaNature = EnumClass.EnumProvisionType.ProvisionOnSecured
                                    .NetAmount = .Provision
                                    .OperatorID = pOpr
                                    .Status = 2
                                    .IsReversed = EnumClass.YesNoEnum.No
                                    .ToGenerateVoucher = EnumClass.YesNoEnum.Yes

                                    dblProvOnSecuredPrin = .Provision

                                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End With
                            End If
                        End If

                    End If

                    ' Marking the account as NPA sets the debit interest indicator to 3. Otherwise
                    ' the matched row's DrIntIndicator is passed on unchanged.
                    If intMarkAsNPA = EnumClass.YesNoEnum.Yes Then
                        PrevIntIndicator = 3
                    End If

                    objAcNo = New dAccountMaster
                    objAcNo.MarkAccountNPA(pAcno, NPACode, pWorkingDate, 0, PrevIntIndicator, intCurrentSubCode)
                    objAcNo = Nothing

                    ' VB gives And higher precedence than Or, so this posts when an interest
                    ' provision exists, or when a principal provision exists and the code changed.
                    ' It also requires one particular bankshortname value.
                    If (dblProvOnDI > 0 Or dblProvOnSecuredPrin > 0 And Not intCurrentNPACode = NPACode) AndAlso (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "MHC" Then

                        GenerateProvVouchers(False, dblProvOnDI, dblProvOnSecuredPrin, pAcno, pBranchCode, pWorkingDate, NPACode, pOpr, pEntryNode, "", "", pCurrencyCode)

                    End If
                    ' For natures 14 and 15, new provision vouchers are posted against the NPA
                    ' account for the new code when the code changed or the account has
                    ' transactions.
                    If (dblProvOnDI > 0 Or dblProvOnSecuredPrin > 0) And (Not intCurrentNPACode = NPACode Or objNPAcAcc.IsAcCrDrTrn(pAcno) > 0) And (GetBankNature() = 15 OrElse GetBankNature() = 14) Then
                        Dim dblAccNo As Double
                        dblAccNo = GetNPAAccount(pAcno, pBranchCode, pWorkingDate, NPACode, pOpr, pEntryNode, "", "", pCurrencyCode)
                        If dblAccNo > 0 Then
                            GenerateProvVouchersFORAB(False, dblNPAProRatedAmt, Math.Abs(dblProvOnSecuredPrin), Math.Abs(dblClearBal), pAcno, pBranchCode, pWorkingDate, NPACode, pOpr, pEntryNode, "", "", pCurrencyCode, dblAccNo)
                        End If
                    End If

                    ' Interest reversal for indicator 7 runs only for natures 14 and 15, and only
                    ' when the parameter for the new code asks for receivable interest reversal in
                    ' this zone.
                    If objNPAparm.IsReceivableIntReversReq(NPACode, pBusZoneCode) And (GetBankNature() = 15 OrElse GetBankNature() = 14) Then
                        ReversInt7Voucher(pAcno, pBranchCode, pWorkingDate, NPACode, pOpr, pEntryNode, "", "", pCurrencyCode)
                    End If

                Else
                    objAcNo = New dAccountMaster
                    objAcNo.MarkAccountNPAProjected(pAcno, NPACode)
                    objAcNo = Nothing
                End If

            Else
                ' This branch handles the case where no listed reason flag is set. It closes the
                ' master record with a normal date, reverses the old provisions and unmarks the
                ' account.
                If Not blnProjection Then
                    With objNPAMRec
                        If .GetCurrentNPAAcDetails(pAcno) Then
                            .IsReversed = EnumClass.YesNoEnum.Yes
                            .NormalDate = pWorkingDate
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    End With

                    dblIntProvAmt = 0
                    dblPrinProvAmt = 0

                    objNPRMProv = New diNPAProvisionMaster

                    ' Called only to obtain the amounts for the old code. Both amounts are cleared
                    ' right after the status update, so they do not affect anything below.
                    objNPRMProv.GetReverseInt_PrinProvAmt(pAcno, intCurrentNPACode, pWorkingDate, dblIntProvAmt, dblPrinProvAmt, "", 0)

                    objNPRMProv.UpdateStatusWhenReversed(pAcno, intCurrentNPACode, pBranchCode, pWorkingDate)

                    dblIntProvAmt = 0
                    dblPrinProvAmt = 0

                    If objAcNo Is Nothing Then

                        objAcNo = New dAccountMaster
                    End If
                    ' objAcNo is created only if an earlier step has not already set it.
                    objAcNo.UnMarkAccountNPA(pAcno, True, True, pWorkingDate)

                    ' The same conditions as in the code-change path decide whether indicator 7
                    ' interest vouchers are raised when the account returns to normal.
                    If GetBankNature() <> 15 _
                    AndAlso GetBankNature() <> 14 _
                    AndAlso (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() <> "RCBL" _
                    AndAlso (dblIntInd7 > 0 And IntInd3 = 2) Then
                        GenerateIntInd7Vouchers(pAcno, intBaseType, dblIntInd7, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                    End If

                    If dblNPAIntPrePeriod > 0 And IntInd3 = 3 Then
                        GenerateIndInd3Vouchers(pAcno, intBaseType, dblNPAIntPrePeriod, pBranchCode, pWorkingDate, pOpr, pEntryNode, "", pCurrencyCode)
                    End If

                    dblIntInd7 = 0
                Else
                    Dim objNPAProMstr As New diNPAAcMaster

                    ' In projection, returning to normal only flags the current projection row as
                    ' reversed with a normal date and unmarks the projected account. No provision
                    ' work is done.
                    dtNPAAcMast = objNPAProMstr.GetCurrentNPAAcDetailsForProjection(pAcno)
                    If dtNPAAcMast.Rows.Count > 0 Then
                        Dim dtrow As DataRow
                        dtrow = dtNPAAcMast.Rows(0)
                        dtrow("IsReversed") = EnumClass.YesNoEnum.Yes
                        dtrow("NormalDate") = pWorkingDate

                        objNPAProMstr.InsertUpdateRecordForProjection(dtNPAAcMast)

                    End If

                    If objAcNo Is Nothing Then

                        objAcNo = New dAccountMaster
                    End If
                    objAcNo.UnMarkAccountNPAProjected(pAcno, pWorkingDate)
                End If

            End If

            ' Every completed path ends here with True, whether the account was reclassified,
            ' updated in place or returned to normal.
            Return True
        Catch ex As Exception
            ' Any failure, including database errors from the data classes, is wrapped with the
            ' method and module names and rethrown instead of being returned as False.
            Throw LANVOVEXError(ex, "NPAIdentificationForNPA", g_modName)
        End Try

    End Function

#End Region

End Class
