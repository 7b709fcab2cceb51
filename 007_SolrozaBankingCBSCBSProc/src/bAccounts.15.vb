' Part of the account business class: it holds day-populate and voucher helpers that work on
' whichever account record is currently loaded into the instance. The daily AML scan finds deposit
' accounts opened on the working date and loads each one through GetRecord before running the
' direct-account AML check. The instalment helper reads the loaded loan's details and slab rates
' and adds slab-based interest to InstalmentAmount. The processing-charge check validates a debit
' voucher built from the limit account and appends any failure text to ErrorStr. The two AML check
' functions always return True.
Imports ProjectScan
Imports Solroza.Banking.CBS.GlobalEnums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData


Partial Public Class bAccounts
    Inherits BusinessCommon

#Region "Functions which are used by bGeneral during Day Populate"
    Public Function GenerateAMLDataforDailyDepositAc(ByVal mWorkingdate As Date, ByVal mBranchCode As Integer) As Boolean
        'To Generate AML Scrutiny for Deposit Ac.
        'Saving Ac Opened on Previous Day with voucehr date as previous day
        'FD and Reccuring Ac Matured on previous day
        Dim dtacno As DataTable
        Dim Row As DataRow
        Dim objic As dLoanDetails
        Try
            objic = New dLoanDetails
            ' Picks deposit-nature schemes ('D') only, skips status 9, and keeps accounts opened
            ' on the working date in the given branch whose operator and supervisor are the same
            ' user.
            dtacno = objic.OpenDataTableNew("select a.acno,a.Name from accounts a, accounttype t where a.actype = t.code and t.schemenature = 'D' and a.status <> 9 and a.openingdate = '" & objic.GetDateStringForSQL(mWorkingdate, False) & "' AND a.OPERATOR=a.SUPERVISOR and  a.branchcode = " & mBranchCode, "")
            For Each Row In dtacno.Rows
                ' GetRecord loads the account into this instance, so the AML check that follows
                ' sees that account's fields. The check's result is discarded.
                If Me.GetRecord(Row("AcNo"), Nothing, 0, 0.0F, True, True) Then
                    ' AML Violation
                    'Saving Ac Opened on Previous Day with voucehr date as previous day
                    'FD and Reccuring Ac Matured on previous day
                    IsValidForAMLForDirectAc()
                End If
            Next
            ' Returns True even when no rows match. After an exception is logged, control falls
            ' out of the function, which then returns the Boolean default, False.
            Return True
        Catch ex As Exception
            LANVOVEXError(ex, "GenerateAMLDataforDailyDepositAc", gModuleName)
        Finally
            objic = Nothing
        End Try
    End Function
#End Region
    Private Sub GetInstallmentAmount(pRate As Decimal, pClearBal As Decimal)
        Try
            Dim vday As Decimal
            Dim ds As Decimal
            With LoanDetails
                ' Runs only for a loaded loan with a positive instalment amount, instalment count
                ' and principal, and InstallmentType 0. Otherwise ds stays 0 and only the final
                ' adjustment runs.
                If .InstalmentAmount > 0 And .NumberOfInst > 0 And _
                .Principle > 0 And .InstallmentType = 0 Then
                    Dim sArea1 As Decimal, sRate1 As Decimal, sArea2 As Decimal, sRate2 As Decimal
                    Dim sArea3 As Decimal, sRate3 As Decimal, sArea4 As Decimal, sRate4 As Decimal
                    Dim sArea5 As Decimal, sRate5 As Decimal
                    ' Fills the five slab boundaries (cumulative amounts) and their rates for the
                    ' account.
                    Call getSlabRates(AcNo, sArea1, sArea2, sArea3, sArea4, sArea5, sRate1, sRate2, sRate3, sRate4, sRate5, BranchCode)
                    Dim lRate As Decimal
                    Dim loanDays As Integer
                    ' When the whole principal fits in the first slab, interest is charged on the
                    ' cleared balance over the remaining instalments at pRate plus PLR.
                    If sArea1 >= .Principle Then
                        lRate = pRate + AccountMaster.PLRRate
                        loanDays = .NumberOfInst - .DueInstalment
                        ds = GetLoanInterestAmount(loanDays, pClearBal, lRate, 1, .InstFrequency)
                    Else
                        ' Each slab is charged for as many instalments as its width covers, with
                        ' CShort rounding to a whole count. The first slab uses pRate, and slab
                        ' k+1 uses sRate(k). Example: principal 150000, instalment 10000, sArea1
                        ' 100000, sArea2 200000 gives 10 instalments at pRate+PLR. Then 50000 is
                        ' at most the width of 100000, so 5 more instalments are charged at
                        ' sRate1+PLR.
                        loanDays = CShort(sArea1 / .InstalmentAmount)
                        lRate = pRate + AccountMaster.PLRRate
                        ds = GetLoanInterestAmount(loanDays, .Principle, lRate, 1, .InstFrequency)
                        vday = sArea2 - sArea1
                        If (.Principle - sArea1) <= vday Then
                            loanDays = CShort((.Principle - sArea1) / .InstalmentAmount)
                            lRate = sRate1 + AccountMaster.PLRRate
                            ds = ds + GetLoanInterestAmount( _
                               loanDays, .Principle, lRate, 1, .InstFrequency)
                        Else
                            loanDays = CShort((sArea2 - sArea1) / .InstalmentAmount)
                            lRate = sRate1 + AccountMaster.PLRRate
                            ds = ds + GetLoanInterestAmount( _
                            loanDays, .Principle, lRate, 1, .InstFrequency)
                            vday = sArea3 - sArea2
                            If (.Principle - sArea2) <= vday Then
                                loanDays = CShort((.Principle - sArea2) / .InstalmentAmount)
                                lRate = sRate2 + AccountMaster.PLRRate
                                ds = ds + GetLoanInterestAmount( _
                                loanDays, .Principle, lRate, 1, .InstFrequency)
                            Else
                                loanDays = CShort((sArea3 - sArea2) / .InstalmentAmount)
                                lRate = sRate2 + AccountMaster.PLRRate
                                ds = ds + GetLoanInterestAmount( _
                                loanDays, .Principle, lRate, 1, .InstFrequency)
                                vday = sArea4 - sArea3
                                If (.Principle - sArea3) <= vday Then
                                    loanDays = CShort((.Principle - sArea3) / .InstalmentAmount)
                                    lRate = sRate3 + AccountMaster.PLRRate
                                    ds = ds + GetLoanInterestAmount( _
                                    loanDays, .Principle, lRate, 1, .InstFrequency)
                                Else
                                    loanDays = CShort((sArea4 - sArea3) / .InstalmentAmount)
                                    lRate = sRate3 + AccountMaster.PLRRate
                                    ds = ds + GetLoanInterestAmount( _
                                    loanDays, .Principle, lRate, 1, .InstFrequency)
                                    vday = sArea5 - sArea4
                                    ' Principal above the fifth boundary adds no further interest.
                                    If (.Principle - sArea4) <= vday Then
                                        loanDays = CShort((.Principle - sArea4) / .InstalmentAmount)
                                        lRate = sRate4 + AccountMaster.PLRRate
                                        ds = ds + GetLoanInterestAmount( _
                                        loanDays, .Principle, lRate, 1, .InstFrequency)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Spreads the total interest, rounded to whole units, over the remaining
                ' instalments. If none remain, the division throws and the empty Catch leaves
                ' InstalmentAmount unchanged.
                .InstalmentAmount = .InstalmentAmount _
                                + Math.Round(ds / CDec((objLoan.NumberOfInst - objLoan.DueInstalment)))

            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Function CheckDrProcessingVoucher(ByVal iAuthoNode As Integer, ByVal popr As Integer) As Boolean
        'Raise Other Charges Processing charges
        Try
            Dim objLimitAc As New bLimitAccount
            ' Passes only when the current account has no limit record, or no positive
            ' processing-charge account and amount.
            If objLimitAc.GetRecord(AcNo, 1) Then
                If objLimitAc.ProcessingChgAcNo > 0 And objLimitAc.ProcessingChgAmt > 0 Then

                    Dim objTrn As New bDailyTransactions
                    ' InitTrn resets the transaction before any field is set.
                    objTrn.InitTrn()
                    objTrn.AcNo = objLimitAc.ProcessingChgAcNo
                    objTrn.Amount = objLimitAc.ProcessingChgAmt
                    objTrn.CurrencyCode = mvarCurrencyCode
                    objTrn.BranchCode = mvarBranchCode
                    ' Builds an unauthorised, system-generated debit voucher for the charge. It is
                    ' only validated here, not posted.
                    objTrn.CrDr = TransactionNatureEnum.Debit
                    objTrn.AcType = Me(mvarAcNo)
                    objTrn.Amount = objLimitAc.ProcessingChgAmt
                    objTrn.TrnType = 3 'Miscellaneous
                    objTrn.EntryNode = CShort(iAuthoNode)
                    objTrn.Authorised = 0
                    objTrn.OperatorID = popr
                    objTrn.AuthorisationNode = CShort(iAuthoNode)
                    objTrn.AuthorisationTime = Now
                    ' Ledger is taken from the transaction's own Accounts object.
                    objTrn.LedgerNumber = objTrn.Accounts.Ledger
                    objTrn.VoucherNumber = 1
                    objTrn.VoucherTakenFrom = ModuleTypesEnum.CIF
                    objTrn.VoucherType = VoucherTypesEnum.DebitVoucher
                    objTrn.TrnProcessType = TransProcessEnum.Authorisation
                    objTrn.DepositNumber = 0
                    objTrn.SystemGenerated = 1
                    objTrn.ServiceTaxVoucherInfo = ""
                    objTrn.lngProgid = 0
                    If Not objTrn.IsValid Then
                        ' Validation messages accumulate in ErrorStr, separated by "|".
                        ErrorStr &= objTrn.ErrorStr & "|"
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' After logging, the function returns the Boolean default, False.
            LANVOVEXError(ex, "CheckDrProcessingVoucher", gModuleName)
        End Try
    End Function

    ' No AML rule is applied, so the loaded account always passes.
    Public Function IsValidForAML() As Boolean
        Return True
    End Function

    ' As IsValidForAML: no AML data is generated for the loaded account.
    Public Function IsValidForAMLForDirectAc() As Boolean
        Return True
    End Function

End Class
