' Posts interest to the in-memory deposit record, either when interest is applied or when it is
' provisioned, and offers two helpers that read the last credit-interest application date and the
' total interest applied to an account. UpdateDepositMst only changes objDeposit and reads
' objAcType, vblnIsCalledFromDayBegin and getBankNature, so those must be loaded before it is
' called and the record saved afterwards. Each method rethrows any exception through
' basGen.LANVOVEXError, tagged with its own name and g_modName.
Option Strict Off
Option Explicit On

Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon

    ''' <summary>
    ''' pApplyOrProv chooses between the Applied and Provision branches, and any other value leaves
    ''' objDeposit untouched. Interest, fiscal and TDS figures are added to the running totals, so
    ''' calling twice for the same period counts the amount twice.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal PDate As Date, ByVal pIntAmt As Decimal, ByVal pApplyOrProv As Byte, Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0, Optional ByVal pNewMatAmt As Decimal = 0, Optional ByVal pCurIntPaid As Decimal = 0) As Boolean
        Try

            If pApplyOrProv = enmIntApplyOrProv.Applied Then
                With objDeposit

                    .InterestAmount = CDec(.InterestAmount + pIntAmt)        'Updating Deposit Record
                    ' The provision date never passes maturity. For example, PDate 15-Jul with
                    ' maturity 30-Jun stores 30-Jun.
                    If PDate > .MaturityDate Then
                        .ProvisionDate = .MaturityDate
                    Else
                        .ProvisionDate = PDate
                    End If
                    .AccumulateInterest = CDec(.AccumulateInterest + pIntAmt)
                    ' Accounts with InterestIndicator 1 skip the paid-interest total and its date.
                    If .InterestIndicator <> 1 Then
                        .InterestPaid = .InterestPaid + pCurIntPaid
                        .InterestPaidDate = .ProvisionDate
                    End If

                    .FiscalAmount = CDec(.FiscalAmount + pIntAmt)

                    ' TaxAmount keeps only this run's TDS, while the cumulative, yearly and
                    ' received totals add it.
                    If pIsTDSApply = True Then
                        .TaxAmount = pTDSAmt
                        .CummulativeTax = CDec(.CummulativeTax + pTDSAmt)
                        .YearlyTax = CDec(.YearlyTax + pTDSAmt)
                        .TDSReceived = CDec(.TDSReceived + pTDSAmt)
                    End If
                    .TdsMaturity = CDec(.TdsMaturity + pNewMatAmt)

                    ' The next due date is 1, 3, 6 or 12 months after PDate for frequencies 1 to
                    ' 4, and one day after for 5. Any other frequency keeps the previous due date.
                    If .InterestFrequency = 1 Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 1, PDate)
                    ElseIf .InterestFrequency = 2 Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 3, PDate)
                    ElseIf .InterestFrequency = 3 Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 6, PDate)
                    ElseIf .InterestFrequency = 4 Then
                        .ProvisionDueDate = DateAdd(DateInterval.Month, 12, PDate)
                    ElseIf .InterestFrequency = 5 Then
                        .ProvisionDueDate = DateAdd(DateInterval.Day, 1, PDate)
                    End If


                    ' Non-daily schedules snap to the end of the month only when the account type
                    ' has IntOnPartyQtr 0 or CummulativeNoncummulative 1. February in a year
                    ' divisible by 4 gets day 29, and other months get LDay of the month. For
                    ' example, frequency 1 from 10-Jan-2024 gives 10-Feb-2024, which becomes
                    ' 29-Feb-2024.
                    If .InterestFrequency <> 5 AndAlso (objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1) Then
                        If Month(.ProvisionDueDate) = 2 And (Year(.ProvisionDueDate) Mod 4 = 0) Then
                            .ProvisionDueDate = New Date(Year(.ProvisionDueDate), CType(.ProvisionDueDate, Date).Month, 29)
                        Else
                            .ProvisionDueDate = New Date(Year(.ProvisionDueDate), CType(.ProvisionDueDate, Date).Month, LDay(CType(.ProvisionDueDate, Date).Month))
                        End If
                    End If
                    ' The due date is capped at maturity, so the last period ends on the maturity
                    ' date.
                    If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then .ProvisionDueDate = .MaturityDate

                End With
            ElseIf pApplyOrProv = enmIntApplyOrProv.Provision Then
                With objDeposit
                    ' At day begin a provision is booked like an application and the pending
                    ' InterestProvision is cleared. Otherwise only the pending amount is recorded.
                    If vblnIsCalledFromDayBegin Then

                        .InterestAmount = CDec(.InterestAmount + pIntAmt)        'Updating Deposit Record
                        .ProvisionDate = PDate
                        .AccumulateInterest = CDec(.AccumulateInterest + pIntAmt)
                        .FiscalAmount = CDec(.FiscalAmount + pIntAmt)
                        If .InterestIndicator <> 1 Then
                            .InterestPaid = .InterestPaid + pCurIntPaid
                        End If

                        If pIsTDSApply = True Then
                            .TaxAmount = pTDSAmt
                            .CummulativeTax = CDec(.CummulativeTax + pTDSAmt)
                            .YearlyTax = CDec(.YearlyTax + pTDSAmt)
                            .TDSReceived = CDec(.TDSReceived + pTDSAmt)
                        End If
                        .TdsMaturity = CDec(.TdsMaturity + pNewMatAmt)

                        .ProvisionDate = PDate
                        .InterestProvision = 0

                        If .InterestFrequency = 1 Then
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 1, PDate)
                        ElseIf .InterestFrequency = 2 Then
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 3, PDate)
                        ElseIf .InterestFrequency = 3 Then
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 6, PDate)
                        ElseIf .InterestFrequency = 4 Then
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 12, PDate)
                        ElseIf .InterestFrequency = 5 Then
                            .ProvisionDueDate = DateAdd(DateInterval.Day, 1, PDate)
                        End If


                        ' Unlike the Applied branch, this snap to month end does not depend on the
                        ' account-type flags.
                        If .InterestFrequency <> 5 Then
                            If Month(.ProvisionDueDate) = 2 And (Year(.ProvisionDueDate) Mod 4 = 0) Then
                                .ProvisionDueDate = New Date(Year(.ProvisionDueDate), CType(.ProvisionDueDate, Date).Month, 29)
                            Else
                                .ProvisionDueDate = New Date(Year(.ProvisionDueDate), CType(.ProvisionDueDate, Date).Month, LDay(CType(.ProvisionDueDate, Date).Month))
                            End If
                        End If
                        If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then .ProvisionDueDate = .MaturityDate
                    Else
                        ' The pending provision replaces the earlier value rather than adding to
                        ' it.
                        .InterestProvision = pIntAmt

                    End If
                    ' This runs in both provision paths, so EnticipatedInterest holds only the
                    ' latest amount.
                    If getBankNature = BankNatureEnum.Nationalised Then
                        .EnticipatedInterest = pIntAmt
                    End If

                End With
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateDepositMst", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Under Option Strict Off there is no declared return type, so the Date comes back as Object.
    ''' The date is the account master's CrInterestApplDate, or the opening date when that field is
    ''' DBNull or not a valid date.
    ''' </summary>
    Private Function GetLastIntProvApplyDate(ByVal pAcNo As Integer)
        Try
            Dim objAc As bAccounts
            objAc = New bAccounts
            objAc = New bAccounts
            objAc.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            If IsDBNull(objAc.AccountMaster.CrInterestApplDate) Or Not IsDate(objAc.AccountMaster.CrInterestApplDate) Then
                Return CDate(objAc.OpeningDate)
            Else
                Return CDate(objAc.AccountMaster.CrInterestApplDate)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetLastIntProvApplyDate", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The sum comes from dDepositmaster.GetTotalIntAppliedInAcNo and is passed through unchanged.
    ''' </summary>
    Private Function GetTotalIntAppliedInAcNo(ByVal pAcNo As Double) As Decimal
        Dim objDepoMst As New Solroza.Banking.CBS.CBSData.dDepositmaster
        Try
            objDepoMst = New Solroza.Banking.CBS.CBSData.dDepositmaster
            Dim TotalIntAmount As Decimal = objDepoMst.GetTotalIntAppliedInAcNo(pAcNo, False)
            Return TotalIntAmount
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTotalIntAppliedInAcNo", g_modName)
        Finally
            ' The data-layer reference is released whether the call succeeds or throws.
            objDepoMst = Nothing
        End Try

    End Function


End Class
