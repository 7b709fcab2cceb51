' Classifies one loan, advance or overdraft account against the NPA parameter rows set up for its
' sub code, then reports, projects or posts the result. The single function reads the account's
' detail row and the parameter table. It then runs up to nine reason checks in a fixed order; most
' turn an elapsed day count into a month count and compare it with each row's start and end range.
' Across the checks it keeps the highest matching row Code, that row's provision rates and an NPA
' effective date. The result goes to a caller-supplied list in calculation mode, to projection
' tables when projecting, and otherwise to the NPA master, provision records, account marking and
' vouchers.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bNpaCal
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True when the account is added to dtNpaList or classified. It returns False after
    ''' setting pOutError to text ending in "|" when the base type is wrong, the account detail is
    ''' missing, the NPA sub code is missing or there are no parameter rows. It also returns False,
    ''' leaving pOutError unchanged, when the sub code has no indicator record or no reason matches
    ''' outside calculation mode. A pBaseType of 0 means the base type is looked up. The default
    ''' pUptoEndDate, the Date minimum, means ages are measured to pWorkingDate.
    ''' </summary>
    Public Function NPAIdentificationForNonNPAWithAcType(ByVal pAcno As Double, ByVal pBaseType As Integer, ByVal pWorkingDate As Date, ByVal pBranchCode As Long, ByVal pOpr As Long, ByVal pEntryNode As Long, ByVal pGenProvisionVch As Boolean, ByVal pFromDayEnd As Boolean, ByRef pOutError As String, Optional ByVal blnForOnlyCalculation As Boolean = False, Optional ByRef dtNpaList As System.Data.DataTable = Nothing, Optional ByVal strCurrencyCode As String = "", Optional ByVal blnProjection As Boolean = False, Optional ByVal blnUpdateActualNPADate As Boolean = False, Optional ByVal pUptoEndDate As DateTime = #12:00:00 AM#) As Boolean
        Dim blnNPA As Boolean
        Dim blnIsTermLoanAcc As Boolean = False
        Dim blnCanbeNPA, blnCanbeAccnt As Boolean
        ' intNPACode keeps the account's NPA code as stored before this run. The SSBL branch near
        ' the end compares it with the newly chosen code to detect a move from 2 or below to above
        ' 2.
        Dim intBankNature, intNPACode As Byte
        Dim dblDP As Decimal
        Dim drNew As DataRow
        Dim drNpaList As DataRow
        Dim dtListCustAccounts As DataTable
        Dim dtNPAAcMaster As DataTable
        Dim dtAccountNpa As DataTable
        Dim dtNpaParameter As DataTable
        Dim intSubCode, intBaseType As Integer
        Dim i As Integer

        Dim dblClearBalance As Double
        Dim dblInterestAmount As Double
        Dim dblProrata As Double
        Dim dblIntProRate As Double
        Dim dblUnSecAmtProvRateTmp As Double
        Dim dblPrinProvRate As Double
        Dim dblIntProvRate As Double
        Dim dblUnSecAmtProvRate As Double
        Dim dblProvisionForNatureOne As Double  'Provision Amt for Nature One
        ' Ends as the principal provision, plus the unsecured provision when the security split
        ' applies. Together with dblProvisionForNatureOne it decides whether provision vouchers
        ' are raised.
        Dim dblProvision As Double
        Dim dblTotalSecurity As Double
        Dim dblBaseAmount As Double
        Dim dblUnSecAmtProv As Double
        Dim dblNpaAcno As Double

        ' Due and paid instalment counts from the account row. Their difference is the starting
        ' overdue instalment count. The paid count also picks which instalment's date starts the
        ' overdue age.
        Dim lngDueInstalment, lngPaidInstalment As Long
        Dim lngStartRange, lngEndRange As Long
        Dim lngStartRangeInterest, lngEndRangeInterest As Long
        Dim lngStartRangeReceivable, lngEndRangeReceivable As Long
        Dim lngStartRangeInstallment As Long
        ' Start-range values from the first parameter row. Every reason uses them as the fallback
        ' offset for the NPA date when a matched row does not ask for its own start range, and
        ' lngStInstal also decides whether an NPA date set by an earlier reason is kept.
        Dim lngStInstal, lngStIntInstal, lngStRecInstal As Long
        ' End range of the first parameter row. Only the reason 9 loop captures it, and uses it to
        ' rebase the ranges of later rows.
        Dim lngFirstEndRange As Long

        ' Shared scratch value for every reason. It holds a day count first; for accounts that are
        ' not term loans it then becomes a month count before it is compared with a row's start
        ' and end range. It is reset to 0 for each row, so a reason that does not apply to the
        ' base type compares 0.
        Dim intNPADiffDays As Integer
        Dim intStdAssets As Integer
        Dim intInstallmentsForProjection As Integer
        Dim intDelayPrd As Integer
        Dim intPrinProvReqd As Integer
        Dim shtPrinProvOn As Short
        Dim intInstFrequencyLoan As Integer
        Dim intMarkAcAsNPA As Integer
        Dim intDrIntApp As Integer
        ' Code of the strongest parameter row chosen so far across all reasons. Later reasons
        ' switch rows only when a row's Code is larger, so the final value is the highest matched
        ' Code, or 0 when nothing matched.
        Dim intAcCode As Integer = 0
        Dim intAcSubCode As Integer = 0

        ' Starts at the Date minimum, which the code treats as not yet set. Each reason that
        ' matches may move it. It becomes EffDate and the marking date when the actual NPA date is
        ' requested.
        Dim datNPADate As Date
        Dim datMaturityDate As Date
        Dim datFirstInstDate As Date
        Dim dtPrincipleStartDate As Date
        Dim datReceivableDate As Date
        Dim datDocRenewDate As Date
        Dim datDueDate As Date
        Dim datLastCreditTransactionDate As Date
        Dim dtOpeningDate As Date
        Dim dtTODdate As Date
        Dim datWorkingDate As Date

        Dim objInterestCal As bAccounts
        Dim objAccount As dAccountMaster
        Dim objdtot As dDailytransactions
        Dim objNPAAcMasterProj As diNPAAcMaster
        Dim objLimit As dLimitAccount
        Dim objINpa As diNPAParameter
        Dim objDInt As dInterestMaster
        Dim objNPAAcMaster As biNPAAcMaster
        Dim objDNpa As dNpaCal
        Dim objNPAParameter As biNPAParameter
        Dim objNPAINTIndicator As biNPAINTIndicator
        Dim objNPAProvisionMaster As biNPAProvisionMaster
        Dim objDa As biNPAReason

        Try
            'The value of NaturalCode is 11 for Hire Lease
            'The value of Natural Code is 20 for BANK
            intBankNature = GetBankNature()
            ' A pBaseType of 0 asks for the base type stored against the account. Any other value
            ' is used as given.
            If pBaseType = 0 Then
                intBaseType = gBaseType(pAcno)
            Else
                intBaseType = pBaseType
            End If
            ' Term-loan accounts keep their ages in days, while all others are converted to months
            ' further down. Bank natures 11, 15 and 19 treat every account as a term loan. Nature
            ' 20 does so only for base type 4. Every other nature leaves the flag False.
            Select Case intBankNature
                Case 11, 15, 19
                    blnIsTermLoanAcc = True
                Case 20
                    If intBaseType = 4 Then
                        blnIsTermLoanAcc = True
                    End If
            End Select

            'if intBaseType is something else rather than Loan or OverDraft then
            If intBaseType <> 4 And intBaseType <> 5 And intBaseType <> 3 Then
                ' Only base types 3, 4 and 5 go on to classification. The message ends with "|",
                ' like every pOutError value set in this function.
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1075") & "|" 'The account generated to be for LOAN ONLY !!! |
                NPAIdentificationForNonNPAWithAcType = False
                Exit Function
            End If

            ' The account's sub code selects both the account detail query and the NPA parameter
            ' rows, so every later lookup is keyed on it.
            intSubCode = gAccountType(pAcno)

            objDNpa = New dNpaCal
            ' Projection for bank nature 11 reads account details through the projection query;
            ' all other cases use the normal one. The account number is passed as both ends of the
            ' range, and only row 0 of the result is read afterwards.
            If blnProjection And intBankNature = 11 Then
                dtAccountNpa = objDNpa.GetAccountDetailProjection(intSubCode, pAcno, pAcno)
            Else
                dtAccountNpa = objDNpa.GetAccountDetail(intSubCode, pAcno, pAcno)
            End If

            If dtAccountNpa.Rows.Count = 0 Then 'No information for particular Sub code
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1077") & "|"
                NPAIdentificationForNonNPAWithAcType = False
                Exit Function
            End If

            objNPAINTIndicator = New biNPAINTIndicator
            ' The indicator record for the sub code supplies the ReasonN switches checked before
            ' each reason block. When no record exists, the function leaves with its default False
            ' and pOutError unchanged.
            blnNPA = objNPAINTIndicator.GetRecord(intSubCode, Nothing)
            If blnNPA = False Then
                Exit Function
            End If

            objINpa = New diNPAParameter
            ' For bank nature 11, the parameter rows are narrowed to the account's own NPA sub
            ' code. That sub code must be non-zero and is written to every output as NPASubCode.
            ' Other natures keep intAcSubCode at 0 and read all rows for the sub code.
            If GetBankNature() = 11 Then
                intAcSubCode = dtAccountNpa.Rows(0).Item("NpaSubCode")
                If intAcSubCode = 0 Then
                    pOutError = "NPA Sub code not found|"
                    NPAIdentificationForNonNPAWithAcType = False
                    Exit Function
                End If
                dtNpaParameter = objINpa.GetListSubCodeWise(intSubCode, intAcSubCode)
            Else
                dtNpaParameter = objINpa.GetList(intSubCode)
            End If
            If dtNpaParameter.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1076") & "|" 'The start range or end range not specified |
                NPAIdentificationForNonNPAWithAcType = False
                Exit Function
            End If

            ' Both branches read the same three start values from row 0. So the first parameter
            ' row supplies the fallback NPA-date offsets whether one row exists or several. A null
            ' start value becomes 0.
            If dtNpaParameter.Rows.Count > 1 Then
                lngStInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeInstallment"))
                lngStIntInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeInterest")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeInterest"))
                lngStRecInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeReceivable")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeReceivable"))
            Else
                lngStInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeInstallment"))
                lngStIntInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeInterest")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeInterest"))
                lngStRecInstal = IIf(IsDBNull(dtNpaParameter.Rows(0).Item("startRangeReceivable")) = True, 0, dtNpaParameter.Rows(0).Item("startRangeReceivable"))
            End If

            ' The stored NPA code is kept only for the SSBL transition check after the master
            ' record is written.
            intNPACode = GetShortValue(dtAccountNpa.Rows(0).Item("NPACode"))

            dblClearBalance = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("ClearBalance")), 0, dtAccountNpa.Rows(0).Item("ClearBalance")) 'clear balance of the account

            ' Null dates fall back as follows. The opening date becomes the working date. The TOD
            ' date becomes the Date minimum, which gives the excess check an age of 0. The last
            ' receivable date becomes the working date, which gives reason 10 an age of 0.
            dtOpeningDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("OpeningDate")), pWorkingDate, dtAccountNpa.Rows(0).Item("OpeningDate"))
            dtTODdate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("TODDate")), #12:00:00 AM#, dtAccountNpa.Rows(0).Item("TODDate"))  'TOD Sanction Date if the account is LOD or it will return Min Date
            datLastCreditTransactionDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("LastReceivableRecDate")), pWorkingDate, dtAccountNpa.Rows(0).Item("LastReceivableRecDate"))  'Last Transaction Date
            ' Where NPAExumptedPeriod is positive, it lifts or shifts each row's start range in
            ' every reason except reasons 9 and 10.
            intDelayPrd = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPAExumptedPeriod")), 0, dtAccountNpa.Rows(0).Item("NPAExumptedPeriod"))

            'To get the date from where to calculate overduedays... if pUptoEndDate is passed then it will calculate overduedays as on this date
            datWorkingDate = pWorkingDate
            ' When an end date is supplied, ages are measured up to it instead of pWorkingDate.
            ' DateofCal, voucher dates and the fallback dates above still use pWorkingDate.
            If pUptoEndDate <> #12:00:00 AM# Then
                datWorkingDate = pUptoEndDate
            End If

            objDInt = New dInterestMaster
            ' dtPrincipleStartDate and dblInterestAmount are passed to these calls and used
            ' afterwards as the pending-interest start date and amount. A start date still at the
            ' Date minimum is replaced by the working date, which gives reason 4 an age of 0 for
            ' base types 3 and 4.
            objDInt.GetStartDateSinceIntPending(pAcno, dtPrincipleStartDate)
            objDInt.GetTotInterestPendingSince(pAcno, dtPrincipleStartDate, dblInterestAmount)
            If dtPrincipleStartDate = #12:00:00 AM# Then
                dtPrincipleStartDate = pWorkingDate
            End If
            ' Rates and provision totals start at zero. A reason that never matches leaves them at
            ' zero, and zero rates make each provision insert below skip.
            dblIntProvRate = 0
            dblPrinProvRate = 0
            dblProvisionForNatureOne = 0
            dblProvision = 0

            ' These reason flags and period counters are not declared in this function, so they
            ' keep their values between calls. Clearing them here stops one account's result from
            ' reaching the next.
            blnDocRenewalDate = False
            blnLmtRenewalDate = False
            blnOverDueInstallment = False
            blnOverDueInterest = False
            blnExcessDP = False
            blnStockRenDate = False
            blnCreditTrn = False
            blnCanbeNPA = False
            blnDueInterestChgRec = False

            intLmtRenewalPrd = 0
            intDocRenewalPrd = 0
            intOverDueInstallmentPrd = 0
            intOverDueInterestPrd = 0
            intExcessDPPrd = 0
            intStockRenPrd = 0
            intDueInterestChgRecPrd = 0

            intNoofOverdueInstalment = 0

            ' One biNPAReason object is reloaded by GetRecord(n) before each reason. Its AdvApply
            ' switch then governs base types 3 and 4, and LoanApply governs base type 5. Because
            ' And is used rather than AndAlso, GetRecord runs even when the indicator switch is
            ' off.
            objDa = New biNPAReason

            ' Reason 1 ages the account from its DocRenDate, or from the opening date when none is
            ' stored. It runs only when reason record 1 exists and the indicator's Reason1 is True
            ' (-1).
            If objDa.GetRecord(1) And objNPAINTIndicator.Reason1 = -1 Then
                With dtNpaParameter
                    ' Rows are scanned in table order, and rows with a non-zero StdAssets are
                    ' skipped, so only the remaining rows can classify. Each reason loop stops at
                    ' its first matching row through Exit For, so the order of the parameter rows
                    ' matters.
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))

                            intNPADiffDays = 0

                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then      'Reason is for Loan And Advance and With Effect from Document Renewal Date
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("DocRenDate")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("DocRenDate"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True  'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("DocRenDate")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("DocRenDate"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True   'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            End If

                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))
                            ' Months are counted rounding up, and ages under 30 days count as 0.
                            ' For example, 95 days gives 95 \ 30 = 3 with remainder 5, so 4
                            ' months; 60 days gives exactly 2; 29 days gives 0. Term-loan accounts
                            ' skip this step and compare raw days with the ranges.
                            If blnIsTermLoanAcc = False Then
                                If (intNPADiffDays \ 30) > 0 Then 'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If (intNPADiffDays Mod 30) > 0 Then
                                        intNPADiffDays = (intNPADiffDays \ 30) + 1  'Difference in days
                                    Else
                                        intNPADiffDays = (intNPADiffDays \ 30)
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If

                            ' The exempt period moves the row's start range: a start below the
                            ' period is lifted to it, otherwise the period is subtracted. With a
                            ' period of 2, a start of 1 becomes 2 and a start of 5 becomes 3. If
                            ' the adjusted start passes the end range, the whole loop ends and
                            ' later rows of this reason are not examined.
                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If

                            ' A projection pulls both range ends down by the row's
                            ' InstallmentsForProjection, but only while the result stays above 0.
                            ' With 2 projected instalments, a range of 4 to 6 becomes 2 to 4,
                            ' while a start of 2 stays 2.
                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If

                            ' Reason 1 takes the matching row outright, with no comparison against
                            ' an earlier code. It is the first reason evaluated, so intAcCode is
                            ' still 0 at this point.
                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                intAcCode = .Rows(i).Item("Code")
                                blnDocRenewalDate = True
                                intDocRenewalPrd = intNPADiffDays

                                dblPrinProvRate = dblProrata
                                dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                dblIntProvRate = dblIntProRate

                                ' When the row says no principal provision is required, the
                                ' principal and unsecured rates are cleared but the interest rate
                                ' is kept.
                                If intPrinProvReqd = 0 Then
                                    dblPrinProvRate = 0
                                    dblUnSecAmtProvRate = 0
                                End If
                                If blnIsTermLoanAcc = False Then
                                    ' For non-term accounts the NPA date is counted in months from
                                    ' the reason's base date. If a date is already set and the
                                    ' base date plus lngStInstal months is on or after it, the
                                    ' loop ends and the existing date stays.
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    ' When the row's NPADateAsPerStartRange is 1, the row's own
                                    ' start range sets the offset; otherwise the first row's start
                                    ' is used. An offset n above 1 gives the base date plus n-1
                                    ' months plus one day, so n = 3 lands two months and a day
                                    ' after it. An offset of 0 or 1 simply adds n months.
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    ' Term-loan accounts count the offset in days and keep the
                                    ' earliest candidate. The new date replaces datNPADate only
                                    ' when it is earlier or no date is set yet. With an offset of
                                    ' 90, the candidate is the base date plus 90 days.
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            ' blnCanbeNPA is cleared before every reason, so permission granted by the previous
            ' reason's AdvApply or LoanApply does not carry over.
            blnCanbeNPA = False
            If objDa.GetRecord(2) And objNPAINTIndicator.Reason2 = -1 Then
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))

                            intNPADiffDays = 0

                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    ' Reason 2 runs the same scan as reason 1 but ages the account
                                    ' from LimitRenDate, falling back to the opening date.
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("LimitRenDate")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("LimitRenDate"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True  'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("LimitRenDate")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("LimitRenDate"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True   'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            End If
                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))
                            If blnIsTermLoanAcc = False Then
                                If intNPADiffDays \ 30 > 0 Then 'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If
                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If
                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If

                            ' Any matching row flags the reason and records its period, even if
                            ' its Code does not beat the row already chosen. Only the next block
                            ' decides whether the rates and code change.
                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                blnLmtRenewalDate = True
                                intLmtRenewalPrd = intNPADiffDays
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                ' A later reason can only raise the classification, because rates
                                ' change only when the row's Code is above the current one. The
                                ' principal test copies the principal and interest rates when the
                                ' row's principal rate is at least the current one. The interest
                                ' test then overwrites all three rates when the row's interest
                                ' rate is at least the current one. Example: current rates 10 and
                                ' 15 with row rates 20 and 5 become 20 and 5 after the first test,
                                ' and the second test keeps them.
                                If .Rows(i).Item("Code") > intAcCode Then
                                    blnLmtRenewalDate = True
                                    If dblProrata >= dblPrinProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblPrinProvRate = dblProrata
                                        dblIntProvRate = dblIntProRate
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    ' The unsecured rate is raised to the row's value when that
                                    ' value is at least the current one. The interest test below
                                    ' then sets it to the row's value whenever that test passes.
                                    If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                    End If
                                    If dblIntProRate >= dblIntProvRate Then ' to choose maximum of instlmt and int
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblIntProvRate = dblIntProRate
                                        dblPrinProvRate = dblProrata
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If intPrinProvReqd = 0 Then
                                        dblPrinProvRate = 0
                                        dblUnSecAmtProvRate = 0
                                    End If
                                End If

                                If blnIsTermLoanAcc = False Then
                                    ' The NPA date is computed even when the row's Code did not
                                    ' beat the current code. If an earlier reason already set a
                                    ' date and this reason's base date plus lngStInstal months is
                                    ' on or after it, the loop stops and the earlier date is kept.
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            If objDa.GetRecord(3) And objNPAINTIndicator.Reason3 = -1 Then
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))

                            intNPADiffDays = 0

                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))
                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    intNPADiffDays = DateDiff("m", dtPrincipleStartDate, datWorkingDate)
                                    intNPADiffDays = 0
                                    blnCanbeNPA = True  'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    ' For loans (base type 5), the age is built from instalments.
                                    ' The first instalment date (or the opening date) and the
                                    ' instalment frequency in days read here are also used later
                                    ' by reason 4 and by the projection output.
                                    datFirstInstDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("FirstInstDate")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("FirstInstDate"))
                                    intInstFrequencyLoan = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("InstFrequency")) = True, 0, dtAccountNpa.Rows(0).Item("InstFrequency"))

                                    'NPA ASSETS CALCULATION BEGINS------------------
                                    lngDueInstalment = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("DueInstalment")), 0, dtAccountNpa.Rows(0).Item("DueInstalment"))
                                    lngPaidInstalment = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("PaidInstalment")), 0, dtAccountNpa.Rows(0).Item("PaidInstalment"))
                                    ' The overdue instalment count starts as due minus paid; for
                                    ' example, 7 due and 4 paid gives 3. A paid count of 0 is
                                    ' raised to 1 except for bank natures 15, 14 and 11, so the
                                    ' paid-1 step below does not move back before the first
                                    ' instalment.
                                    intNoofOverdueInstalment = lngDueInstalment - lngPaidInstalment
                                    If GetBankNature() <> 15 AndAlso GetBankNature() <> 14 AndAlso GetBankNature() <> 11 AndAlso lngPaidInstalment = 0 Then
                                        lngPaidInstalment = 1
                                    End If

                                    ' A null maturity date becomes the Date minimum. Both the age
                                    ' calculation below and the projection overdue amount treat
                                    ' that as no maturity.
                                    datMaturityDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("loanmaturitydate")) = True, #12:00:00 AM#, dtAccountNpa.Rows(0).Item("loanmaturitydate"))
                                    ' For natures 15, 14 and 11, the date for instalment paid+1 is
                                    ' fetched and used as the age start when the call returns one.
                                    ' Otherwise the start is the first instalment date moved by
                                    ' paid-1 periods: in months for a 30- or 31-day frequency,
                                    ' else in days. With 4 paid, a monthly loan gives the first
                                    ' date plus 3 months, and a 15-day frequency gives plus 45
                                    ' days.
                                    If (GetBankNature() = 15 OrElse GetBankNature() = 14 OrElse GetBankNature() = 11) AndAlso Not IsNothing(objDNpa.getLastInstPaidDate(pAcno, (lngPaidInstalment + 1))) Then
                                        datDocRenewDate = objDNpa.getLastInstPaidDate(pAcno, (lngPaidInstalment + 1))
                                    Else
                                        If intInstFrequencyLoan = 30 Or intInstFrequencyLoan = 31 Then
                                            datDocRenewDate = DateAdd("m", lngPaidInstalment - 1, datFirstInstDate)
                                        Else
                                            datDocRenewDate = DateAdd("d", (lngPaidInstalment - 1) * intInstFrequencyLoan, datFirstInstDate)
                                        End If
                                    End If

                                    blnCanbeNPA = True   'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                    ' When bankshortname is SSBL, the age comes from
                                    ' getOverdueDays over Overdue5, the frequency and the
                                    ' instalment amount. Non-term accounts then divide by the
                                    ' frequency with Int, so 95 days at a 30-day frequency gives
                                    ' 3.
                                    If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL" Then
                                        intNPADiffDays = CInt(getOverdueDays(GetDecimalValue(dtAccountNpa.Rows(0).Item("Overdue5")), intInstFrequencyLoan, GetDecimalValue(dtAccountNpa.Rows(0).Item("InstalmentAmount")), False))
                                        If blnIsTermLoanAcc = False Then
                                            intNPADiffDays = Int(intNPADiffDays / intInstFrequencyLoan)
                                        End If
                                    Else
                                        ' Otherwise the age runs from the start date to the
                                        ' working date. The exception is a matured account outside
                                        ' projection, whose age stops at its maturity date and no
                                        ' longer grows. Without a maturity date the age stays 0.
                                        If datMaturityDate <> #12:00:00 AM# Then
                                            If datMaturityDate < datWorkingDate Then
                                                If blnProjection = True Then
                                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                                Else
                                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datMaturityDate)
                                                End If
                                            Else
                                                intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                            End If
                                        End If
                                        ' The guard divides by the instalment frequency, so less
                                        ' than one period counts as 0. Beyond that, nature 20
                                        ' truncates to whole 30-day months while other natures
                                        ' round up. For example, 95 days at a 30-day frequency
                                        ' gives 3 for nature 20 and 4 otherwise.
                                        If blnIsTermLoanAcc = False Then
                                            If Int(intNPADiffDays / intInstFrequencyLoan) > 0 Then  'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                                If intBankNature = 20 Then
                                                    intNPADiffDays = Int(intNPADiffDays / 30)
                                                ElseIf intNPADiffDays Mod 30 > 0 Then
                                                    intNPADiffDays = (intNPADiffDays \ 30) + 1
                                                Else
                                                    intNPADiffDays = intNPADiffDays \ 30
                                                End If
                                            Else
                                                intNPADiffDays = 0
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If
                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If

                            ' In a nature 11 projection the period is stored even when no row
                            ' matches. That period then feeds NoofOverDueInstalment and OverdueAmt
                            ' in the projection row.
                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                blnOverDueInstallment = True
                                intOverDueInstallmentPrd = intNPADiffDays
                            ElseIf blnProjection = True AndAlso GetBankNature() = 11 Then 'Added to show overdue installments in accounts not in overdue
                                intOverDueInstallmentPrd = intNPADiffDays
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                If .Rows(i).Item("Code") > intAcCode Then
                                    blnOverDueInstallment = True
                                    If dblProrata >= dblPrinProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblPrinProvRate = dblProrata
                                        dblIntProvRate = dblIntProRate
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                    End If
                                    If dblIntProRate >= dblIntProvRate Then ' to choose maximum of instlmt and int
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblIntProvRate = dblIntProRate
                                        dblPrinProvRate = dblProrata
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If intPrinProvReqd = 0 Then
                                        dblPrinProvRate = 0
                                        dblUnSecAmtProvRate = 0
                                    End If
                                End If
                                ' Reason 3's month offsets start from the instalment-based date
                                ' computed above, not from a renewal date.
                                If blnIsTermLoanAcc = False Then
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            If objDa.GetRecord(4) And objNPAINTIndicator.Reason4 = -1 Then
                ' For SSBL, reason 4 is skipped entirely when getOverdueDays (last argument True)
                ' returns below 3, or when more instalments are paid than are due. For any other
                ' bankshortname the block always runs. intInstFrequencyLoan here is the value
                ' reason 3 read, or 0 if reason 3 did not set it for this account.
                If Not (((ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL" AndAlso getOverdueDays(GetDecimalValue(dtAccountNpa.Rows(0).Item("Overdue5")), intInstFrequencyLoan, GetDecimalValue(dtAccountNpa.Rows(0).Item("InstalmentAmount")), True) < 3) OrElse _
                    (IIf(IsDBNull(dtAccountNpa.Rows(0).Item("PaidInstalment")), 0, dtAccountNpa.Rows(0).Item("PaidInstalment")) > GetIntegerValue(IIf(IsDBNull(dtAccountNpa.Rows(0).Item("DueInstalment")), 0, dtAccountNpa.Rows(0).Item("DueInstalment"))) AndAlso (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL")) Then

                    With dtNpaParameter
                        For i = 0 To .Rows.Count - 1
                            intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                            If intStdAssets = 0 Then
                                lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                                lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                                lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                                lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                                dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                                dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                                intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                                shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                                dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                                intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))

                                intNPADiffDays = 0

                                ' For base types 3 and 4, the age runs from the pending-interest
                                ' start date, which also becomes the base for the NPA date.
                                If intBaseType = 3 Or intBaseType = 4 Then
                                    If objDa.AdvApply = 1 Then
                                        intNPADiffDays = DateDiff("d", dtPrincipleStartDate, datWorkingDate)
                                        datDocRenewDate = dtPrincipleStartDate
                                        blnCanbeNPA = True  'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                    End If
                                ElseIf intBaseType = 5 Then
                                    If objDa.LoanApply = 1 Then
                                        ' For loans, the due date starts as the pending-interest
                                        ' start date. It moves only when both that date and the
                                        ' first instalment date are set. The first instalment date
                                        ' and maturity date are set only by reason 3's loan
                                        ' branch.
                                        datDueDate = dtPrincipleStartDate
                                        If IsDate(dtPrincipleStartDate) = True And IsDate(datFirstInstDate) = True Then
                                            If dtPrincipleStartDate <> #12:00:00 AM# And datFirstInstDate <> #12:00:00 AM# Then
                                                If GetBankNature() = 11 Then
                                                    If datFirstInstDate > dtPrincipleStartDate And datMaturityDate <> datFirstInstDate Then
                                                        datDueDate = datFirstInstDate
                                                        If datDueDate > dtPrincipleStartDate Then
                                                            datDueDate = dtPrincipleStartDate
                                                        End If
                                                        If datDueDate > datWorkingDate Then
                                                            datDueDate = datWorkingDate
                                                        End If
                                                    End If
                                                Else
                                                    ' For natures other than 11, a first instalment date
                                                    ' later than the pending start takes over. It is
                                                    ' capped at the working date, which gives an age of
                                                    ' 0 when the first instalment is still in the
                                                    ' future.
                                                    If datFirstInstDate > dtPrincipleStartDate Then
                                                        datDueDate = datFirstInstDate
                                                        If datDueDate > datWorkingDate Then
                                                            datDueDate = datWorkingDate
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' The loan's age is the number of days from the chosen due
                                        ' date to the working date. That due date is also the base
                                        ' for the NPA date.
                                        intNPADiffDays = DateDiff("d", datDueDate, datWorkingDate)
                                        datDocRenewDate = datDueDate
                                        blnCanbeNPA = True   'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                    End If
                                End If

                                If blnIsTermLoanAcc = False Then
                                    If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                        If intNPADiffDays Mod 30 > 0 Then
                                            intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                        Else
                                            intNPADiffDays = intNPADiffDays \ 30
                                        End If
                                    Else
                                        intNPADiffDays = 0
                                    End If
                                End If
                                If intDelayPrd > 0 Then
                                    If lngStartRange < intDelayPrd Then
                                        lngStartRange = intDelayPrd
                                    Else
                                        lngStartRange = lngStartRange - intDelayPrd
                                    End If
                                    If lngStartRange > lngEndRange Then
                                        Exit For
                                    End If
                                End If
                                If blnProjection = True Then
                                    If lngStartRange - intInstallmentsForProjection > 0 Then
                                        lngStartRange = lngStartRange - intInstallmentsForProjection
                                    End If
                                    If lngEndRange - intInstallmentsForProjection > 0 Then
                                        lngEndRange = lngEndRange - intInstallmentsForProjection
                                    End If
                                End If

                                If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                    blnOverDueInterest = True
                                    intOverDueInterestPrd = intNPADiffDays
                                End If

                                If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                    If .Rows(i).Item("Code") > intAcCode Then
                                        blnOverDueInterest = True
                                        If dblProrata >= dblPrinProvRate Then
                                            intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                            intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                            dblPrinProvRate = dblProrata
                                            dblIntProvRate = dblIntProRate
                                            intAcCode = .Rows(i).Item("Code")
                                        End If
                                        If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                            dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        End If
                                        If dblIntProRate >= dblIntProvRate Then
                                            intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                            intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                            dblIntProvRate = dblIntProRate
                                            dblPrinProvRate = dblProrata
                                            dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                            intAcCode = .Rows(i).Item("Code")
                                        End If
                                        If intPrinProvReqd = 0 Then
                                            dblPrinProvRate = 0
                                            dblUnSecAmtProvRate = 0
                                        End If
                                    End If
                                    If blnIsTermLoanAcc = False Then
                                        If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                        If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                            lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                            If lngStartRangeInstallment > 1 Then
                                                datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                                datNPADate = datNPADate.AddDays(1)
                                            Else
                                                datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                            End If
                                        Else
                                            If lngStInstal > 1 Then
                                                datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                                datNPADate = datNPADate.AddDays(1)
                                            Else
                                                datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                            End If
                                        End If
                                        Exit For
                                    Else
                                        If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                            ' Here term loans take the row's StartRangeInterest as
                                            ' the day offset. The fallback counts lngStInstal days
                                            ' from the pending-interest start date rather than
                                            ' from the due date.
                                            lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("StartRangeInterest")) = True, 0, dtNpaParameter.Rows(i).Item("StartRangeInterest"))
                                            If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                                datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                            End If
                                        Else
                                            If dtPrincipleStartDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                                datNPADate = dtPrincipleStartDate.AddDays(lngStInstal)
                                            End If
                                        End If
                                        Exit For
                                    End If
                                End If
                            End If
                            'NPA ASSETS CALCULATION ENDS------------------------------------------
                        Next
                    End With
                End If
            End If

            blnCanbeNPA = False
            If objDa.GetRecord(5) And objNPAINTIndicator.Reason5 = -1 Then    'For ExecessDp
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))

                            intNPADiffDays = 0

                            ' Reason 5 applies to base types 3 and 4, and the age runs from the
                            ' TOD date when one is stored. blnCanbeNPA is set even without a TOD
                            ' date, leaving an age of 0 that can still match a row whose range
                            ' starts at 0. Loans always end with blnCanbeNPA False here, so they
                            ' never match.
                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    If IsDate(dtTODdate) = True And dtTODdate <> #12:00:00 AM# Then
                                        intNPADiffDays = DateDiff("d", dtTODdate, datWorkingDate)
                                        datDocRenewDate = dtTODdate
                                    End If
                                    blnCanbeNPA = True
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    intNPADiffDays = 0
                                    blnCanbeNPA = False
                                End If
                            End If

                            If blnIsTermLoanAcc = False Then
                                If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If
                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If

                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                blnExcessDP = True
                                intExcessDPPrd = intNPADiffDays
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                If .Rows(i).Item("Code") > intAcCode Then
                                    blnExcessDP = True
                                    If dblProrata >= dblPrinProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblPrinProvRate = dblProrata
                                        dblIntProvRate = dblIntProRate
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                    End If
                                    If dblIntProRate >= dblIntProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblIntProvRate = dblIntProRate
                                        dblPrinProvRate = dblProrata
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If intPrinProvReqd = 0 Then
                                        dblPrinProvRate = 0
                                        dblUnSecAmtProvRate = 0
                                    End If
                                End If
                                If blnIsTermLoanAcc = False Then
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("StartRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("StartRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            ' Stock renewal uses reason record 7 with the indicator's Reason6 switch. An account
            ' without a stockrendate never qualifies, because blnCanbeNPA then stays False.
            If objDa.GetRecord(7) And objNPAINTIndicator.Reason6 = -1 Then   'For StockRenewal Date
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                            intNPADiffDays = 0

                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))
                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 And Not IsDBNull(dtAccountNpa.Rows(0)("stockrendate")) Then 'Reason is for Overdrf And dates lying between DPNDA start Range and End Range
                                    datDocRenewDate = dtAccountNpa.Rows(0)("stockrendate")
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 And Not IsDBNull(dtAccountNpa.Rows(0)("stockrendate")) Then
                                    datDocRenewDate = dtAccountNpa.Rows(0)("stockrendate")
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            End If

                            If blnIsTermLoanAcc = False Then
                                If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If

                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If
                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                blnStockRenDate = True
                                intStockRenPrd = intNPADiffDays
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                If .Rows(i).Item("Code") > intAcCode Then
                                    blnStockRenDate = True
                                    If dblProrata >= dblPrinProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblPrinProvRate = dblProrata
                                        dblIntProvRate = dblIntProRate
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                    End If
                                    If dblIntProRate >= dblIntProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblIntProvRate = dblIntProRate
                                        dblPrinProvRate = dblProrata
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If intPrinProvReqd = 0 Then
                                        dblPrinProvRate = 0
                                        dblUnSecAmtProvRate = 0
                                    End If
                                End If
                                If blnIsTermLoanAcc = False Then
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("StartRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("StartRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            ' Reason 9 runs only for bank nature 20 on accounts that already carry an NPADate, and
            ' needs no indicator switch. It ages from that stored date. It applies no exempt
            ' period or projection shift, and it does not move datNPADate.
            If GetBankNature() = 20 And Not IsDBNull(dtAccountNpa.Rows(0)("NPADAte")) AndAlso objDa.GetRecord(9) Then
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        ' The first row's end range is captured before the StdAssets check, so it
                        ' is taken even when row 0 is skipped.
                        If i = 0 Then
                            lngFirstEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                        End If

                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                            intNPADiffDays = 0

                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPADAte")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("NPADAte"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    datDocRenewDate = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPADAte")) = True, dtOpeningDate, dtAccountNpa.Rows(0).Item("NPADAte"))
                                    intNPADiffDays = DateDiff("d", datDocRenewDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            End If

                            ' In this reason, rounding to months applies only to term-loan
                            ' accounts; other accounts compare the raw day count.
                            If blnIsTermLoanAcc = True Then
                                If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If

                            ' Rows after the first have their ranges rebased by the first row's
                            ' end range. With a first end of 3, a later row of 4 to 12 becomes 1
                            ' to 9. A value below 3 is left as it is.
                            If i > 0 And lngStartRange >= lngFirstEndRange Then
                                lngStartRange = lngStartRange - lngFirstEndRange
                            End If

                            If i > 0 And lngEndRange >= lngFirstEndRange Then
                                lngEndRange = lngEndRange - lngFirstEndRange
                            End If

                            ' The row's Code must beat the current code, and the first such row
                            ' ends the scan. blnNPADATE records the hit, but it is not among the
                            ' flags that trigger classification below.
                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True And .Rows(i).Item("Code") > intAcCode Then
                                intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                intAcCode = .Rows(i).Item("Code")
                                blnNPADATE = True

                                dblPrinProvRate = dblProrata
                                dblIntProvRate = dblIntProRate
                                ' When no principal provision is required, only the principal rate
                                ' is cleared; any unsecured rate set by an earlier reason is left
                                ' as it was.
                                If intPrinProvReqd = 0 Then
                                    dblPrinProvRate = 0
                                End If
                                Exit For
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            ' Reason 10 ages the account from LastReceivableRecDate and compares it with the
            ' receivable ranges. It does not apply the exempt-period or projection adjustments.
            If objDa.GetRecord(10) And objNPAINTIndicator.Reason10 = -1 Then           'For Debit Interest Charges receivable
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRangeReceivable = IIf(IsDBNull(.Rows(i).Item("StartRangeReceivable")) = True, 0, .Rows(i).Item("StartRangeReceivable"))
                            lngEndRangeReceivable = IIf(IsDBNull(.Rows(i).Item("EndRangeReceivable")) = True, 0, .Rows(i).Item("EndRangeReceivable"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                            intNPADiffDays = 0

                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    ' Both base-type branches compute the same age; they differ
                                    ' only in which switch, AdvApply or LoanApply, allows them.
                                    intNPADiffDays = DateDiff("d", datLastCreditTransactionDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    intNPADiffDays = DateDiff("d", datLastCreditTransactionDate, datWorkingDate)
                                    blnCanbeNPA = True
                                End If
                            End If

                            If blnIsTermLoanAcc = False Then
                                If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If

                            If intNPADiffDays >= lngStartRangeReceivable And intNPADiffDays <= lngEndRangeReceivable And blnCanbeNPA = True Then
                                blnDueInterestChgRec = True
                                intDueInterestChgRecPrd = intNPADiffDays
                            End If

                            ' This reason never changes the unsecured rate. Only the principal and
                            ' interest rates, the code, MarkAcAsNPA and DrIntIndicator can change
                            ' here.
                            If intNPADiffDays >= lngStartRangeReceivable And intNPADiffDays <= lngEndRangeReceivable And blnCanbeNPA = True And .Rows(i).Item("Code") > intAcCode Then
                                blnDueInterestChgRec = True
                                If dblProrata >= dblPrinProvRate Then
                                    intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                    intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                    dblPrinProvRate = dblProrata
                                    dblIntProvRate = dblIntProRate
                                    intAcCode = .Rows(i).Item("Code")
                                End If

                                If dblIntProRate >= dblIntProvRate Then ' to choose maximum of instlmt and int
                                    intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                    intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                    dblIntProvRate = dblIntProRate
                                    dblPrinProvRate = dblProrata
                                    intAcCode = .Rows(i).Item("Code")
                                End If
                                If intPrinProvReqd = 0 Then
                                    dblPrinProvRate = 0
                                End If
                                If blnIsTermLoanAcc = False Then
                                    ' Reason 10 does not set datDocRenewDate. The month offsets
                                    ' here start from whatever an earlier reason stored there, or
                                    ' from the Date minimum if none did.
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("StartRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("StartRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        ' The term-loan fallback counts the first row's receivable
                                        ' start value in days from the last receivable date.
                                        If datLastCreditTransactionDate.AddDays(lngStRecInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datLastCreditTransactionDate.AddDays(lngStRecInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeNPA = False
            ' Reason 11 is switched on only when Reason11 equals 1. The age starts at the working
            ' date when a credit was posted today; otherwise at the last credit date, or at the
            ' opening date when there is none.
            If objDa.GetRecord(11) And objNPAINTIndicator.Reason11 = 1 Then           'For Credit Transcations After NPA
                objdtot = New dDailytransactions
                If objdtot.IsCreditTrnToday(pAcno) = True Then
                    datReceivableDate = pWorkingDate
                Else
                    objdtot.GetLastCreditTrnDate(pAcno, datReceivableDate)
                    If datReceivableDate = #12:00:00 AM# Then
                        datReceivableDate = dtOpeningDate
                    End If
                End If
                With dtNpaParameter
                    For i = 0 To .Rows.Count - 1
                        intStdAssets = IIf(IsDBNull(.Rows(i).Item("StdAssets")) = True, 0, .Rows(i).Item("StdAssets"))
                        If intStdAssets = 0 Then
                            lngStartRange = IIf(IsDBNull(.Rows(i).Item("StartRangeInstallment")) = True, 0, .Rows(i).Item("StartRangeInstallment"))
                            lngEndRange = IIf(IsDBNull(.Rows(i).Item("EndRangeInstallment")) = True, 0, .Rows(i).Item("EndRangeInstallment"))
                            lngStartRangeInterest = IIf(IsDBNull(.Rows(i).Item("StartRangeInterest")) = True, 0, .Rows(i).Item("StartRangeInterest"))
                            lngEndRangeInterest = IIf(IsDBNull(.Rows(i).Item("EndRangeInterest")) = True, 0, .Rows(i).Item("EndRangeInterest"))

                            dblProrata = IIf(IsDBNull(.Rows(i).Item("AmtProRate")) = True, 0, .Rows(i).Item("AmtProRate"))
                            dblIntProRate = IIf(IsDBNull(.Rows(i).Item("IntProRate")) = True, 0, .Rows(i).Item("IntProRate"))
                            intPrinProvReqd = IIf(IsDBNull(.Rows(i).Item("PrinProvReqd")) = True, 0, .Rows(i).Item("PrinProvReqd"))
                            shtPrinProvOn = IIf(IsDBNull(.Rows(i).Item("PrinProvOn")) = True, 0, .Rows(i).Item("PrinProvOn"))
                            dblUnSecAmtProvRateTmp = IIf(IsDBNull(.Rows(i).Item("UnSecAmtProvRate")) = True, 0, .Rows(i).Item("UnSecAmtProvRate"))
                            intInstallmentsForProjection = IIf(IsDBNull(.Rows(i).Item("InstallmentsForProjection")) = True, 0, .Rows(i).Item("InstallmentsForProjection"))
                            intNPADiffDays = 0

                            If intBaseType = 3 Or intBaseType = 4 Then
                                If objDa.AdvApply = 1 Then
                                    ' A start date at the Date minimum leaves the age at 0 while
                                    ' still allowing a match.
                                    If IsDate(datReceivableDate) = True And datReceivableDate <> #12:00:00 AM# Then
                                        intNPADiffDays = DateDiff("d", datReceivableDate, datWorkingDate)
                                        datDocRenewDate = datReceivableDate
                                    End If
                                    blnCanbeNPA = True
                                End If
                            ElseIf intBaseType = 5 Then
                                If objDa.LoanApply = 1 Then
                                    If IsDate(datReceivableDate) = True And datReceivableDate <> #12:00:00 AM# Then
                                        intNPADiffDays = DateDiff("d", datReceivableDate, datWorkingDate)
                                        datDocRenewDate = datReceivableDate
                                    End If
                                    blnCanbeNPA = True   'Set here because it should be true after checking NPADate Diff between Start Range and End Range
                                End If
                            End If

                            If blnIsTermLoanAcc = False Then
                                If intNPADiffDays \ 30 > 0 Then     'If difference between current date and doc renew date is 30 or more than 30 then loan will be NPAAble
                                    If intNPADiffDays Mod 30 > 0 Then
                                        intNPADiffDays = intNPADiffDays \ 30 + 1    'Difference in days
                                    Else
                                        intNPADiffDays = intNPADiffDays \ 30
                                    End If
                                Else
                                    intNPADiffDays = 0
                                End If
                            End If
                            If intDelayPrd > 0 Then
                                If lngStartRange < intDelayPrd Then
                                    lngStartRange = intDelayPrd
                                Else
                                    lngStartRange = lngStartRange - intDelayPrd
                                End If
                                If lngStartRange > lngEndRange Then
                                    Exit For
                                End If
                            End If
                            If blnProjection = True Then
                                If lngStartRange - intInstallmentsForProjection > 0 Then
                                    lngStartRange = lngStartRange - intInstallmentsForProjection
                                End If
                                If lngEndRange - intInstallmentsForProjection > 0 Then
                                    lngEndRange = lngEndRange - intInstallmentsForProjection
                                End If
                            End If
                            ' No period counter is kept for this reason. Its flag goes to the
                            ' calculation list and the NPA master, but not to the projection row.
                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                blnCreditTrn = True
                            End If

                            If intNPADiffDays >= lngStartRange And intNPADiffDays <= lngEndRange And blnCanbeNPA = True Then
                                If .Rows(i).Item("Code") > intAcCode Then
                                    blnCreditTrn = True
                                    If dblProrata >= dblPrinProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblPrinProvRate = dblProrata
                                        dblIntProvRate = dblIntProRate
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If dblUnSecAmtProvRateTmp >= dblUnSecAmtProvRate Then
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                    End If
                                    If dblIntProRate >= dblIntProvRate Then
                                        intMarkAcAsNPA = IIf(IsDBNull(.Rows(i).Item("MarkAcAsNPA")) = True, 0, .Rows(i).Item("MarkAcAsNPA"))
                                        intDrIntApp = IIf(IsDBNull(.Rows(i).Item("DrIntIndicator")) = True, 0, .Rows(i).Item("DrIntIndicator"))
                                        dblIntProvRate = dblIntProRate
                                        dblPrinProvRate = dblProrata
                                        dblUnSecAmtProvRate = dblUnSecAmtProvRateTmp
                                        intAcCode = .Rows(i).Item("Code")
                                    End If
                                    If intPrinProvReqd = 0 Then
                                        dblPrinProvRate = 0
                                        dblUnSecAmtProvRate = 0
                                    End If
                                End If
                                If blnIsTermLoanAcc = False Then
                                    If datDocRenewDate.AddMonths(lngStInstal) >= datNPADate AndAlso datNPADate <> #12:00:00 AM# Then Exit For
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("startRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("startRangeInstallment"))
                                        If lngStartRangeInstallment > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If lngStInstal > 1 Then
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal - 1)
                                            datNPADate = datNPADate.AddDays(1)
                                        Else
                                            datNPADate = datDocRenewDate.AddMonths(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                Else
                                    If IIf(IsDBNull(dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = True, 0, dtNpaParameter.Rows(i).Item("NPADateAsPerStartRange")) = 1 Then
                                        lngStartRangeInstallment = IIf(IsDBNull(dtNpaParameter.Rows(i).Item("StartRangeInstallment")) = True, 0, dtNpaParameter.Rows(i).Item("StartRangeInstallment"))
                                        If datDocRenewDate.AddDays(lngStartRangeInstallment) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStartRangeInstallment)
                                        End If
                                    Else
                                        If datDocRenewDate.AddDays(lngStInstal) < datNPADate OrElse datNPADate = #12:00:00 AM# Then
                                            datNPADate = datDocRenewDate.AddDays(lngStInstal)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            blnCanbeAccnt = False
            ' When no row matched, the code falls back to 1 and blnCanbeAccnt is raised. That flag
            ' is used only in calculation mode, where it makes an unmatched account still produce
            ' a list row with code 1.
            If intAcCode = 0 Then
                intAcCode = 1
                blnCanbeAccnt = True
            End If

            ' Calculation mode adds one row to dtNpaList and returns True without writing anything
            ' else. The caller must pass an existing table that has every column assigned here.
            If (blnDocRenewalDate = True Or blnLmtRenewalDate = True Or blnOverDueInstallment = True Or _
                blnOverDueInterest = True Or blnExcessDP = True Or blnStockRenDate = True Or blnDueInterestChgRec = True Or blnCanbeAccnt = True Or blnCreditTrn = True) And blnForOnlyCalculation = True Then

                drNpaList = dtNpaList.NewRow
                drNpaList("Acno") = pAcno
                ' The branch code is the first four digits of the account number's text; for
                ' example, 1234000567 gives 1234.
                drNpaList("BranchCode") = Val(Mid(pAcno, 1, 4))
                drNpaList("DateofCal") = pWorkingDate
                ' EffDate is pWorkingDate unless the actual NPA date is requested. A
                ' non-projection run then uses datNPADate as found. In a projection, nature 11
                ' keeps the stored NPADate when one exists; other natures use the stored date, or
                ' the working date, only when no reason set datNPADate.
                If blnUpdateActualNPADate = True Then
                    If blnProjection = True Then
                        If GetBankNature() = 11 Then
                            If IsDBNull(dtAccountNpa.Rows(0).Item("Npadate")) Then
                                drNpaList("EffDate") = (datNPADate)
                            Else
                                drNpaList("EffDate") = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPADate")) = True, pWorkingDate, dtAccountNpa.Rows(0).Item("NPADate"))
                            End If
                        Else
                            If datNPADate = #12:00:00 AM# Then
                                drNpaList("EffDate") = IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPADate")) = True, pWorkingDate, dtAccountNpa.Rows(0).Item("NPADate"))
                            Else
                                drNpaList("EffDate") = (datNPADate)
                            End If
                        End If
                    Else
                        drNpaList("EffDate") = (datNPADate)
                    End If
                Else
                    drNpaList("EffDate") = pWorkingDate
                End If

                ' A projection never lowers the code: when the stored NPAcode is above the new
                ' one, the stored code is reported instead.
                If IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPAcode")), 0, dtAccountNpa.Rows(0).Item("NPAcode")) > intAcCode AndAlso blnProjection Then
                    drNpaList("NPACode") = dtAccountNpa.Rows(0).Item("NPAcode")
                Else
                    drNpaList("NPACode") = intAcCode
                End If

                ' NPASubCode is 0 except under bank nature 11.
                drNpaList("NPASubCode") = intAcSubCode
                drNpaList("NPAReason1") = IIf(blnDocRenewalDate = True, 1, 0)
                drNpaList("NPAReason2") = IIf(blnLmtRenewalDate = True, 1, 0)
                drNpaList("NPAReason3") = IIf(blnOverDueInstallment = True, 1, 0)
                drNpaList("NPAReason4") = IIf(blnOverDueInterest = True, 1, 0)
                drNpaList("NPAReason5") = IIf(blnExcessDP = True, 1, 0)
                drNpaList("NPAReason7") = IIf(blnStockRenDate = True, 1, 0)
                drNpaList("NPAReason10") = IIf(blnDueInterestChgRec = True, 1, 0)
                drNpaList("NPAReason11") = IIf(blnCreditTrn = True, 1, 0)
                drNpaList("OperatorID") = pOpr
                drNpaList("BaseType") = pBaseType
                drNpaList("CurrencyCode") = strCurrencyCode
                drNpaList("Name") = dtAccountNpa.Rows(0).Item("Name")
                dtNpaList.Rows.Add(drNpaList)
                NPAIdentificationForNonNPAWithAcType = True
                Exit Function
            End If

            ' Outside calculation mode, the account is classified when any of the seven listed
            ' reason flags is set. A projection also proceeds when the new or stored code is above
            ' 1. Reason 11's flag and the fallback flag are not part of this test.
            If blnDocRenewalDate = True Or blnLmtRenewalDate = True Or blnOverDueInstallment = True Or _
                blnOverDueInterest = True Or blnExcessDP = True Or blnStockRenDate = True Or blnDueInterestChgRec = True Or _
                (blnProjection AndAlso (intAcCode > 1 OrElse IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPAcode")), 0, dtAccountNpa.Rows(0).Item("NPAcode")) > 1)) Then

                If blnProjection = False Then
                    objNPAAcMaster = New biNPAAcMaster
                    ' The current NPA master record, if one exists, is given Status 9 and updated
                    ' before the new record with Status 1 is inserted.
                    If objNPAAcMaster.GetCurrentNPAAcDetails(pAcno) = True Then
                        objNPAAcMaster.Status = 9
                        objNPAAcMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    objNPAAcMaster = New biNPAAcMaster
                    With objNPAAcMaster
                        .Acno = pAcno
                        .BranchCode = Val(Mid(pAcno, 1, 4))
                        .DateofCal = pWorkingDate
                        ' Unlike the list and projection paths, the master record takes datNPADate
                        ' with no fallback when the actual NPA date is requested.
                        If blnUpdateActualNPADate = True Then
                            .EffDate = datNPADate
                        Else
                            .EffDate = pWorkingDate
                        End If
                        .NPACode = intAcCode
                        .NPASubCode = intAcSubCode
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
                        .IsReversed = 0
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With

                    ' For SSBL, an account moving from code 2 or below to above 2 has any pending
                    ' interest reversed by voucher and recorded through Updateinterestind7. It
                    ' also loses access from other branches, even when there is no pending
                    ' interest.
                    If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "SSBL" AndAlso intAcCode > 2 AndAlso intNPACode <= 2 Then
                        objAccount = New dAccountMaster
                        If dblInterestAmount > 0 Then
                            Me.GenerateInterestReverseVouchers(pAcno, dblInterestAmount, pWorkingDate, pOpr, _
                                                           pEntryNode, "", strCurrencyCode, False)
                            objAccount.Updateinterestind7(pAcno, dblInterestAmount, False)
                        End If
                        objAccount.UpdateAllowAccessFromOtherBranch(pAcno, False)
                    ElseIf GetBankNature() = 20 Then
                        ' For bank nature 20, every account returned for the same customer is
                        ' marked through MarkCustomerOtherAccount. Each gets the same code, sub
                        ' code, date choice and interest indicator.
                        dtListCustAccounts = New dAccounts().GetListByCustomerID(gCustomerID(pAcno), 0)
                        For i = 0 To dtListCustAccounts.Rows.Count - 1
                            Call MarkCustomerOtherAccount(GetDoubleValue(dtListCustAccounts.Rows(i).Item("acno")), pWorkingDate, blnUpdateActualNPADate, datNPADate, pOpr, intAcCode, intAcSubCode, intDrIntApp, False, False)
                        Next
                    End If
                Else
                    ' Projection writes to its own tables. The current projection record, if any,
                    ' is given Status 9 in the returned table, and a new row is added to that same
                    ' table. The table is handed to InsertUpdateRecordForProjection at the end.
                    objNPAAcMasterProj = New diNPAAcMaster
                    dtNPAAcMaster = objNPAAcMasterProj.GetCurrentNPAAcDetailsForProjection(pAcno)
                    If dtNPAAcMaster.Rows.Count > 0 Then
                        dtNPAAcMaster.Rows(0).Item("Status") = 9
                    End If

                    ' The new row is added before its fields are filled; the values are then set
                    ' on the row already in the table.
                    drNew = dtNPAAcMaster.NewRow
                    dtNPAAcMaster.Rows.Add(drNew)
                    drNew("Acno") = pAcno
                    drNew("BranchCode") = Val(Mid(pAcno, 1, 4))
                    drNew("DateofCal") = pWorkingDate
                    If blnUpdateActualNPADate = True Then
                        ' With the actual date requested, a projection uses the stored Npadate (or
                        ' the working date when it is null) when no reason set datNPADate. For
                        ' nature 11 it does the same whenever a stored date exists. Otherwise it
                        ' uses datNPADate.
                        If (datNPADate = #12:00:00 AM# Or (GetBankNature() = 11 AndAlso (Not IsDBNull(dtAccountNpa.Rows(0).Item("Npadate"))))) AndAlso blnProjection Then
                            If IsDBNull(dtAccountNpa.Rows(0).Item("Npadate")) Then
                                drNew("EffDate") = pWorkingDate
                            Else
                                drNew("EffDate") = dtAccountNpa.Rows(0).Item("Npadate")
                            End If
                        Else
                            drNew("EffDate") = (datNPADate)
                        End If
                    Else
                        drNew("EffDate") = pWorkingDate
                    End If

                    ' As in the list path, the stored code wins when it is higher. intAcCode is
                    ' updated too, so MarkAccountNPAProjected receives that code.
                    If IIf(IsDBNull(dtAccountNpa.Rows(0).Item("NPAcode")), 0, dtAccountNpa.Rows(0).Item("NPAcode")) > intAcCode AndAlso blnProjection Then
                        drNew("NPACode") = dtAccountNpa.Rows(0).Item("NPAcode")
                        intAcCode = drNew("NPACode")
                    Else
                        drNew("NPACode") = intAcCode
                    End If

                    drNew("NPASubCode") = intAcSubCode
                    drNew("NpaReasion1") = IIf(blnDocRenewalDate = True, 1, 0)
                    drNew("NpaReasion2") = IIf(blnLmtRenewalDate = True, 1, 0)
                    drNew("NpaReasion3") = IIf(blnOverDueInstallment = True, 1, 0)
                    drNew("NpaReasion4") = IIf(blnOverDueInterest = True, 1, 0)
                    drNew("NpaReasion5") = IIf(blnExcessDP = True, 1, 0)
                    drNew("NpaReasion7") = IIf(blnStockRenDate = True, 1, 0)
                    drNew("NpaReasion10") = IIf(blnDueInterestChgRec = True, 1, 0)
                    ' Period counters hold the age behind each reason: months for non-term
                    ' accounts and days for term loans. A reason that did not match keeps 0,
                    ' except in the nature 11 projection case for reason 3.
                    drNew("DocRenewalPrd") = intDocRenewalPrd
                    drNew("LmtRenewalPrd") = intLmtRenewalPrd
                    drNew("OverDueInstallmentPrd") = intOverDueInstallmentPrd
                    drNew("OverDueInterestPrd") = intOverDueInterestPrd
                    drNew("ExcessDPPrd") = intExcessDPPrd
                    drNew("StockRenPrd") = intStockRenPrd
                    drNew("DueInterestChgRecPrd") = intDueInterestChgRecPrd
                    ' For nature 11 projections with a frequency that is a multiple of 30, the
                    ' overdue period is divided by the frequency and rounded down; a period of 0
                    ' keeps due minus paid. Otherwise the period over 30 is rounded up, with 0 for
                    ' no period. A period of 95 at a 30-day frequency gives 3 in the first case
                    ' and 4 in the second.
                    If blnProjection = True AndAlso GetBankNature() = 11 AndAlso intInstFrequencyLoan Mod 30 = 0 Then
                        intNoofOverdueInstalment = IIf(intOverDueInstallmentPrd > 0, Math.Floor(intOverDueInstallmentPrd / intInstFrequencyLoan), intNoofOverdueInstalment)
                    Else
                        intNoofOverdueInstalment = IIf(intOverDueInstallmentPrd > 0, Math.Ceiling(intOverDueInstallmentPrd / 30), 0)
                    End If

                    drNew("NoofOverDueInstalment") = intNoofOverdueInstalment
                    ' Projecteddate stores pUptoEndDate as given, which is the Date minimum when
                    ' the caller passed none.
                    drNew("Projecteddate") = pUptoEndDate
                    drNew("SanctionLimit") = dtAccountNpa.Rows(0).Item("LimitAmount")
                    objLimit = New dLimitAccount
                    ' The total limit as at pUptoEndDate becomes DrawingPower. It is also the
                    ' threshold for the overdraft-type overdue amount below.
                    dblDP = objLimit.getAcTotalLimit(pAcno, pUptoEndDate, False)
                    drNew("DrawingPower") = dblDP
                    drNew("OverdueInterest") = 0
                    drNew("OverduePenal") = 0

                    If objInterestCal Is Nothing Then
                        objInterestCal = New bAccounts
                    End If
                    ' Both overdue cells are set to 0 just before this call, so they hold 0 unless
                    ' ApplyDebitInterestTillDate fills them. Interest is taken up to the day after
                    ' datWorkingDate.
                    objInterestCal.ApplyDebitInterestTillDate(pAcno, intBaseType, datWorkingDate.AddDays(1), drNew("OverdueInterest"), drNew("OverduePenal"), 0, 0, False, 0, 0, 0, False, True)

                    ' For loans, the overdue amount is instalments times the instalment amount,
                    ' with special cases for projections on a matured or nature 11 account. For
                    ' other base types it is the balance above the drawing limit.
                    If intBaseType = 5 Then
                        If blnProjection = True And datMaturityDate <> #12:00:00 AM# Then
                            If GetBankNature() = 11 Then
                                ' In a projection, a matured nature 11 loan is overdue by its
                                ' whole debit balance; a credit or zero balance gives 0.
                                If datMaturityDate < datWorkingDate Then
                                    If Val(dtAccountNpa.Rows(0).Item("clearbalance") & "") >= 0 Then
                                        drNew("OverdueAmt") = 0
                                    Else
                                        drNew("OverdueAmt") = Math.Abs(Val(dtAccountNpa.Rows(0).Item("clearbalance") & ""))
                                    End If
                                ElseIf Val(dtAccountNpa.Rows(0).Item("paidinstalment") & "") - Val(dtAccountNpa.Rows(0).Item("Dueinstalment") & "") > 0 Then
                                    ' When more instalments are paid than are due, nothing is
                                    ' overdue.
                                    drNew("OverdueAmt") = 0
                                Else
                                    ' The overdue count is raised by one when the first instalment
                                    ' falls on any day other than the 1st of a month.
                                    If blnOverDueInstallment = True And intNoofOverdueInstalment > 0 AndAlso IsDate(dtAccountNpa.Rows(0).Item("FirstInstDate")) Then
                                        If CDate(dtAccountNpa.Rows(0).Item("FirstInstDate")).Day <> 1 Then
                                            intNoofOverdueInstalment = intNoofOverdueInstalment + 1
                                        End If
                                    End If
                                    ' The expected repayment is the debit balance plus (due +
                                    ' projected overdue − current overdue) instalments times the
                                    ' instalment amount. If that falls short of the principal
                                    ' nothing is overdue; otherwise the excess is. Example:
                                    ' principal 120,000, balance −90,000, due 3, paid 2, count 2,
                                    ' instalment 10,000. That gives 3 + (2 − 1) = 4 instalments =
                                    ' 40,000, and 120,000 − 130,000 < 0, so OverdueAmt is 10,000.
                                    If Val(dtAccountNpa.Rows(0).Item("Principle") & "") - (Math.Abs(Val(dtAccountNpa.Rows(0).Item("clearbalance") & "")) + _
                                        (Val(dtAccountNpa.Rows(0).Item("Dueinstalment") & "") + (intNoofOverdueInstalment - _
                                        (Val(dtAccountNpa.Rows(0).Item("Dueinstalment") & "") - Val(dtAccountNpa.Rows(0).Item("paidinstalment") & "")))) * Val(dtAccountNpa.Rows(0).Item("InstalmentAmount") & "")) > 0 Then
                                        drNew("OverdueAmt") = 0
                                    Else
                                        drNew("OverdueAmt") = Math.Abs(Val(dtAccountNpa.Rows(0).Item("Principle") & "") - (Math.Abs(Val(dtAccountNpa.Rows(0).Item("clearbalance") & "")) + _
                                            (Val(dtAccountNpa.Rows(0).Item("Dueinstalment") & "") + (intNoofOverdueInstalment - _
                                            (Val(dtAccountNpa.Rows(0).Item("Dueinstalment") & "") - Val(dtAccountNpa.Rows(0).Item("paidinstalment") & "")))) * Val(dtAccountNpa.Rows(0).Item("InstalmentAmount") & "")))
                                    End If
                                End If
                            Else
                                ' Other natures in a projection with a maturity date add one
                                ' instalment to the overdue count: 2 overdue at 5,000 gives
                                ' 15,000.
                                drNew("OverdueAmt") = (intNoofOverdueInstalment + 1) * IIf(IsDBNull(dtAccountNpa.Rows(0).Item("InstalmentAmount")), 0, dtAccountNpa.Rows(0).Item("InstalmentAmount"))
                            End If
                        Else
                            ' Without projection or a maturity date, the amount is the count times
                            ' the instalment; for example, 3 × 5,000 = 15,000.
                            drNew("OverdueAmt") = (intNoofOverdueInstalment) * IIf(IsDBNull(dtAccountNpa.Rows(0).Item("InstalmentAmount")), 0, dtAccountNpa.Rows(0).Item("InstalmentAmount"))
                        End If
                    Else
                        ' Overdraft-type accounts are overdue by the balance beyond the drawing
                        ' limit: a balance of −55,000 with a limit of 50,000 gives 5,000. Within
                        ' the limit, OverdueAmt is not set.
                        If Math.Abs(dtAccountNpa.Rows(0).Item("clearbalance")) > dblDP Then
                            drNew("OverdueAmt") = Math.Abs(dtAccountNpa.Rows(0).Item("clearbalance")) - dblDP
                        End If
                    End If
                    objLimit = Nothing

                    drNew("Operator") = pOpr
                    drNew("Status") = 1
                    drNew("IsReversed") = 0
                    objNPAAcMasterProj.InsertUpdateRecordForProjection(dtNPAAcMaster)
                End If

                If blnProjection = False Then
                    ' Provisions are posted only outside projection. One biNPAProvisionMaster
                    ' object is filled and inserted up to three times: NpaNature 1 for interest, 2
                    ' for principal and 3 for the unsecured part.
                    objNPAProvisionMaster = New biNPAProvisionMaster
                    ' The interest provision is the pending interest times the interest rate:
                    ' 10,000 at 10 gives 1,000.00. A zero rate or no pending interest skips the
                    ' insert.
                    If (dblInterestAmount * dblIntProvRate / 100) > 0 Then
                        With objNPAProvisionMaster
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intAcCode
                            .NPASubCode = intAcSubCode
                            .BaseAmount = dblInterestAmount
                            .ProvisionRate = dblIntProvRate
                            ' Format rounds to two decimals before the value reaches Provision.
                            ' dblProvisionForNatureOne takes the stored value for the voucher
                            ' checks below.
                            .Provision = Format(dblInterestAmount * dblIntProvRate / 100, "0.00")
                            .NpaNature = 1
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = 1
                            .IsReversed = 0
                            .ToGenerateVoucher = 1
                            dblProvisionForNatureOne = .Provision
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If

                    ' shtPrinProvOn is the value read from the last parameter row examined by the
                    ' last reason loop that ran. A value of 1 splits the principal into secured
                    ' and unsecured parts.
                    If shtPrinProvOn = 1 Then
                        dblTotalSecurity = objDNpa.GetTotalSecurityAmount(pAcno, pWorkingDate) 'TO GET TOTAL SECURITY AMOUNT OF A ACCOUNT NUMBER
                        ' The unsecured part is the debit balance beyond the securities, less
                        ' pending interest except for MHC, and it never goes below 0. A credit
                        ' balance or full cover leaves it at 0. Example: balance −150,000,
                        ' security 100,000 and interest 10,000 give 40,000, or 50,000 for MHC.
                        If Math.Abs(dblClearBalance) > Math.Abs(dblTotalSecurity) And dblClearBalance < 0 Then
                            If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MHC" Then
                                dblUnSecAmtProv = Math.Abs(dblClearBalance) - Math.Abs(dblTotalSecurity)
                            Else
                                dblUnSecAmtProv = Math.Abs(dblClearBalance) - Math.Abs(dblTotalSecurity) - dblInterestAmount
                            End If
                            If dblUnSecAmtProv < 0 Then
                                dblUnSecAmtProv = 0
                            End If
                        End If
                        ' The secured base removes the unsecured part and the interest. With the
                        ' figures above, 150,000 − 40,000 − 10,000 = 100,000, so a principal rate
                        ' of 15 gives 15,000.00.
                        dblBaseAmount = Math.Abs(dblClearBalance) - dblUnSecAmtProv - dblInterestAmount 'GIVE TOTAL PRINCIPLE BALANCE MINUS UNSECURED AMOUNT MINUS INTEREST BALANCE
                        If (dblBaseAmount * dblPrinProvRate / 100) > 0 Then
                            With objNPAProvisionMaster
                                .Acno = pAcno
                                .DateofCalculation = pWorkingDate
                                .NPACode = intAcCode
                                .NPASubCode = intAcSubCode
                                .BaseAmount = dblBaseAmount
                                .ProvisionRate = dblPrinProvRate
                                .Provision = Format(dblBaseAmount * dblPrinProvRate / 100, "0.00")
                                .NpaNature = 2
                                .NetAmount = .Provision
                                .OperatorID = pOpr
                                .Status = 1
                                .IsReversed = 0
                                .ToGenerateVoucher = 1
                                dblProvision = .Provision
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                        ' When the parameter record for the final code is found, its
                        ' UnSecAmtProvRate replaces the unsecured rate chosen by the reason loops.
                        objNPAParameter = New biNPAParameter
                        If objNPAParameter.GetRecordByCode(intAcCode) = True Then
                            dblUnSecAmtProvRate = objNPAParameter.UnSecAmtProvRate
                        End If
                        ' With 40,000 unsecured at a rate of 25 this inserts 10,000.00, and
                        ' dblProvision then holds the principal plus the unsecured provision.
                        If (dblUnSecAmtProv * dblUnSecAmtProvRate / 100) > 0 Then
                            With objNPAProvisionMaster
                                .Acno = pAcno
                                .DateofCalculation = pWorkingDate
                                .NPACode = intAcCode
                                .NPASubCode = intAcSubCode
                                .BaseAmount = dblUnSecAmtProv
                                .ProvisionRate = dblUnSecAmtProvRate
                                .Provision = Format(dblUnSecAmtProv * dblUnSecAmtProvRate / 100, "0.00")
                                .NpaNature = 3
                                .NetAmount = .Provision
                                .OperatorID = pOpr
                                .Status = 1
                                .IsReversed = 0
                                .ToGenerateVoucher = 1
                                dblProvision = dblProvision + .Provision
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    Else
                        ' Without the split, natures 15 and 14 provide on the whole balance and
                        ' other natures on the balance less pending interest. For a balance of
                        ' −100,000, interest of 10,000 and a rate of 10, that gives 10,000 or
                        ' 9,000. BaseAmount stores the signed clear balance here.
                        If GetBankNature() = 15 OrElse GetBankNature() = 14 Then
                            dblProvision = Math.Abs(dblClearBalance) * dblPrinProvRate / 100
                        Else
                            dblProvision = (Math.Abs(dblClearBalance) - dblInterestAmount) * dblPrinProvRate / 100
                        End If
                        If dblProvision > 0 Then
                            With objNPAProvisionMaster
                                .Acno = pAcno
                                .DateofCalculation = pWorkingDate
                                .NPACode = intAcCode
                                .NPASubCode = intAcSubCode
                                .BaseAmount = dblClearBalance
                                .ProvisionRate = dblPrinProvRate
                                .Provision = dblProvision
                                .NpaNature = 2
                                .NetAmount = .Provision
                                .OperatorID = pOpr
                                .Status = 1
                                .IsReversed = 0
                                .ToGenerateVoucher = 1
                                dblProvision = .Provision
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If

                    objAccount = New dAccountMaster
                    ' A row with MarkAcAsNPA 1 forces the interest indicator passed to
                    ' MarkAccountNPA to 3, whatever the row's DrIntIndicator was.
                    If intMarkAcAsNPA = 1 Then
                        intDrIntApp = 3
                    End If
                    ' The account is marked with the final code and sub code, dated either
                    ' datNPADate or the working date; the fourth argument is passed as 0.
                    If blnUpdateActualNPADate = True Then
                        objAccount.MarkAccountNPA(pAcno, intAcCode, datNPADate, 0, intDrIntApp, intAcSubCode) 'Need to be operator id and dn no of that account
                    Else
                        objAccount.MarkAccountNPA(pAcno, intAcCode, pWorkingDate, 0, intDrIntApp, intAcSubCode) 'Need to be operator id and dn no of that account
                    End If

                    objAccount = Nothing
                    ' Provision vouchers covering both totals are generated only when
                    ' bankshortname is MHC.
                    If (dblProvisionForNatureOne > 0 Or dblProvision > 0) AndAlso (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper = "MHC" Then
                        Call GenerateProvVouchers(False, dblProvisionForNatureOne, dblProvision, pAcno, pBranchCode, pWorkingDate, intAcCode, pOpr, pEntryNode, "", "", strCurrencyCode)
                    End If

                    If dblProvisionForNatureOne > 0 Or dblProvision > 0 Then
                        If GetBankNature() = 15 OrElse GetBankNature() = 14 Then
                            ' Natures 15 and 14 obtain an NPA account number through
                            ' GetNPAAccount. When that number is positive, they post provision
                            ' vouchers against it using the principal rate and the absolute
                            ' balance.
                            dblNpaAcno = GetNPAAccount(pAcno, pBranchCode, pWorkingDate, intAcCode, pOpr, pEntryNode, "", "", strCurrencyCode)
                            If dblNpaAcno > 0 Then
                                Call GenerateProvVouchersFORAB(False, dblPrinProvRate, dblProvision, Math.Abs(dblClearBalance), pAcno, pBranchCode, pWorkingDate, intAcCode, pOpr, pEntryNode, "", "", strCurrencyCode, dblNpaAcno)
                            End If
                        End If
                    End If

                    'Revers 7 interest
                    If objINpa.IsReceivableIntReversReq(intAcCode, intSubCode) And (GetBankNature() = 15 OrElse GetBankNature() = 14) Then
                        ' Receivable interest is reversed for natures 15 and 14 when the parameter
                        ' data calls for it for the final code and sub code. This runs whether or
                        ' not any provision was made.
                        Call ReversInt7Voucher(pAcno, pBranchCode, pWorkingDate, intAcCode, pOpr, pEntryNode, "", "", strCurrencyCode)
                    End If

                Else
                    objAccount = New dAccountMaster
                    ' A projection only records the projected code against the account. This path
                    ' writes no provisions and does not call MarkAccountNPA.
                    objAccount.MarkAccountNPAProjected(pAcno, intAcCode)
                    objAccount = Nothing
                End If

                ' Reaching this point means the account was classified. When the condition above
                ' fails, the function ends without setting its result and so returns False.
                NPAIdentificationForNonNPAWithAcType = True
                Exit Function
            End If 'conditions met Check

        Catch ex As Exception
            ' Any exception is rethrown wrapped by LANVOVEXError with the method name and
            ' g_modName; pOutError is not set for these failures.
            Throw LANVOVEXError(ex, "NPAIdentificationForNonNPAWithAcType", g_modName)
        Finally
            ' These references are cleared whether the function returns normally, exits early or
            ' throws.
            objNPAParameter = Nothing
            objDa = Nothing
            objNPAAcMaster = Nothing
            objNPAProvisionMaster = Nothing
            objDInt = Nothing
            objDNpa = Nothing
            objINpa = Nothing
            objAccount = Nothing
            objLimit = Nothing
        End Try

    End Function

End Class
