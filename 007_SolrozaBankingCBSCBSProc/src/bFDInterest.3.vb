' Keeps the in-memory deposit record `objDeposit` in step when interest is applied to a deposit or
' provisioned for it. It also offers two lookups: when an account last had credit interest
' applied, and how much interest has been applied to an account. `UpdateDepositMst` reads the
' class-level `objAcType` and `vblnIsCalledFromDayBegin` and changes fields of `objDeposit`;
' nothing here saves those fields. So `objDeposit` must already be loaded before the call, and the
' record has to be written afterwards.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports iCBSEnums.Deposit.Interest
Imports Constants.ParameterInfo
Imports Solroza.Banking.Accounts.Accounts.bConstants
Imports Solroza.Banking.Accounts.Accounts.bParameterInfo.ParameterSavingGroups
Imports Solroza.Banking.Accounts.Accounts.bParameterInfo
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSCommon
Imports System.Transactions

Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDInterest
    Inherits BusinessCommon

    ''' <summary>
    ''' `pApplyOrProv` 1 applies interest and 2 provisions it; any other value changes nothing. The
    ''' TDS amounts are used only when `pIsTDSApply` is True, while `pNewMatAmt` is always added to
    ''' `TdsMaturity`.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal PDate As Date, ByVal pIntAmt As Decimal, _
                                    ByVal pApplyOrProv As Byte, _
                                    Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0, _
                                    Optional ByVal pNewMatAmt As Decimal = 0, Optional ByVal pCurIntPaid As Decimal = 0,
                                    Optional ByVal pTDSRecoverable As Decimal = 0) As Boolean
        Try
            With objDeposit
                If pApplyOrProv = 1 Then 'Apply Interest
                    .InterestAmount += pIntAmt
                    ' Caps the provision date at maturity; for example, `PDate` 15 Apr with
                    ' maturity 10 Apr stores 10 Apr.
                    If PDate > .MaturityDate Then
                        .ProvisionDate = .MaturityDate
                    Else
                        .ProvisionDate = PDate
                    End If
                    .AccumulateInterest += pIntAmt
                    ' Paid interest and its date advance only when `InterestIndicator` is not 1.
                    If .InterestIndicator <> 1 Then
                        .InterestPaid += pCurIntPaid
                        .InterestPaidDate = .ProvisionDate
                    End If
                    .FiscalAmount += pIntAmt
                    If pIsTDSApply = True Then
                        .TaxAmount = pTDSAmt
                        ' `TaxAmount` keeps only this run's TDS, while the cumulative tax nets off
                        ' the recoverable part; for example, 100 + 50 - 20 gives 130.
                        .CummulativeTax = .CummulativeTax + pTDSAmt - pTDSRecoverable
                        .YearlyTax += pTDSAmt
                        .TDSReceived += pTDSAmt
                        .TDSRecoverable = pTDSRecoverable
                    End If
                    .TdsMaturity += pNewMatAmt

                    ' The next due date is `PDate` plus 1, 3, 6 or 12 months by frequency, or
                    ' maturity for frequency 5. Any other frequency leaves the due date unchanged.
                    If .InterestFrequency = 1 Then 'Monthly
                        .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1, PDate)
                    ElseIf .InterestFrequency = 2 Then 'Quaterly
                        .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 3, PDate)
                    ElseIf .InterestFrequency = 3 Then 'Half-Yearly
                        .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 6, PDate)
                    ElseIf .InterestFrequency = 4 Then 'Yearly
                        .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 12, PDate)
                    ElseIf .InterestFrequency = 5 Then 'maturity
                        .ProvisionDueDate = .MaturityDate
                    End If

                    ' When interest is not paid on the party's quarter, or the type flag is 1, the
                    ' due date moves to the day `LDay` gives for its month. February of a year
                    ' divisible by 4 gets day 29; for example, 10 Jan 2024 monthly becomes 10 Feb
                    ' 2024 and then 29 Feb 2024.
                    If .InterestFrequency <> 5 Then
                        If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                            If Month(.ProvisionDueDate) = 2 And Year(.ProvisionDueDate) Mod 4 = 0 Then
                                .ProvisionDueDate = New Date(Year(.ProvisionDueDate), Month(.ProvisionDueDate), 29)
                            Else
                                .ProvisionDueDate = New Date(Year(.ProvisionDueDate), Month(.ProvisionDueDate), LDay(Month(.ProvisionDueDate)))
                            End If
                        End If
                    End If
                    'provision due date must be less or equal maturity date
                    If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then .ProvisionDueDate = .MaturityDate
                ElseIf pApplyOrProv = 2 Then 'Interest Provision
                    ' From day begin the provision is folded into the totals; otherwise only
                    ' the pending provision is stored (InterestProvision), which the next run
                    ' reverses.
                    If vblnIsCalledFromDayBegin Then
                        ' At day begin, provision is posted like applied interest and the pending
                        ' `InterestProvision` is cleared. Unlike the apply branch, `ProvisionDate`
                        ' here is `PDate` itself with no maturity cap, and `InterestPaidDate` is
                        ' not touched.
                        .InterestAmount += pIntAmt
                        .ProvisionDate = PDate
                        .AccumulateInterest += pIntAmt
                        .FiscalAmount += pIntAmt
                        If .InterestIndicator <> 1 Then
                            .InterestPaid += pCurIntPaid
                        End If
                        If pIsTDSApply = True Then
                            .TaxAmount = pTDSAmt
                            .CummulativeTax = .CummulativeTax + pTDSAmt - pTDSRecoverable
                            .YearlyTax += pTDSAmt
                            .TDSReceived += pTDSAmt
                            .TDSRecoverable = pTDSRecoverable
                        End If
                        .TdsMaturity += pNewMatAmt
                        .ProvisionDate = PDate
                        .InterestProvision = 0

                        If .InterestFrequency = 1 Then 'Monthly
                            .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1, PDate)
                        ElseIf .InterestFrequency = 2 Then 'Quaterly
                            .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 3, PDate)
                        ElseIf .InterestFrequency = 3 Then 'Half-Yearly
                            .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 6, PDate)
                        ElseIf .InterestFrequency = 4 Then 'Yearly
                            .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 12, PDate)
                        ElseIf .InterestFrequency = 5 Then 'maturity
                            ' For maturity frequency the due date is the next day, so provision
                            ' runs daily; for example, 5 Mar becomes 6 Mar, then the maturity cap
                            ' below applies.
                            .ProvisionDueDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, PDate)
                        End If

                        If .InterestFrequency <> 5 Then
                            If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                                If Month(.ProvisionDueDate) = 2 And Year(.ProvisionDueDate) Mod 4 = 0 Then
                                    .ProvisionDueDate = New Date(Year(.ProvisionDueDate), Month(.ProvisionDueDate), 29)
                                Else
                                    .ProvisionDueDate = New Date(Year(.ProvisionDueDate), Month(.ProvisionDueDate), LDay(Month(.ProvisionDueDate)))
                                End If
                            End If
                        End If

                        If CDate(.ProvisionDueDate) > CDate(.MaturityDate) Then .ProvisionDueDate = .MaturityDate
                    Else
                        ' Outside day begin, only the pending amount is stored, and it replaces
                        ' any earlier value rather than adding to it.
                        .InterestProvision = pIntAmt
                    End If

                    ' For bank nature 10, anticipated interest holds this provision amount in both
                    ' provision paths.
                    If GetBankNature() = 10 Then
                        .EnticipatedInterest = pIntAmt

                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are rethrown wrapped with the method name and module name.
            Throw LANVOVEXError(ex, "UpdateDepositMst", g_modName)
        End Try


    End Function


    ''' <summary>
    ''' Returns a Date inside an Object. It uses the account master's credit-interest application
    ''' date, or the account's opening date when that value is DBNull or not a date.
    ''' </summary>
    Private Function GetLastIntProvApplyDate(ByVal pAcNo As Integer) As Object
        Try
            Dim objAccounts As bAccounts
            objAccounts = New bAccounts
            objAccounts = New bAccounts
            ' Loads the account so that both `AccountMaster` and `OpeningDate` can be read.
            objAccounts.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            If IsDBNull(objAccounts.AccountMaster.CrInterestApplDate) Or Not IsDate(objAccounts.AccountMaster.CrInterestApplDate) Then
                Return CDate(objAccounts.OpeningDate)
            Else
                Return CDate(objAccounts.AccountMaster.CrInterestApplDate)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastIntProvApplyDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Hands the work to `dDepositmaster`, passing `blnCalTDS` through unchanged; the account
    ''' number arrives as a Double.
    ''' </summary>
    Private Function GetTotalIntAppliedInAcNo(ByVal pAcNo As Double, Optional ByVal blnCalTDS As Boolean = False) As Decimal
        Dim objDeposit As New dDepositmaster
        Try
            objDeposit = New dDepositmaster
            GetTotalIntAppliedInAcNo = objDeposit.GetTotalIntAppliedInAcNo(pAcNo, blnCalTDS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalIntAppliedInAcNo", g_modName)
        Finally
            ' Clears the data object reference whether or not the query failed.
            objDeposit = Nothing
        End Try
    End Function

End Class
