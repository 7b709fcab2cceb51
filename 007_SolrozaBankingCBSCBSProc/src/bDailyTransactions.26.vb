' For a daily transaction of type 23, reads the linked special-transaction record and uses its
' Particulars fields to adjust the account's loan totals, according to VoucherType and CrDr. It
' marks the earlier loan-detail row with Status 1 and inserts a new row keyed to this daily
' transaction. Depending on the voucher, it also updates the repayment and disbursement schedules.
' It reads instance state (TrnType, TrnAuto, TrnDate, BranchCode, VoucherType, CrDr, AcNo, Amount
' and Accounts.LoanDetails), so all of these must be loaded before the call.
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Functions
Imports System

Partial Public Class bDailyTransactions : Inherits BusinessCommon : Implements IDisposable

#Region "Global Variables (Decision Vars) - Properties"

#Region " **************************************************** UPDATING LOAN REVERSAL TRANSACTION *************************************************************"

    ''' <summary>
    ''' Returns True whenever no exception occurs, including when TrnType is not 23 or no special
    ''' record matches, so the result never reports that nothing was done.
    ''' </summary>
    Private Function UpdateLoanReversalTransactions() As Boolean
        Dim TotalDue As Decimal, TotalTrn As Decimal
        Dim attributelist As String, arr As Object
        Dim objSplTrnTables As New bTrnLoanDetails
        Dim schdObj As New bDisbursementSchedule
        Try
            UpdateLoanReversalTransactions = True
            ' MySplTrnObj is replaced on each call, so afterwards it holds the record loaded here.
            MySplTrnObj = New bTrnSpl
            objSplTrnTables = New bTrnLoanDetails : schdObj = New bDisbursementSchedule
            If TrnType = 23 Then
                If MySplTrnObj.GetRecord(TrnAuto, TrnDate, BranchCode) = True Then
                    attributelist = MySplTrnObj.Particulars
                    ' Received vouchers read fields 0 to 2. The other branch also reads fields 3
                    ' to 6 as received principal, charges, penal and interest, so a shorter
                    ' Particulars raises an index error there, which is wrapped and rethrown.
                    arr = Split(attributelist, Chr(28))
                    'Particulars 0-Code, 1-Voucher type,2-Amount
                    If VoucherType = VoucherTypesEnum.InterestReceived Or VoucherType = VoucherTypesEnum.PenaltyReceived Or VoucherType = VoucherTypesEnum.ChargeReceived Then
                        With Accounts.LoanDetails
                            If VoucherType = VoucherTypesEnum.InterestReceived Then
                                ' CrDr alone sets the direction: below 4 the due is reduced,
                                ' otherwise it is increased. For example, DueInterest 500 with
                                ' amount 120 and CrDr 1 becomes 380.
                                If CrDr < 4 Then
                                    .DueInterest -= Val(arr(2))
                                Else
                                    .DueInterest += Val(arr(2))
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.PenaltyReceived Then
                                If CrDr < 4 Then
                                    .DuePenal -= Val(arr(2))
                                Else
                                    .DuePenal += Val(arr(2))
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.ChargeReceived Then
                                If CrDr < 4 Then
                                    .DueCharges -= Val(arr(2))
                                Else
                                    .DueCharges += Val(arr(2))
                                End If
                            End If
                        End With
                        ' The earlier loan entry, keyed by code and voucher type from Particulars,
                        ' is marked Status 1 before the reversal entry is inserted. The insert
                        ' uses a fresh object, so fields not set here keep their defaults.
                        If objSplTrnTables.GetRecord(arr(0), Val(arr(1)), BranchCode) = True Then
                            objSplTrnTables.Status = 1
                            objSplTrnTables.InsertUpdateRecord(DataUpdateEnum.Update)
                            ' Replaced so the insert below does not inherit fields or the Status
                            ' of the row just updated.
                            objSplTrnTables = New bTrnLoanDetails
                        End If
                        ' The outer test admits only three voucher types, so the final Else means
                        ' InterestReceived. The amount lands in the Rec field when CrDr is below 4
                        ' and in the Due field otherwise.
                        With objSplTrnTables
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .TrnDate = TrnDate
                            .DailyAuto = TrnAuto
                            .DuePrinciple = 0
                            If VoucherType = VoucherTypesEnum.ChargeReceived Then
                                If CrDr < 4 Then
                                    .RecCharges = Val(arr(2))
                                Else
                                    .DueCharges = Val(arr(2))
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.PenaltyReceived Then
                                If CrDr < 4 Then
                                    .RecPenal = Val(arr(2))
                                Else
                                    .DuePenal = Val(arr(2))
                                End If
                            Else
                                If CrDr < 4 Then
                                    .RecInterest = Val(arr(2))
                                Else
                                    .DueInterest = Val(arr(2))
                                End If
                            End If
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                        ' Accounts.LoanDetails is saved again after the outer If ends, so this
                        ' path writes it twice.
                        Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                    Else
                        If VoucherType = VoucherTypesEnum.RecoveryCancelAmtPaid Then
                            With Accounts.LoanDetails
                                ' A recovery cancel subtracts the four received parts, then undoes
                                ' the schedule effects using the full Amount.
                                .RecPrinciple -= Val(arr(3))
                                .RecCharges -= Val(arr(4))
                                .RecPenal -= Val(arr(5))
                                .RecInterest -= Val(arr(6))
                                .UnMarkPaidDateInRepaySchd(AcNo, Amount, .InstalmentAmount)
                                schdObj.ReverseUsedAmtInSchd(AcNo, TrnDate, Amount)
                            End With
                        ElseIf VoucherType = VoucherTypesEnum.DueInstalmentPaid Then
                            With Accounts.LoanDetails
                                .RecPrinciple += Val(arr(3))
                                .RecCharges += Val(arr(4))
                                .RecPenal += Val(arr(5))
                                .RecInterest += Val(arr(6))
                                ' The penal part is left out of what is marked paid. For example,
                                ' Amount 1000 with penal 150 marks 850. When penal exceeds Amount,
                                ' no marking happens.
                                If (Amount - Val(arr(5))) >= 0 Then
                                    .MarkPaidDateInRepaySchd(AcNo, Amount - Val(arr(5)), .InstalmentAmount, TrnDate, 0, False)
                                End If
                                schdObj.UpdateUsedAmountInSchd(AcNo, TrnDate, Amount)
                            End With
                        End If
                        If VoucherType = VoucherTypesEnum.DueInstalmentPaid Or VoucherType = VoucherTypesEnum.RecoveryCancelAmtPaid Then
                            ' The zero check keeps the division below from failing.
                            ' InstallmentType 0 compares all four components; any other type
                            ' compares principal only.
                            If Accounts.LoanDetails.InstalmentAmount <> 0 Then
                                If Accounts.LoanDetails.InstallmentType = 0 Then
                                    TotalDue = Accounts.LoanDetails.DuePrinciple + Accounts.LoanDetails.DueInterest + Accounts.LoanDetails.DueCharges + Accounts.LoanDetails.DuePenal
                                    TotalTrn = Accounts.LoanDetails.RecPrinciple + Accounts.LoanDetails.RecInterest + Accounts.LoanDetails.RecCharges + Accounts.LoanDetails.RecPenal
                                Else
                                    TotalDue = Accounts.LoanDetails.DuePrinciple
                                    TotalTrn = Accounts.LoanDetails.RecPrinciple
                                End If
                                ' Both arms equal DueInstalment minus (TotalDue − TotalTrn) /
                                ' InstalmentAmount. For example, DueInstalment 10,
                                ' InstalmentAmount 1000, due 10000 and received 8500 give 8.5;
                                ' received 11000 gives 11.
                                If TotalDue >= TotalTrn Then
                                    Accounts.LoanDetails.PaidInstalment = Accounts.LoanDetails.DueInstalment - ((TotalDue - TotalTrn) / Accounts.LoanDetails.InstalmentAmount)
                                Else
                                    Accounts.LoanDetails.PaidInstalment = Accounts.LoanDetails.DueInstalment + ((TotalTrn - TotalDue) / Accounts.LoanDetails.InstalmentAmount)
                                End If
                            End If
                        End If
                        ' Disbursement vouchers change principal and the disbursement schedule
                        ' only; they skip the PaidInstalment recalculation because they do not
                        ' match the vouchers tested above.
                        If VoucherType = VoucherTypesEnum.PrincipleDisbursed Then
                            With Accounts.LoanDetails
                                .Principle -= Val(arr(2))
                            End With
                            Call ReverseDisbEffectsInSchd(AcNo, Amount)
                        ElseIf VoucherType = VoucherTypesEnum.RecoveryDisbCancel Then
                            With Accounts.LoanDetails
                                .Principle += Val(arr(2))
                                .LastDisbDate = TrnDate
                            End With
                            Call UpdateDisbursementSchedule()
                        End If
                        ' This object is not replaced after the update, so the insert below starts
                        ' from the loaded row's values, Status 1 included, with only the listed
                        ' fields overwritten.
                        If objSplTrnTables.GetRecord(arr(0), Val(arr(1)), BranchCode) = True Then
                            objSplTrnTables.Status = 1
                            objSplTrnTables.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                        With objSplTrnTables
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .TrnDate = TrnDate
                            .DailyAuto = TrnAuto
                            ' Principle is copied only for RecoveryDisbCancel. Every other voucher
                            ' keeps whatever value the object already held.
                            If VoucherType = VoucherTypesEnum.RecoveryDisbCancel Then .Principle = Val(arr(2))
                            .RecPrinciple = Val(arr(3))
                            .RecCharges = Val(arr(4))
                            .RecPenal = Val(arr(5))
                            .RecInterest = Val(arr(6))
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                    ' This final save runs for every matched special record, whichever voucher
                    ' branch was taken.
                    Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If
        Catch exp As Exception
            ' Any failure is wrapped with the method name and g_modName and rethrown, so callers
            ' never see a False result.
            Throw (LANVOVEXError(exp, "UpdateLoanReversalTransactions", g_modName))
        End Try
    End Function

#End Region

#End Region


End Class
