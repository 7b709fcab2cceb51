' Validates the limit entry held in this object's properties and fills description fields for its
' coded values. isValidGeneral runs the checks in a fixed order: branch and working date, amount,
' the sanction, effective and renewal dates, then either the bulk-opening cap or the account-based
' TOD, per-account and joint-member limit rules. Every failed rule appends a message ending in "|"
' to ErrorStr, so the caller can split the messages. FillStatisticsDescr and GetBankCrTitle are
' helpers that isValidGeneral calls at the end to set the description properties.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.ClsCommon
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bLimitAccount
    Inherits BusinessCommon
    'local variable(s) to hold property value(s)


    Private Function isValidGeneral() As Boolean
        ' LimitAc is either the account already held in mvarAccounts or one loaded here. The
        ' Finally block disposes it only in the second case, so a shared account object stays
        ' usable by whoever supplied it.
        Dim LimitAc As bAccounts
        Dim objLoanImp1 As dLoanAccountTypePara
        Try
            Dim AcLimit, TotLimit, AmountTotalLimit, PresentlyAvailableAmount As Decimal
            Dim ObjAcLimit As bLimitAccount
            Dim strIssueDate As Object
            ' Starts true. Each failed check sets it False but lets validation continue, so one
            ' call collects every message instead of stopping at the first.
            isValidGeneral = True
            Dim objBank As dBankParameters
            Dim objDlimitAccount As dLimitAccount
            '.................Checking of working Date...........
            Dim RateOfIntForTOD As Double
            Dim TotalLimitNoOfMember As Integer
            Dim PerTODlimit As Decimal
            Dim objbTODEntryParameter As bTODEntryParameter

            Dim objAccType As bAccountTypeBr

            strIssueDate = ""


            ' A zero branch returns at once and replaces ErrorStr rather than appending to it,
            ' because the later date rules depend on the branch working date. A negative code
            ' skips the lookup and leaves strIssueDate as an empty string.
            If BranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0969") & "|"
                isValidGeneral = False
                Exit Function
            ElseIf BranchCode > 0 Then
                ' The branch working date is the upper bound for the effective dates and the as-of
                ' date for the TOD total-limit figures.
                strIssueDate = FetchWorkingDate(BranchCode)
                If IsDateNull(strIssueDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0221") & "|"
                    isValidGeneral = False
                End If

            End If

            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0970") & "|"
                isValidGeneral = False
            End If
            '..________________check for Sanction Date.............
            If IsDateNull(SanctionDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0971") & "|"
                isValidGeneral = False
            End If
            If IsDateNull(EffectiveDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0972") & "|"
                isValidGeneral = False
            End If
            ' This comparison runs only when both dates are present, since a missing date has
            ' already produced its own message above.
            If Not IsDateNull(EffectiveDate) Then
                If Not IsDateNull(strIssueDate) Then
                    If CDate(EffectiveDate) > CDate(strIssueDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0973") & "|"
                        isValidGeneral = False
                    End If
                End If
            End If

            '..________________check for Renewal Date.............
            If IsDateNull(RenewalDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0974") & "|"
                isValidGeneral = False
            End If
            ' The renewal date may equal the effective date. Only a strictly earlier renewal date
            ' fails.
            If Not IsDateNull(RenewalDate) Then
                If Not IsDateNull(EffectiveDate) Then
                    If CDate(RenewalDate) < CDate(EffectiveDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0975") & "|"
                        isValidGeneral = False
                    End If
                End If
            End If

            If IsDateNull(DocEffectiveDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0976") & "|"
                isValidGeneral = False
            End If
            If Not IsDateNull(DocEffectiveDate) Then
                If Not IsDateNull(strIssueDate) Then
                    If CDate(DocEffectiveDate) > CDate(strIssueDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0977") & "|"
                        isValidGeneral = False
                    End If
                End If
            End If

            If IsDateNull(DocRenewalDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0978") & "|"
                isValidGeneral = False
            End If

            ' This follows the same pattern for the document dates: the document effective date
            ' must not fall after the document renewal date.
            If Not IsDateNull(DocRenewalDate) Then
                If Not IsDateNull(DocEffectiveDate) Then
                    If CDate(DocEffectiveDate) > CDate(DocRenewalDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0979") & "|"
                        isValidGeneral = False
                    End If
                End If
            End If

            ' This compares the document renewal date against the limit's effective date, reading
            ' the backing fields directly.
            If Not IsDateNull(mvarDocRenewalDate) Then
                If Not IsDateNull(mvarEffectiveDate) AndAlso CDate(mvarDocRenewalDate) < CDate(mvarEffectiveDate) Then
                    isValidGeneral = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0980") & "|"
                End If
            End If
            ' In the bulk-opening path only the per-account maximum from
            ' AcTypeMaxLimitAllowedPerAc is checked. The early Exit Function then skips the
            ' account load, the TOD, per-account and joint limit rules, and the description
            ' lookups below. The Finally block still runs.
            If blnFromBulkAcOpen Then
                objAccType = New bAccountTypeBr
                If Amount > AcTypeMaxLimitAllowedPerAc Then
                    isValidGeneral = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0993") & "|"
                End If
                objAccType.Dispose()
                objAccType = Nothing
                Exit Function
            Else
                If Not mvarAccounts Is Nothing Then
                    LimitAc = mvarAccounts
                Else
                    LimitAc = New bAccounts
                    ' The account is loaded by Acno only when the caller has not supplied one
                    ' through mvarAccounts.
                    LimitAc.GetRecord(Acno, Nothing, 0, 0, True, True)
                End If
                Dim varLimitDetailsList As String
                Dim varSplitList As Object
                Dim LimitUsedAmount, LimitLimit, LimitMinimumAmount As Decimal

                '....Entry of TOD Parameter can entry with CA
                objBank = New dBankParameters
                ' The TOD rules apply only when the bank nature code is 11 or 20 and TodAtInt is
                ' 2. Otherwise the whole block is skipped.
                If objBank.GetBankNature = 11 Or objBank.GetBankNature = 20 Then
                    If TodAtInt = 2 Then 'For Overdue
                        If LimitAc.AccountMaster.NPA = 1 Then
                            ErrorStr = ErrorStr & "TOD entry not allowed For NPA Account |"
                            isValidGeneral = False
                        End If
                        objbTODEntryParameter = New bTODEntryParameter
                        ' If no TOD parameter record exists for the account type, the entry is
                        ' rejected outright and none of the TOD rules below run.
                        If objbTODEntryParameter.GetRecord(LimitAc.AcType) Then
                            RateOfIntForTOD = objbTODEntryParameter.TotalLimitPer
                            objDlimitAccount = New dLimitAccount
                            ' The percentage cap is skipped when TotalLimitPer is zero or
                            ' negative, or when no working date was found.
                            If RateOfIntForTOD > 0 AndAlso Not IsDateNull(strIssueDate) Then
                                AmountTotalLimit = GetAcTotalLimit(Acno, CDate(strIssueDate), True)
                                PresentlyAvailableAmount = GetAcTotalLimit(Acno, CDate(strIssueDate), False)
                                ' For example, with 100000 presently available and a rate of 10,
                                ' the cap is 10000. An existing total of 8000 plus a new Amount of
                                ' 3000 gives 11000, which exceeds the cap. With SendForApproval
                                ' set, the breach only adds a warning and isValidGeneral stays
                                ' true.
                                If CDec(PresentlyAvailableAmount) * RateOfIntForTOD / 100 < (AmountTotalLimit + Amount) Then
                                    If SendForApproval Then
                                        WarningMessage = WarningMessage & "TOD entry not allowed more than " & RateOfIntForTOD & " Pecentage of total limit|"
                                    Else
                                        ErrorStr = ErrorStr & "TOD entry not allowed more than " & RateOfIntForTOD & " Pecentage of total limit|"
                                        isValidGeneral = False
                                    End If
                                End If
                            End If

                            ' The month window is inclusive at both ends. With a range from 4 to
                            ' 6, a sanction date in month 4, 5 or 6 is rejected.
                            If Month(CDate(SanctionDate)) >= objbTODEntryParameter.TODNotallowedFromMth And Month(CDate(SanctionDate)) <= objbTODEntryParameter.TODNotAllowedToMth Then
                                ErrorStr = ErrorStr & "TOD entry not allowed Between " & CStr(MonthName(objbTODEntryParameter.TODNotallowedFromMth)) & " and " & CStr(MonthName(objbTODEntryParameter.TODNotAllowedToMth)) & "|"
                                isValidGeneral = False
                            End If

                            ' The day span from EffectiveDate to RenewalDate must lie within
                            ' MidDays and MaxDays inclusive. For example, with 30 and 90, a 20-day
                            ' TOD fails and a 90-day TOD passes.
                            If DateDiff(DateInterval.Day, CDate(EffectiveDate), CDate(RenewalDate)) < objbTODEntryParameter.MidDays Then
                                ErrorStr = ErrorStr & "TOD can not be issue less than " & objbTODEntryParameter.MidDays & " days|"
                                isValidGeneral = False
                            End If
                            If DateDiff(DateInterval.Day, CDate(EffectiveDate), CDate(RenewalDate)) > objbTODEntryParameter.MaxDays Then
                                ErrorStr = ErrorStr & "TOD can not be issue greater than " & objbTODEntryParameter.MaxDays & " days|"
                                isValidGeneral = False
                            End If
                            Dim dtDetailsTODRecord As DataTable
                            ' Only the first row returned is used, read through its renewaldate
                            ' column.
                            dtDetailsTODRecord = GetLastTODRecord(Acno)
                            If dtDetailsTODRecord.Rows.Count > 0 Then
                                ' A new TOD is refused while the previous TOD's renewal date is
                                ' still later than the working date. This is a late-bound
                                ' comparison of the two values.
                                If strIssueDate < dtDetailsTODRecord.Rows(0)("renewaldate") Then
                                    ErrorStr = ErrorStr & "As Issued TOD is not Expiry , New TOD is not allowed." & "|"
                                    isValidGeneral = False
                                End If
                                ' The gap in days from the previous renewal date to the new
                                ' sanction date must be at least PeriodBtwTwoTOD.
                                If DateDiff(DateInterval.Day, CDate(dtDetailsTODRecord.Rows(0)("renewaldate")), CDate(SanctionDate)) < objbTODEntryParameter.PeriodBtwTwoTOD Then
                                    ErrorStr = ErrorStr & "Period between Two TODs " & objbTODEntryParameter.PeriodBtwTwoTOD & " days required" & "|"
                                    isValidGeneral = False
                                End If
                                ' DateDiff by month counts calendar-month boundaries crossed. A
                                ' result of 0 therefore means both dates fall in the same calendar
                                ' month of the same year, however many days apart they are.
                                If DateDiff(DateInterval.Month, CDate(dtDetailsTODRecord.Rows(0)("renewaldate")), CDate(SanctionDate)) = 0 Then
                                    ErrorStr = ErrorStr & "Only One TDO allow in a month." & "|"
                                    isValidGeneral = False
                                End If
                            End If
                        Else
                            ErrorStr = ErrorStr & "Please Set TOD Entry parameter|"
                            isValidGeneral = False
                        End If
                    End If


                End If
                ObjAcLimit = New bLimitAccount
                ' AcLimit is the amount already stored for this Acno and LimitNumber, or 0 when no
                ' such record exists. The Authorised = 2 branches below subtract it, so the stored
                ' amount of this limit is not counted alongside the new Amount.
                If ObjAcLimit.GetRecord(Acno, LimitNumber) Then
                    AcLimit = ObjAcLimit.Amount
                End If
                ' The details string is "^"-separated, and only its first field, the used amount,
                ' is read. An empty string counts as nothing used.
                varLimitDetailsList = GetLimitDetailsList(LimitAc.AcNo, LimitAc.BranchCode, Nothing, False, False, False)
                LimitLimit = LimitAc.AccountTypeBranch.MaxLimitAllowedPerAc
                LimitMinimumAmount = LimitAc.AccountTypeBranch.MinLimitAllowedPerAc

                If varLimitDetailsList <> "" Then
                    varSplitList = Split(varLimitDetailsList, "^")
                    ' Val yields 0 when the field does not start with a number, so a malformed
                    ' field reads as no usage.
                    LimitUsedAmount = CDec(Val(varSplitList(0))) 'LimitUsedAmount
                Else
                    LimitUsedAmount = 0
                End If

                ' For example, with 50000 used, an Amount of 20000 and an AcLimit of 15000, the
                ' figure 55000 is compared against the account type's per-account maximum and
                ' minimum. In any other case the plain sum of 70000 is compared.
                If LimitUsedAmount > 0 And Authorised = 2 Then
                    If (LimitUsedAmount + Amount) - AcLimit > LimitLimit Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0993") & "|"
                    End If
                    If (LimitUsedAmount + Amount) - AcLimit < LimitMinimumAmount Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1438") & "-" & LimitMinimumAmount & "|"
                    End If

                Else
                    If (LimitUsedAmount + Amount) > LimitLimit Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0993") & "-" & LimitLimit & "|"
                    End If
                    If (LimitUsedAmount + Amount) < LimitMinimumAmount Then
                        isValidGeneral = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1438") & "|"
                    End If
                End If
                objLoanImp1 = New dLoanAccountTypePara
                'Table added in individual class (not used in multilimit)
                TotLimit = objLoanImp1.GetTotalJointMemberLimit(Acno, LimitAc.AcType, LimitAc.CurrencyCode, TotalLimitNoOfMember, PerTODlimit)
                If TotLimit > 0 AndAlso PerTODlimit > 0 Then
                    If Authorised = 2 Then
                        If (LimitUsedAmount + Amount) - AcLimit > TotLimit Then
                            isValidGeneral = False
                            ErrorStr = ErrorStr & "Limit amount can not be more than Joint Name limit(" & PerTODlimit & ") * No of Joint (" & TotalLimitNoOfMember & ")|"
                        End If
                    Else
                        If (LimitUsedAmount + Amount) > TotLimit Then
                            isValidGeneral = False
                            ErrorStr = ErrorStr & "Limit amount can not be more than Joint Name limit(" & PerTODlimit & ") * No of Joint (" & TotalLimitNoOfMember & ")|"
                        End If
                    End If
                End If
            End If
            ' Descriptions are refreshed only for positive codes. A zero code leaves the matching
            ' description property as it was.
            If PurposeId > 0 Then PurposeDesc = FillStatisticsDescr(Enums.iEnumClass.spStatictics.LimitPurpose, PurposeId)
            If SchemeID > 0 Then SchemeDesc = FillStatisticsDescr(Enums.iEnumClass.spStatictics.Scheme, SchemeID)
            If IndustryID > 0 Then IndustryDesc = FillStatisticsDescr(Enums.iEnumClass.spStatictics.Industry, IndustryID)
            If LimitNature > 0 Then LimitNatureDesc = FillStatisticsDescr(Enums.iEnumClass.spStatictics.LimitNature, LimitNature)
            If SecurityCode > 0 Then SecurityNatureDesc = FillStatisticsDescr(Enums.iEnumClass.spStatictics.SecurityNature, SecurityCode)
            If CustCreditLineNo > 0 Then
                CreditLineTitle = GetBankCrTitle(Acno, CustCreditLineNo)
            End If

            Exit Function

        Catch ex As Exception
            ' Every exception is wrapped with this method's name and g_modName and then rethrown,
            ' so a failed lookup surfaces to the caller rather than returning False.
            Throw basGen.LANVOVEXError(ex, "IsValidGeneral", g_modName)
        Finally
            ' Only an account created inside this method is disposed. An account supplied through
            ' mvarAccounts is left open for its owner.
            If mvarAccounts Is Nothing Then
                If LimitAc Is Nothing = False Then LimitAc.Dispose()
                LimitAc = Nothing
            End If

            objLoanImp1 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Descr of the statistics record for the given type and code, or an empty string
    ''' when no record matches.
    ''' </summary>
    Private Function FillStatisticsDescr(ByVal intStCode As Enums.iEnumClass.spStatictics, ByVal intCode As Short) As String
        Dim objStat As bStatistics
        Try
            objStat = New bStatistics
            If objStat.GetRecord(intStCode, intCode, Nothing, "") Then
                FillStatisticsDescr = objStat.Descr
            Else
                FillStatisticsDescr = ""
            End If
            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillStatisticsDescr", g_modName)
        Finally
            objStat = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows a chain of lookups: the customer id from the account number, then that customer's
    ''' credit line, then the bank credit line it points to. It returns the bank line's TITLE and,
    ''' as a side effect, sets BankCreditLineCurrency. If the customer id is not positive or either
    ''' lookup fails, it returns Nothing and leaves the currency unchanged.
    ''' </summary>
    Private Function GetBankCrTitle(ByVal dblAcNo As Double, ByVal lgCrLineNo As Integer) As String
        Dim lgCustId As Integer
        Dim objCreditLine As bCustomerCreditLine
        Dim objBCreditLine As bBankCreditLine
        Try
            objCreditLine = New bCustomerCreditLine
            objBCreditLine = New bBankCreditLine
            lgCustId = gCustomerID(dblAcNo)
            If lgCustId > 0 Then
                If objCreditLine.GetRecord(CustCreditLineNo, lgCustId, 0) Then
                    If objBCreditLine.GetRecord(objCreditLine.BankCrLineNo) Then
                        GetBankCrTitle = objBCreditLine.TITLE
                        BankCreditLineCurrency = objBCreditLine.CurrencyCode
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            ' Any failure in the lookup chain is wrapped with this method's name and rethrown, so
            ' it surfaces out of isValidGeneral as well.
            Throw basGen.LANVOVEXError(ex, "GetBankCrTitle", g_modName)
        Finally
            objCreditLine = Nothing
            objBCreditLine = Nothing
        End Try
    End Function

End Class
