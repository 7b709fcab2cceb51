' Updates the in-memory deposit record held in objDeposit after interest is applied or
' provisioned. It also supplies two lookups used in interest processing: an account's last
' credit-interest application date, and the total interest recorded as applied for an account.
' UpdateDepositMst reads objDeposit and objAcType, which must already be loaded before it is
' called, and changes only in-memory fields without saving them. Each method passes any exception
' through LANVOVEXError with its own name and rethrows it.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    ''' <summary>
    ''' pApplyOrProv selects the mode. A value of 1 adds pIntAmt to the interest totals and moves
    ''' the next due date forward. A value of 2 does the same only when vblnIsCalledFromDayBegin is
    ''' true; otherwise it just records pIntAmt as the pending InterestProvision. Any other value
    ''' leaves objDeposit unchanged.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal PDate As Date, ByVal pIntAmt As Decimal, ByVal pApplyOrProv As Byte, Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0, Optional ByVal pNewMatAmt As Decimal = 0, Optional ByVal pCurIntPaid As Decimal = 0, Optional ByVal pTDSRecoverable As Decimal = 0) As Boolean
        Try
            If pApplyOrProv = 1 Then
                With objDeposit
                    .InterestAmount = .InterestAmount + pIntAmt
                    ' ProvisionDate is capped at maturity, so a run dated after MaturityDate
                    ' records MaturityDate instead.
                    If PDate > .MaturityDate Then
                        .ProvisionDate = .MaturityDate
                    Else
                        .ProvisionDate = PDate
                    End If

                    .AccumulateInterest = .AccumulateInterest + pIntAmt
                    ' InterestPaid grows by pCurIntPaid only when InterestIndicator is not 1.
                    ' InterestPaidDate then follows the capped ProvisionDate.
                    If .InterestIndicator <> 1 Then
                        .InterestPaid = .InterestPaid + pCurIntPaid
                        .InterestPaidDate = .ProvisionDate
                    End If
                    .FiscalAmount = .FiscalAmount + pIntAmt
                    ' TaxAmount and TDSRecoverable are overwritten with this run's figures, while
                    ' the other tax fields accumulate. For example, with pTDSAmt 100 and
                    ' pTDSRecoverable 30, CummulativeTax rises by 70 while YearlyTax and
                    ' TDSReceived each rise by 100.
                    If pIsTDSApply Then
                        .TaxAmount = pTDSAmt
                        .CummulativeTax = .CummulativeTax + pTDSAmt - pTDSRecoverable
                        .YearlyTax = .YearlyTax + pTDSAmt
                        .TDSReceived = .TDSReceived + pTDSAmt
                        .TDSRecoverable = pTDSRecoverable
                    End If
                    .TdsMaturity = .TdsMaturity + pNewMatAmt

                    ' Frequency codes 1 to 4 set the due date 1, 3, 6 or 12 months after PDate,
                    ' and code 5 sets it one day after PDate. Any other code keeps the previous
                    ' ProvisionDueDate.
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
                    If .InterestFrequency <> 5 Then
                        ' For non-daily frequencies, when IntOnPartyQtr is 0 or
                        ' CummulativeNoncummulative is 1, the due date moves to a month-end day.
                        ' For example, 15 Nov 2023 quarterly gives 15 Feb 2024; since 2024 Mod 4
                        ' is 0, it becomes 29 Feb 2024. Other months take the day LDay returns for
                        ' that month number.
                        If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                            If VB.Month(.ProvisionDueDate) = 2 And VB.Year(.ProvisionDueDate) Mod 4 = 0 Then
                                .ProvisionDueDate = New DateTime(VB.Year(.ProvisionDueDate), VB.Month(.ProvisionDueDate), 29)
                            Else
                                .ProvisionDueDate = New DateTime(VB.Year(.ProvisionDueDate), VB.Month(.ProvisionDueDate), LDay(VB.Month(.ProvisionDueDate)))
                            End If
                        End If
                    End If
                    ' The due date never passes MaturityDate, so the final period ends at
                    ' maturity.
                    If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then
                        .ProvisionDueDate = .MaturityDate
                    End If
                End With
            ElseIf pApplyOrProv = 2 Then
                With objDeposit
                    ' The day-begin path repeats the mode 1 updates, with two differences.
                    ' ProvisionDate is set to PDate with no maturity cap, and InterestProvision is
                    ' cleared to 0 because the amount has now been added to the totals.
                    If vblnIsCalledFromDayBegin = True Then
                        .InterestAmount = .InterestAmount + pIntAmt
                        .ProvisionDate = PDate

                        .AccumulateInterest = .AccumulateInterest + pIntAmt
                        .FiscalAmount = .FiscalAmount + pIntAmt
                        If .InterestIndicator <> 1 Then .InterestPaid = .InterestPaid + pCurIntPaid
                        If pIsTDSApply Then
                            .TaxAmount = pTDSAmt
                            .CummulativeTax = .CummulativeTax + pTDSAmt - pTDSRecoverable
                            .YearlyTax = .YearlyTax + pTDSAmt
                            .TDSReceived = .TDSReceived + pTDSAmt
                            .TDSRecoverable = pTDSRecoverable
                        End If
                        .TdsMaturity = .TdsMaturity + pNewMatAmt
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

                        If .InterestFrequency <> 5 Then
                            If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                                If VB.Month(.ProvisionDueDate) = 2 And VB.Year(.ProvisionDueDate) Mod 4 = 0 Then
                                    .ProvisionDueDate = New DateTime(VB.Year(.ProvisionDueDate), VB.Month(.ProvisionDueDate), 29)
                                Else
                                    .ProvisionDueDate = New DateTime(VB.Year(.ProvisionDueDate), VB.Month(.ProvisionDueDate), LDay(VB.Month(.ProvisionDueDate)))
                                End If
                            End If
                        End If
                        If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then
                            .ProvisionDueDate = .MaturityDate
                        End If
                    Else
                        ' Outside day-begin, the provision replaces any earlier InterestProvision
                        ' rather than adding to it. No totals or dates change.
                        .InterestProvision = pIntAmt
                    End If
                    ' When GetBankNature returns 10, pIntAmt is also stored as EnticipatedInterest
                    ' in mode 2, on both the day-begin and non-day-begin paths.
                    If GetBankNature() = 10 Then
                        .EnticipatedInterest = pIntAmt
                    End If

                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMst", g_modName)
        End Try
    End Function

    ' ''Returns appropriate Date Date From ACCOUNT_MASTER
    Private Function GetLastIntProvApplyDate(ByVal pAcNo As Integer) As Object
        Dim objAc As bAccounts
        Try
            objAc = New bAccounts
            objAc = New bAccounts
            ' The account is loaded into objAc, and its AccountMaster supplies the credit-interest
            ' application date.
            objAc.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            ' An account with no usable CrInterestApplDate, either DBNull or not a date, falls
            ' back to its OpeningDate. Interest periods then start from account opening.
            If IsDBNull(objAc.AccountMaster.CrInterestApplDate) Or Not IsDate(objAc.AccountMaster.CrInterestApplDate) Then
                GetLastIntProvApplyDate = CDate(objAc.OpeningDate)
            Else
                GetLastIntProvApplyDate = CDate(objAc.AccountMaster.CrInterestApplDate)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastIntProvApplyDate", g_modName)
        End Try
    End Function

    ' ''For Getting the Total Interest Amount applied that has been stored in the D_DEPOSITMASTER 
    ' ''Table for the field Ca[No starting from 7.
    ' ''Pre-requisites:  Only Account No for which the Interest Amount has to be accumulated
    ' ''Output:          Total Interest Amount that has been accumulated in the Table 
    ' ''For the fields Ca[No starting from 7 for a particular Account No.      
    Private Function GetTotalIntAppliedInAcNo(ByVal pAcNo As Double) As Decimal
        Dim objDepMst As New Solroza.Banking.CBS.CBSData.dDepositmaster
        Try
            objDepMst = New Solroza.Banking.CBS.CBSData.dDepositmaster
            ' The total comes entirely from the data-layer dDepositmaster query for the account,
            ' called with its second argument False. This method adds no calculation of its own.
            Return objDepMst.GetTotalIntAppliedInAcNo(pAcNo, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalIntAppliedInAcNo", g_modName)
        Finally
            objDepMst = Nothing
        End Try
    End Function
    ' ''End of GetTotalIntAppliedInAcNo
End Class
