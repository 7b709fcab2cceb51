' Validates a loan account's instalment terms and disbursement schedule, and works out the
' instalment amount as it goes. IsValidLoanDetails checks the LoanDetails fields against the
' account type's limits, then sets InstalmentAmount, either as a flat share of principal or with
' slab-rate interest added. For slab interest it uses getSlabRates and GetLoanInterestAmount.
' IsValidDisbursement checks the disbursement schedule's dates and total against drawing power.
' Both report problems by appending "|"-terminated messages to ErrorStr and returning False, and
' wrap any exception through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns False when any check fails but keeps going, so every failing message is collected.
    ''' As a side effect it writes LoanDetails.InstalmentAmount and hands the per-instalment
    ''' interest back through crRtnInterestAmount. When blnForShortAcOpen is True, only slab 1 is
    ''' read, from InterestRates, instead of the rate master.
    ''' </summary>
    Public Function IsValidLoanDetails(ByRef crRtnInterestAmount As Decimal, Optional ByVal blnForShortAcOpen As Boolean = False) As Boolean
        Dim dtLoanMaturityDate As Object
        Dim dtRenewalDate As Object
        Dim pdcmRate As Decimal
        Dim crpdintNoofInst As Short
        Dim pintNoOfInstForTenor As Integer
        Dim crLimitAccount As bLimitAccount
        Dim pintNoOfInst As Integer
        Dim crObjBankPara As dBankParameters
        Dim crObjAccParaLoan As dLoanAccountTypePara
        Dim mdtWorkingDate As Object
        ' Starts as an empty string so the renewal-date checks below can skip comparison when no
        ' limit record was found, as well as when the stored value is DBNull.
        Dim mdtCurrLoanRenewdate As Object = ""
        Dim mblnOkay As Boolean = True

        pintNoOfInst = 0 : pintNoOfInstForTenor = 0
        crObjAccParaLoan = New dLoanAccountTypePara

        Try
            crLimitAccount = New bLimitAccount

            ' The branch working date is the reference for maturity and for the "first instalment
            ' not in the past" check.
            mdtWorkingDate = FetchWorkingDate(BranchCode)

            With LoanDetails
                If .Principle = 0 Then
                    mblnOkay = False
                    ' This first check assigns rather than appends, so any earlier ErrorStr text
                    ' is replaced; every later check appends.
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0080") & "|"
                End If
                If .InstFrequency = 0 Then
                    mblnOkay = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0081") & "|"
                End If
                If .NumberOfInst = 0 Then
                    mblnOkay = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0082") & "|"
                End If

                ' The account-type limit and period checks run only when the account type record
                ' for AcType and CurrencyCode is found.
                Dim crAccountType As New bAccountType
                If crAccountType.GetRecord(AcType, CurrencyCode) Then
                    crObjBankPara = New dBankParameters
                    dtLoanMaturityDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, crAccountType.MaxNoofInst, CDate(mdtWorkingDate))
                    ' Converts the frequency in days to months per instalment. pintNoOfInst is the
                    ' total tenor in months. pintNoOfInstForTenor is the months from the first
                    ' instalment to the last. For example, 90-day frequency with 4 instalments
                    ' gives 12 and 9. Any other frequency leaves both at 0.
                    If .InstFrequency = 30 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 1
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 1
                    ElseIf .InstFrequency = 60 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 2
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 2
                    ElseIf .InstFrequency = 90 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 3
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 3
                    ElseIf .InstFrequency = 120 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 4
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 4
                    ElseIf .InstFrequency = 150 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 5
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 5
                    ElseIf .InstFrequency = 180 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 6
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 6
                    ElseIf .InstFrequency = 210 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 7
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 7
                    ElseIf .InstFrequency = 240 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 8
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 8
                    ElseIf .InstFrequency = 270 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 9
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 9
                    ElseIf .InstFrequency = 360 Then
                        pintNoOfInst = LoanDetails.NumberOfInst * 12
                        pintNoOfInstForTenor = (LoanDetails.NumberOfInst - 1) * 12
                    End If
                    dtLoanMaturityDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, pintNoOfInst, CDate(mdtWorkingDate))

                    ' For bank nature 11 the tenor may not exceed the account type's MaxNoofInst,
                    ' and the last instalment date may not fall after the limit account's renewal
                    ' date.
                    If crObjBankPara.GetBankNature = 11 Then
                        If pintNoOfInst > crAccountType.MaxNoofInst Then
                            mblnOkay = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0156") & crAccountType.MaxNoofInst & "|"
                        End If
                        ' Reads the limit record for this account with the second argument 1. The
                        ' renewal date stays empty if no record exists.
                        If crLimitAccount.GetRecord(AcNo, 1) Then
                            mdtCurrLoanRenewdate = crLimitAccount.RenewalDate
                        End If
                        crLimitAccount = Nothing
                        ' When the first instalment is on a month's last day, the last instalment
                        ' is also moved to its month's last day. For example, the 30th of a 30-day
                        ' month plus one month becomes the 31st. If that day number is greater
                        ' than the renewal date's day, the plain DateAdd result is kept instead.
                        If System.DateTime.DaysInMonth(CDate(LoanDetails.FirstInstDate).Year, CDate(LoanDetails.FirstInstDate).Month) = CDate(LoanDetails.FirstInstDate).Day Then
                            dtRenewalDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, pintNoOfInstForTenor, CDate(LoanDetails.FirstInstDate))
                            dtRenewalDate = DateSerial(CDate(dtRenewalDate).Year, CDate(dtRenewalDate).Month, System.DateTime.DaysInMonth(CDate(dtRenewalDate).Year, CDate(dtRenewalDate).Month) + 0)
                            If Not IsDBNull(mdtCurrLoanRenewdate) AndAlso mdtCurrLoanRenewdate.ToString <> "" AndAlso CDate(dtRenewalDate).Day > CDate(mdtCurrLoanRenewdate).Day Then
                                dtRenewalDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, pintNoOfInstForTenor, CDate(LoanDetails.FirstInstDate))
                            End If
                        Else
                            dtRenewalDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, pintNoOfInstForTenor, CDate(LoanDetails.FirstInstDate))
                        End If
                        ' The comparison runs only when a renewal date was actually found. The
                        ' message is formatted with the computed last instalment date and the
                        ' renewal date.
                        If Not IsDBNull(mdtCurrLoanRenewdate) Then
                            If mdtCurrLoanRenewdate.ToString <> "" Then
                                If CDate(dtRenewalDate) > CDate(mdtCurrLoanRenewdate) Then
                                    mblnOkay = False
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0160"), dtRenewalDate, mdtCurrLoanRenewdate) & "|"
                                End If
                            End If
                        End If
                    End If
                    ' For bank nature 17 the tenor in months must lie between MinNoofInst and
                    ' MaxNoofInst.
                    If crObjBankPara.GetBankNature = 17 Then
                        If pintNoOfInst < crAccountType.MinNoofInst Then
                            mblnOkay = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0161") & crAccountType.MinNoofInst & "|"
                        End If
                        If pintNoOfInst > crAccountType.MaxNoofInst Then
                            mblnOkay = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0156") & crAccountType.MaxNoofInst & "|"
                        End If
                        ''Check period for Gold Loan
                        crObjAccParaLoan = New dLoanAccountTypePara
                        ' For this loan type the first instalment must be no more than 15 days
                        ' after the account opening date.
                        If crObjAccParaLoan.IsGoldMaxplus(AcType, CurrencyCode) Then
                            If DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(OpeningDate), CDate(LoanDetails.FirstInstDate)) > 15 Then
                                mblnOkay = False
                                ErrorStr = ErrorStr & "Loan period should not greater than 15 days |"
                            End If
                        End If
                    End If
                End If

                ' Non-compound-interest loans get a principal-only instalment and skip all
                ' interest work below.
                If AccountType.BankingMethod <> BankingMethodEnum.LoanOnCompoundInterest Then
                    Dim pIntCapPrinc As Decimal
                    Dim pLonIninst As Integer

                    ' An initial payment and a terminal value each take one instalment out of the
                    ' spread. For example, principal 100000 with initial 10000, terminal 10000 and
                    ' 12 instalments gives 80000 / 10 = 8000.
                    pIntCapPrinc = LoanDetails.Principle - LoanDetails.InitialPayment - LoanDetails.TerminalValue
                    pLonIninst = .NumberOfInst
                    If LoanDetails.InitialPayment > 0 AndAlso LoanDetails.TerminalValue > 0 Then
                        pLonIninst = .NumberOfInst - 2
                    ElseIf LoanDetails.InitialPayment > 0 OrElse LoanDetails.TerminalValue > 0 Then
                        pLonIninst = .NumberOfInst - 1
                    End If

                    ' Guards against dividing by zero when the adjusted count is 0, leaving
                    ' InstalmentAmount unchanged.
                    If pLonIninst <> 0 Then
                        .InstalmentAmount = System.Math.Round(pIntCapPrinc / pLonIninst)
                    End If
                    ' Leaves the Try block, so the Finally clean-up still runs and mblnOkay is
                    ' returned with the earlier check results.
                    Exit Try
                ' For compound-interest loans, the principal-only instalment is computed first;
                ' the interest share is added further down.
                ElseIf .NumberOfInst <> 0 Then
                    ' For bank nature 9 with an interest frequency, principal is spread over
                    ' NumberOfInst scaled by the ratio of interest frequency to instalment
                    ' frequency. For example, 12 instalments at 30 days with IntFreq 90 gives 12 /
                    ' (30 / 90) = 36.
                    If getBankNature() = 9 Then

                        If LoanDetails.IntFreq <> 0 Then
                            Dim lonIninst As Integer
                            Try
                                ' With Option Strict Off the Double result is rounded into the
                                ' Integer. A zero InstFrequency makes the divisor infinite or
                                ' invalid, and the conversion throws; the empty Catch then leaves
                                ' lonIninst at 0, so the plain NumberOfInst division is used.
                                lonIninst = .NumberOfInst / (LoanDetails.InstFrequency / LoanDetails.IntFreq)

                            Catch ex As Exception

                            End Try

                            If lonIninst <> 0 Then
                                .InstalmentAmount = System.Math.Round(.Principle / lonIninst)
                            Else
                                .InstalmentAmount = System.Math.Round(.Principle / .NumberOfInst)
                            End If
                        Else
                            .InstalmentAmount = System.Math.Round(.Principle / .NumberOfInst)
                        End If

                    Else
                        .InstalmentAmount = System.Math.Round(.Principle / .NumberOfInst)
                    End If
                    ' Interest is added only for InstallmentType 0 with positive instalment, count
                    ' and principal.
                    If .InstalmentAmount > 0 And .NumberOfInst > 0 And .Principle > 0 And .InstallmentType = 0 Then
                        Dim dblSlab1Amt As Decimal
                        Dim dblSlab2Amt As Decimal
                        Dim dblSlab3Amt As Decimal
                        Dim dblSlab4Amt As Decimal
                        Dim dblSlab5Amt As Decimal
                        Dim dblRateSlab1 As Decimal
                        Dim dblRateslab2 As Decimal
                        Dim dblRateslab3 As Decimal
                        Dim dblRateslab4 As Decimal
                        Dim dblRateslab5 As Decimal
                        Dim dblSlabPrinc As Decimal
                        Dim dblIntAmt As Decimal

                        ' Slab locals start at zero, so any slab that is not loaded stays at zero.
                        If Not blnForShortAcOpen Then
                            getSlabRates(AcNo, dblSlab1Amt, dblSlab2Amt, dblSlab3Amt, dblSlab4Amt, dblSlab5Amt, dblRateSlab1, dblRateslab2, dblRateslab3, dblRateslab4, dblRateslab5, BranchCode)
                        Else
                            dblSlab1Amt = InterestRates.Amount1
                            dblRateSlab1 = InterestRates.Rate1
                        End If

                        ' Principal wholly inside slab 1: interest over all instalments at slab 1
                        ' rate plus the account's PLRRate.
                        If dblSlab1Amt >= .Principle Then
                            pdcmRate = dblRateSlab1 + AccountMaster.PLRRate
                            crpdintNoofInst = .NumberOfInst
                            dblIntAmt = GetLoanInterestAmount(crpdintNoofInst, .Principle, pdcmRate, , _
                                    .InstFrequency)
                        Else
                            ' Otherwise principal is split across slabs. Each slab's portion is
                            ' converted to a number of principal instalments and priced at that
                            ' slab's rate plus PLRRate. For example, principal 100000 over 10
                            ' instalments gives 10000 each; a 60000 slab 1 covers 6 instalments,
                            ' and if the remaining 40000 fits slab 2 it covers 4.
                            crpdintNoofInst = dblSlab1Amt / .InstalmentAmount
                            pdcmRate = dblRateSlab1 + AccountMaster.PLRRate
                            dblIntAmt = GetLoanInterestAmount(crpdintNoofInst, .Principle, _
                                    pdcmRate, , .InstFrequency)

                            ' Each nested level handles the next slab band. If the remaining
                            ' principal fits in the band, the remainder is priced and the descent
                            ' stops; otherwise the whole band is priced and the next band is
                            ' tried. With only slab 1 loaded, the later bands give zero or
                            ' negative counts, for which GetLoanInterestAmount adds nothing.
                            dblSlabPrinc = dblSlab2Amt - dblSlab1Amt
                            If (.Principle - dblSlab1Amt) <= dblSlabPrinc Then
                                crpdintNoofInst = ((.Principle - dblSlab1Amt) / .InstalmentAmount)
                                pdcmRate = dblRateslab2 + AccountMaster.PLRRate
                                dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, .Principle, _
                                        pdcmRate, , .InstFrequency)
                            Else
                                crpdintNoofInst = ((dblSlab2Amt - dblSlab1Amt) / .InstalmentAmount)
                                pdcmRate = dblRateslab2 + AccountMaster.PLRRate
                                dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, _
                                                                .Principle, pdcmRate, , .InstFrequency)

                                dblSlabPrinc = dblSlab3Amt - dblSlab2Amt
                                If (.Principle - dblSlab2Amt) <= dblSlabPrinc Then
                                    crpdintNoofInst = ((.Principle - dblSlab2Amt) / .InstalmentAmount)
                                    pdcmRate = dblRateslab3 + AccountMaster.PLRRate
                                    dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, .Principle, _
                                            pdcmRate, , .InstFrequency)
                                Else
                                    crpdintNoofInst = ((dblSlab3Amt - dblSlab2Amt) / .InstalmentAmount)
                                    pdcmRate = dblRateslab3 + AccountMaster.PLRRate
                                    dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, _
                                                                    .Principle, pdcmRate, , .InstFrequency)

                                    dblSlabPrinc = dblSlab4Amt - dblSlab3Amt
                                    If (.Principle - dblSlab3Amt) <= dblSlabPrinc Then
                                        crpdintNoofInst = ((.Principle - dblSlab3Amt) / .InstalmentAmount)
                                        pdcmRate = dblRateslab4 + AccountMaster.PLRRate
                                        dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, .Principle, _
                                                pdcmRate, , .InstFrequency)
                                    Else
                                        crpdintNoofInst = ((dblSlab4Amt - dblSlab3Amt) / .InstalmentAmount)
                                        pdcmRate = dblRateslab4 + AccountMaster.PLRRate
                                        dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, _
                                                                        .Principle, pdcmRate, , .InstFrequency)

                                        dblSlabPrinc = dblSlab5Amt - dblSlab4Amt
                                        If (.Principle - dblSlab4Amt) <= dblSlabPrinc Then
                                            crpdintNoofInst = ((.Principle - dblSlab4Amt) / .InstalmentAmount)
                                            pdcmRate = dblRateslab5 + AccountMaster.PLRRate
                                            dblIntAmt = dblIntAmt + GetLoanInterestAmount(crpdintNoofInst, .Principle, _
                                                    pdcmRate, , .InstFrequency)
                                        End If

                                    End If

                                End If

                            End If
                        End If

                        ' For bank nature 15 the grace period adds simple interest at the last
                        ' slab rate used, on a 360-day year with the rate as a percentage. For
                        ' example, 100000 at 12 for 30 days adds 1000.
                        If getBankNature() = 15 Then
                            If .GracePeriod > 0 Then
                                dblIntAmt = dblIntAmt + ((.Principle * pdcmRate * .GracePeriod) / 36000)
                            End If

                        End If
                        ' The total interest is spread evenly and rounded. The same per-instalment
                        ' figure is returned through crRtnInterestAmount.
                        .InstalmentAmount = .InstalmentAmount + System.Math.Round(dblIntAmt / .NumberOfInst)

                        crRtnInterestAmount = System.Math.Round(dblIntAmt / .NumberOfInst) ''added on 06/02/2013
                        ' A first instalment before the working date fails validation. Only when
                        ' it passes is the maturity warning considered for authorised accounts.
                        If CDate(LoanDetails.FirstInstDate) < CDate(mdtWorkingDate) Then
                            mblnOkay = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0083") & "|"
                        ElseIf Authorised = 1 Then

                            crLimitAccount = New bLimitAccount
                            If crLimitAccount.GetRecord(AcNo, 1) Then
                                mdtCurrLoanRenewdate = crLimitAccount.RenewalDate
                            End If
                            crLimitAccount = Nothing

                            ' Here maturity is the first instalment date plus NumberOfInst times
                            ' the frequency in days. An earlier renewal date only sets WarningMsg
                            ' and does not fail validation.
                            dtLoanMaturityDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, (LoanDetails.NumberOfInst * LoanDetails.InstFrequency), CDate(LoanDetails.FirstInstDate))
                            If Not IsDBNull(mdtCurrLoanRenewdate) AndAlso mdtCurrLoanRenewdate.ToString <> "" Then
                                If CDate(mdtCurrLoanRenewdate) < CDate(dtLoanMaturityDate) Then
                                    WarningMsg = String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0084"), dtLoanMaturityDate, mdtCurrLoanRenewdate)
                                End If
                            End If
                        End If
                    ElseIf (crAccountType.InterestAfterPeriodMonth = 1 And LoanDetails.GracePeriod <> 0) Then
                        ' Runs for accounts whose type has InterestAfterPeriodMonth 1 with a grace
                        ' period, when InstallmentType is 2. It is reached only when
                        ' InstallmentType is not 0 and uses the principal-only InstalmentAmount
                        ' from above for its positivity check.
                        If .InstalmentAmount > 0 And .NumberOfInst > 0 And .Principle > 0 And .InstallmentType = 2 Then
                            Dim dblSlab1Amt As Decimal
                            Dim dblSlab2Amt As Decimal
                            Dim dblSlab3Amt As Decimal
                            Dim dblSlab4Amt As Decimal
                            Dim dblSlab5Amt As Decimal
                            Dim dblRateSlab1 As Decimal
                            Dim dblRateslab2 As Decimal
                            Dim dblRateslab3 As Decimal
                            Dim dblRateslab4 As Decimal
                            Dim dblRateslab5 As Decimal
                            Dim curFirstInstIntAmt As Decimal
                            Dim intDays As Integer

                            If Not blnForShortAcOpen Then
                                getSlabRates(AcNo, dblSlab1Amt, dblSlab2Amt, dblSlab3Amt, dblSlab4Amt, dblSlab5Amt, dblRateSlab1, dblRateslab2, dblRateslab3, dblRateslab4, dblRateslab5, BranchCode)
                            Else
                                dblSlab1Amt = InterestRates.Amount1
                                dblRateSlab1 = InterestRates.Rate1
                            End If

                            If dblSlab1Amt >= .Principle Then
                                pdcmRate = dblRateSlab1 + AccountMaster.PLRRate
                                crpdintNoofInst = .NumberOfInst
                                ' Only when slab 1 covers the whole principal is the instalment
                                ' recomputed; otherwise InstalmentAmount stays principal-only and
                                ' crRtnInterestAmount is untouched.
                                intDays = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(mdtWorkingDate), CDate(.FirstInstDate))
                                ' Interest from the working date to the first instalment uses a
                                ' 365-day year and is rounded to whole units before being added to
                                ' the principal.
                                curFirstInstIntAmt = System.Math.Round(.Principle * ((pdcmRate * intDays) / 36500), 0)
                                ' The periodic rate is the annual percentage times months per
                                ' instalment over 1200. For example, 90 days gives rate / 400. Pmt
                                ' then gives the level instalment that repays principal plus
                                ' first-period interest.
                                .InstalmentAmount = System.Math.Round(System.Math.Abs(Pmt(pdcmRate / (1200 / (.InstFrequency / 30)), _
                                              .NumberOfInst, -(.Principle + curFirstInstIntAmt), 0, DueDate.EndOfPeriod)), 0)
                                ' The returned interest per instalment is total repayments minus
                                ' principal, divided by the instalment count.
                                crRtnInterestAmount = System.Math.Round(((.InstalmentAmount * .NumberOfInst) - .Principle) / .NumberOfInst)
                            End If
                        End If
                    End If
                End If

            End With
            ' Normal exit; the result is whatever the checks left in mblnOkay.
            Exit Try
        Catch ex As Exception
            ' Errors are rethrown wrapped with the method name, so no Boolean is returned on
            ' failure.
            Throw LANVOVEXError(ex, "IsValidLoanDetails", gModuleName)
        Finally
            ' Clears the helper objects on both the normal and the exception path.
            crLimitAccount = Nothing
            crObjBankPara = Nothing
            crObjAccParaLoan = Nothing
        End Try

        Return mblnOkay
    End Function

    ''' <summary>
    ''' Returns the total interest of a level-payment loan of crPrincAmt over intNoofInst periods,
    ''' summing IPmt for periods pFromInst to intNoofInst. Each period's interest is rounded before
    ''' it is added. If intNoofInst is below pFromInst, for example zero or negative, the loop does
    ''' not run and 0 is returned.
    ''' </summary>
    Private Function GetLoanInterestAmount(ByVal intNoofInst As Short, ByVal crPrincAmt As Double, ByVal crRate As Double, Optional ByVal pFromInst As Long = 1, Optional ByVal mintFreq As Integer = 0) As Double
        Dim mdbllInterest As Double
        Dim mIntLoop As Short
        Try
            If mintFreq <> 0 Then
                ' Frequency in days is truncated to whole months, and the monthly divisor of 1200
                ' is divided by them, so 90 days gives a rate divisor of 400. A frequency under 30
                ' days becomes 0 and uses the monthly divisor of 1200.
                mintFreq = Microsoft.VisualBasic.Int(mintFreq / 30)
            End If

            ' At 12 percent with a 90-day frequency the periodic rate is 12 * 3 / 1200 = 0.03.
            For mIntLoop = pFromInst To intNoofInst
                If mintFreq = 0 Then
                    mdbllInterest = mdbllInterest + System.Math.Round(Microsoft.VisualBasic.Financial.IPmt(crRate / 1200, mIntLoop, intNoofInst, -crPrincAmt, 0, DueDate.EndOfPeriod))
                Else
                    mdbllInterest = mdbllInterest + System.Math.Round(Microsoft.VisualBasic.Financial.IPmt(crRate * mintFreq / 1200, mIntLoop, intNoofInst, -crPrincAmt, 0, DueDate.EndOfPeriod))
                End If
            Next mIntLoop
            GetLoanInterestAmount = mdbllInterest
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInterestAmount", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Copies the five slab amounts and rates in force on the branch working date into the ByRef
    ''' arguments. If no rate record is found the arguments are left as the caller passed them. The
    ''' Object return value is never set.
    ''' </summary>
    Private Function getSlabRates(ByVal dblLoanAc As Double, ByRef rtnSlab1Amt As Decimal, ByRef rtnSlab2Amt As Decimal, ByRef rtnSlab3Amt As Decimal, ByRef rtnSlab4Amt As Decimal, ByRef rtnSlab5Amt As Decimal, ByRef rtnRate1 As Decimal, ByRef rtnRate2 As Decimal, ByRef rtnRate3 As Decimal, ByRef rtnRate4 As Decimal, ByRef rtnRate5 As Decimal, ByVal pBranchId As Integer) As Object
        Dim crIntRateMaster As bIntRateMaster
        Dim dtAsOn As Object

        Try
            crIntRateMaster = New bIntRateMaster

            With crIntRateMaster
                dtAsOn = FetchWorkingDate(pBranchId)
                ' The account number is passed as a Double and the rates are looked up as loan
                ' up-to-date rates.
                If .GetRecord(dblLoanAc, InterestRateTypeEnum.LoanUpToDateRates, dtAsOn) Then
                    rtnSlab1Amt = .Amount1
                    rtnSlab2Amt = .Amount2
                    rtnSlab3Amt = .Amount3
                    rtnSlab4Amt = .Amount4
                    rtnSlab5Amt = .Amount5

                    rtnRate1 = .Rate1
                    rtnRate2 = .Rate2
                    rtnRate3 = .Rate3
                    rtnRate4 = .Rate4
                    rtnRate5 = .Rate5
                End If
            End With
            ' Leaves without assigning a return value, so callers can rely only on the ByRef
            ' outputs.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSlabRates", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks that a schedule exists, that dates run strictly forward and not before opening, and
    ''' that the total disbursed does not exceed drawing power. Messages are appended per offending
    ''' item, so one message can repeat.
    ''' </summary>
    Public Function IsValidDisbursement() As Boolean
        Dim curTotDisbAmt As Decimal
        Dim curDrwPower As Decimal

        Dim crLimitAcct As dLimitAccount

        Dim mdtWorkingDate As Object
        Dim i As Short

        Dim mblnOkay As Boolean = True
        Try
            mdtWorkingDate = FetchWorkingDate(BranchCode)

            With LoanDetails.myDisbSchdColl
                ' An empty schedule fails, and the loop and drawing-power check below are skipped.
                If .Count = 0 Then
                    mblnOkay = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0085") & "|"
                End If
                If .Count > 0 Then
                    ' The schedule collection is read with 1-based indexes.
                    For i = 1 To .Count
                        curTotDisbAmt = curTotDisbAmt + .Item(i).DisbAmount
                        ' Bank nature 10 is exempt from the "not before opening date" rule.
                        If getBankNature <> 10 Then
                            If CDate(.Item(i).DisbDate) < CDate(OpeningDate) Then
                                mblnOkay = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0086") & "|"
                            End If
                        End If
                        If i > 1 Then
                            ' Dates must strictly increase. Two disbursements on the same date
                            ' fail this check.
                            If CDate(.Item(i).DisbDate) <= CDate(.Item(i - 1).DisbDate) Then
                                mblnOkay = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0087") & "|"
                            End If
                        End If
                    Next i
                    ' AccountMaster.DrawingPower is used unless ProcessOver is 0. In that case the
                    ' drawing power is fetched for the account through GetDrawingPowerForNewAc.
                    curDrwPower = AccountMaster.DrawingPower
                    If ProcessOver = 1 Then     ' Nothing is there to do

                    ElseIf ProcessOver = 0 Then
                        crLimitAcct = New dLimitAccount

                        curDrwPower = crLimitAcct.GetDrawingPowerForNewAc(AcNo)
                    End If
                    ' The comparison is strict, so a total exactly equal to drawing power passes.
                    If curTotDisbAmt > curDrwPower Then
                        mblnOkay = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0088") & "|"
                    End If
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDisbursement", gModuleName)
        End Try

        Return mblnOkay
    End Function

    ''' <summary>
    ''' Passes straight through to dAccounts, wrapping any exception with this method's name.
    ''' </summary>
    Public Function GetOnlyAcno_NameByCustId(ByVal lngCustId As Integer) As DataTable
        Try
            Dim obData As New dAccounts()
            Return obData.GetOnlyAcno_NameByCustId(lngCustId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyAcno_NameByCustId", gModuleName)
        End Try

    End Function

End Class
