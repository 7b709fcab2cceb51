Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.CompilerServices
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Configuration

Partial Public Class bNewDate
	Inherits BusinessCommon

    Public Sub RdInstallmentDueDate()
        Dim rsMaster As bDepositMaster
        Dim TmpInt As Integer
        Try
            ' When DBType is 1 the whole due-date update runs in one database call, so the per-row
            ' loop and the Process events never run.
            If objNewDate.DBType = 1 Then
                objNewDate.UpdateRDInstallmentDuedate(WorkingDate)
                Exit Sub
            End If
            rsMain = objNewDate.GetRecordsForRDInstalmentDueDate(WorkingDate)

            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count

            rsMaster = New bDepositMaster

            For i As Integer = 0 To rsMain.Rows.Count - 1
                CurrentRecord = i + 1
                RaiseEvent Process("Processing " & rsMain.Rows(i).Item("AcNo") & "/" & rsMain.Rows(i).Item("DepositNumber"), _
                                  CurrentRecord, TotalRecords)
                ' DoEvents runs on the calling thread between records so the form can repaint and
                ' handle input during a long run.
                For jCtr As Byte = 1 To 3
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Rows whose deposit record cannot be loaded are skipped without raising an error.
                If rsMaster.GetRecord(rsMain.Rows(i).Item("AcNo"), rsMain.Rows(i).Item("DepositNumber"), 0, Nothing, 0, 0) Then
                    With rsMaster
                        ' For daily deposits the next due date is WorkingDate plus one day, not
                        ' the previous due date plus one, and the counter wraps to 1 after 255.
                        If .InstallmentFrequency = 2 Then   'Daily
                            .InstallmentDueDate = DateAdd(DateInterval.Day, 1, WorkingDate)
                            If .DueInstallament < 255 Then .DueInstallament += 1 Else .DueInstallament = 1
                        ElseIf .InstallmentFrequency = 1 Then  'Monthly
                            ' Instalment count is months plus days/30, rounded by CInt to the
                            ' nearest even number on a tie: 12 months 15 days gives 12.5, which
                            ' becomes 12, while 13 months 15 days gives 13.5, which becomes 14.
                            TmpInt = CInt(.PeriodMonth + .PeriodDays / 30)
                            If .DueInstallament < TmpInt Then
                                .DueInstallament += 1
                                .InstallmentDueDate = DateAdd(DateInterval.Month, 1, .InstallmentDueDate)
                            End If
                        ElseIf .InstallmentFrequency = 3 Then  'Quarterly
                            TmpInt = CInt(.PeriodMonth + .PeriodDays / 30)
                            ' Division here is floating point, so 10 instalments allows counts
                            ' below 3.33, that is up to 4 advances.
                            If .DueInstallament < (TmpInt / 3) Then
                                .DueInstallament += 1
                                .InstallmentDueDate = DateAdd(DateInterval.Month, 3, .InstallmentDueDate)
                            End If
                        ElseIf .InstallmentFrequency = 5 Then  'Every two months
                            TmpInt = CInt(.PeriodMonth + .PeriodDays / 30)
                            If .DueInstallament < (TmpInt / 2) Then
                                .DueInstallament += 1
                                .InstallmentDueDate = DateAdd(DateInterval.Month, 2, .InstallmentDueDate)
                            End If
                        End If
                        ' Every record that was found is saved, even when its count has reached
                        ' the limit or its frequency matches no branch.
                        .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.InsertUpdate)
                    End With
                End If
            Next


        Catch ex As Exception
            Throw LANVOVEXError(ex, "RDInstallmentDueDate", gModuleName)
        Finally
            rsMain = Nothing
            rsMaster = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Relies on rsMain, DepNo, Amount, TMonth, Days, deciRate, MaturityDate, MaturityAmount and
    ''' objDaily being set first; any early exit returns False.
    ''' </summary>
    Private Function SaveDeposit(ByVal pRowno As Integer) As Boolean
        Dim rsSB As bAccounts
        Dim rsMaster As bDepositMaster

        Try
            rsSB = New bAccounts
            rsMaster = New bDepositMaster

            ' If the link account is missing, it is opened in the currency of AcNo and then
            ' reloaded; if AcNo is missing too, nothing is saved.
            If rsSB.GetRecord(rsMain.Rows(pRowno).Item("TDLinkAccount"), Nothing, 0, 0, True, True) = False Then
                If rsSB.GetRecord(rsMain.Rows(pRowno).Item("AcNo"), Nothing, 0, 0, True, True) Then
                    If OpenAccounts(rsMain.Rows(pRowno).Item("TDLinkAccount"), rsSB.CurrencyCode) = False Then Exit Function
                    rsSB.GetRecord(rsMain.Rows(pRowno).Item("TDLinkAccount"), Nothing, 0, 0, True, True)

                Else
                    Exit Function
                End If
            End If
            rsSB = Nothing

            With rsMaster
                .BranchCode = rsMain.Rows(pRowno).Item("BranchCode")
                .Acno = rsMain.Rows(pRowno).Item("TDLinkAccount") ' AccountNumber
                .Status = 1 'Deposit Status
                .Scheme = gAccountType(rsMain.Rows(pRowno).Item("TDLinkAccount")) 'Scheme
                .DepositNumber = DepNo ' DepositNumber 'Deposit Number
                .ReceiptNumber = "" 'ReceiptNumber
                .DepositDate = WorkingDate 'DepositDate
                .IncomeTaxCode = 0 'IncomeTaxCode
                .Dicgcfees = 0 'Dicgcfees
                .DepositAmount = Amount 'DepositAmount
                .DepositSource = 0 'DepositSource
                .PeriodMonth = TMonth 'PeriodMonth
                .PeriodDays = Days 'PeriodDay
                .FEAmount = 0 'FEAmount
                .FERate = 0 'FERate
                .PartWithdrawal = 0 'PartWithDrawal
                .PartWithdrawalDate = System.DBNull.Value 'Part DCLosing Date
                .PartWithdrawalTotal = 0 'Part DClosing Number
                .PartWithdrawalDue = 0 'Part DClosing Due
                .PartWithdrawalPaid = 0 'Part DClosing Paid
                .PartWithdrawalTax = 0 'Part DClosing Tax
                .PartWithrawalMaturity = 0 'Part DClosing Maturity
                ' Interest settings and payment mode come from whatever account objDaily.Accounts
                ' currently holds, not from the link account loaded above.
                .InterestIndicator = objDaily.Accounts.AccountType.CummulativeNoncummulative 'InterestIndicator
                .InterestPattern = objDaily.Accounts.AccountTypeBranch.InterestRatePattern 'InterestPattern
                .InterestRate = deciRate 'InterestRate
                .InterestFrequency = objDaily.Accounts.AccountType.InterestRest 'InterestFrequency
                .InterestAmount = 0  'InterestAmount
                .InterestProvision = 0  'InterestProvision
                .InterestPaid = 0  'InterestPaid

                .ProvisionDate = .DepositDate 'Provision Date
                ' TMonth is reused: it held the deposit period, which was already copied to
                ' PeriodMonth, and now holds provision months: 2 gives 3, 3 gives 6, 4 gives 12,
                ' and any other value is used as months itself.
                TMonth = .InterestFrequency 'Months - accordingly these frequencies like monthly.....
                If .InterestFrequency = 2 Then TMonth = 3
                If .InterestFrequency = 3 Then TMonth = 6
                If .InterestFrequency = 4 Then TMonth = 12
                .ProvisionDueDate = DateAdd(DateInterval.Month, TMonth, .ProvisionDate)  'provisiondue date
                ' Provision never falls due after maturity, so a 3-month deposit with yearly
                ' interest gets its maturity date.
                If .ProvisionDueDate > MaturityDate Then .ProvisionDueDate = MaturityDate
                .InterestPaidDate = System.DBNull.Value 'Interest Paid Date
                .InterestReference = 0 'Interest Reference
                .MaturityAmount = MaturityAmount 'Maturity Amount
                .MaturityDate = MaturityDate
                .InstallmentFrequency = 0 'Installment Frequency (Only for Recurring)
                .InstallmentAmount = 0 'Installment Amount (Only for Recurring)
                .DueInstallament = 0 'Due Installment (Only for Recurring)
                .PaidInstallment = 0 'Paid Installment (Only for Recurring)
                .PenalPattern = 0 'Penal Pattern (Only for Recurring)
                .PenalAmount = 0 'Penal Amount (Only for Recurring) 
                .overduedate = System.DBNull.Value 'Over Due Date
                .ClosingAmount = 0 'Closing Amount
                .ClosingDate = System.DBNull.Value 'In nt releted to Closing Date
                .ClosingSource = 0 'In nt releted to Closing Source
                .FERateClosing = 0 'Closing Fe Rate
                .PaymentMode = objDaily.Accounts.OperationMode 'Communication Between Link and PayMent Mode
                .InterestPayment = 0 'Interest Payment
                .Agent = 0 'Agent - It relates to Other Bank
                .TDS = 0 'TD Status
                .CummulativeTax = 0 'CummulativeTax
                .YearlyTax = 0 'Yearly Tax
                .FiscalAmount = 0 'Yearly Fiscal Amount
                .ExcessInterest = 0 'Excess Interest Amount
                .MaturityProvision = 0 'Maturity Provision
                .Product = 0 'Product
                .AccumulateInterest = 0 'Accumulated Interest
                .TdsMaturity = 0 'TDS Maturity
                ' This overwrites the 0 set above, so MaturityProvision keeps the working date as
                ' an OLE Automation date number.
                .MaturityProvision = CDec(WorkingDate.ToOADate) 'MaturityProvision
                .DateOfDeposit = WorkingDate 'Date of Deposti
                .OriginalDepoDate = System.DBNull.Value 'Original DepositDate for Return Deposit,Auto closing after Withdrawal
                .OriginalReceiptNo = "" 'Original Receipt For Return Deposit, Auto closing after Withdrawat
                .RenewalDate = System.DBNull.Value
                If objDaily.Accounts.TDLink.AutoRenewal Then
                    .NoOfRenewal = objDaily.Accounts.AccountType.NoofAutomaticRenewal
                Else
                    .NoOfRenewal = 0
                End If

                .TotalRenewal = 0

                .SBLinkAccount = rsMain.Rows(pRowno).Item("AcNo") ' LinkAccount
                .FirstDeposit = 1 'FirstDeposit
                .RDtoFDLinkAccount = 0 'RDtoFDLinkAccount
                .ByOldRate = 0 'ByOldRate for recurring
                .IntFrequency = 0 'IntFrequency
                .FDRprinted = 0 'Print Status
                .FDRinCostody = 0 'Custody Status
                .Lien = 0 'Lien Status

                ' Appending "" makes a missing setting compare as empty instead of failing; the
                ' comparison ignores case.
                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "VALVATIA" Then
                    .TDIntDistributionStr = rsMain.Rows(pRowno).Item("acno") & "^100|"
                Else
                    .TDIntDistributionStr = rsMain.Rows(pRowno).Item("TDLinkAccount") & "^100|"
                End If
                .TDMatDistributionStr = rsMain.Rows(pRowno).Item("TDLinkAccount") & "^100|"

                ' InsertOnly writes a new record and does not update an existing one; on failure
                ' DepositNumber is left unchanged.
                If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = False Then Exit Function

            End With
            ' The deposit number is read back from the saved record rather than taken from DepNo.
            DepositNumber = rsMaster.DepositNumber
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveDeposit", gModuleName)
        Finally
            rsMaster = Nothing
            rsSB = Nothing
        End Try

    End Function


End Class
