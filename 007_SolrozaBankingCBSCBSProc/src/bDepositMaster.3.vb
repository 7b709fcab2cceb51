' Copies the first row of rsMain into the deposit object's properties, replacing each database
' null with a default. The defaults are 0 for numbers and codes, an empty string for text,
' DBNull.Value for most dates and False for a few flags. rsMain has to be loaded with at least one
' row before FillProperties is called. Unless mvarDoNotFillOtherProperties is set,
' FillOtherProperties then runs, and the IsPreMature result it leaves decides the premature rate
' and amount. Option Strict Off is what lets each Object returned by IIf be assigned straight into
' typed properties through late conversion.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic.DateAndTime

Imports Solroza.Banking
Imports iCBS.DatabaseLayer
Imports iCBS.Enums



Partial Public Class bDepositMaster
    Inherits BusinessCommon

    Implements IDisposable


    ''' <summary>
    ''' Reads only row 0, so any later rows in rsMain are ignored. A property that fails to convert
    ''' stops the copy at that point, and every property set before it keeps its new value.
    ''' </summary>
    Private Sub FillProperties()

        ' Everything inside, including the call to FillOtherProperties, shares the single handler
        ' at the end.
        Try

            ' .Rows(0) throws when rsMain has no rows, so an empty result never fills anything and
            ' surfaces as an exception instead.
            With rsMain

                ' Each line follows one pattern. IIf evaluates both of its arguments, so the
                ' column is always read, but only the null test picks the result. For example, a
                ' null BranchCode becomes 0, and a stored 12 comes back as an Object and is
                ' converted to the property's type. Column names must match rsMain exactly; a
                ' missing column makes Item throw.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                Scheme = IIf(IsDBNull(.Rows(0).Item("Scheme")), 0, .Rows(0).Item("Scheme"))
                ' Text columns fall back to an empty string, so callers see "" rather than DBNull
                ' for a receipt with no number.
                ReceiptNumber = IIf(IsDBNull(.Rows(0).Item("ReceiptNumber")), "", .Rows(0).Item("ReceiptNumber"))
                DepositAmount = IIf(IsDBNull(.Rows(0).Item("DepositAmount")), 0, .Rows(0).Item("DepositAmount"))
                ' Null date columns stay DBNull.Value rather than becoming a date. The receiving
                ' property must accept that value, because assigning DBNull to a Date-typed
                ' property throws InvalidCastException and ends the fill here.
                DepositDate = IIf(IsDBNull(.Rows(0).Item("DepositDate")), DBNull.Value, .Rows(0).Item("DepositDate"))
                DepositSource = IIf(IsDBNull(.Rows(0).Item("DepositSource")), 0, .Rows(0).Item("DepositSource"))
                PeriodMonth = IIf(IsDBNull(.Rows(0).Item("PeriodMonth")), 0, .Rows(0).Item("PeriodMonth"))
                PeriodDays = IIf(IsDBNull(.Rows(0).Item("PeriodDays")), 0, .Rows(0).Item("PeriodDays"))
                ' A null fee reads as 0, so after the copy it cannot be told apart from a stored
                ' zero.
                Dicgcfees = IIf(IsDBNull(.Rows(0).Item("Dicgcfees")), 0, .Rows(0).Item("Dicgcfees"))
                ITCode = IIf(IsDBNull(.Rows(0).Item("ITCode")), 0, .Rows(0).Item("ITCode"))
                Country = IIf(IsDBNull(.Rows(0).Item("Country")), 0, .Rows(0).Item("Country"))
                FEAmount = IIf(IsDBNull(.Rows(0).Item("FEAmount")), 0, .Rows(0).Item("FEAmount"))
                FERate = IIf(IsDBNull(.Rows(0).Item("FERate")), 0, .Rows(0).Item("FERate"))
                FECurrency = IIf(IsDBNull(.Rows(0).Item("FECurrency")), 0, .Rows(0).Item("FECurrency"))
                PartWithdrawalTotal = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTotal")), 0, .Rows(0).Item("PartWithdrawalTotal"))
                PartWithdrawal = IIf(IsDBNull(.Rows(0).Item("PartWithdrawal")), 0, .Rows(0).Item("PartWithdrawal"))
                PartWithdrawalDue = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDue")), 0, .Rows(0).Item("PartWithdrawalDue"))
                PartWithdrawalPaid = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalPaid")), 0, .Rows(0).Item("PartWithdrawalPaid"))
                PartWithdrawalTax = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTax")), 0, .Rows(0).Item("PartWithdrawalTax"))
                ' Same DBNull fallback as the other date columns; a deposit with no part
                ' withdrawal keeps a null date.
                PartWithdrawalDate = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDate")), DBNull.Value, .Rows(0).Item("PartWithdrawalDate"))
                ' The column name is used with this exact spelling, and the property name matches
                ' it.
                PartWithrawalMaturity = IIf(IsDBNull(.Rows(0).Item("PartWithrawalMaturity")), 0, .Rows(0).Item("PartWithrawalMaturity"))
                InterestIndicator = IIf(IsDBNull(.Rows(0).Item("InterestIndicator")), 0, .Rows(0).Item("InterestIndicator"))
                InterestPattern = IIf(IsDBNull(.Rows(0).Item("InterestPattern")), 0, .Rows(0).Item("InterestPattern"))
                InterestRate = IIf(IsDBNull(.Rows(0).Item("InterestRate")), 0, .Rows(0).Item("InterestRate"))
                InterestFrequency = IIf(IsDBNull(.Rows(0).Item("InterestFrequency")), 0, .Rows(0).Item("InterestFrequency"))
                InterestAmount = IIf(IsDBNull(.Rows(0).Item("InterestAmount")), 0, .Rows(0).Item("InterestAmount"))
                InterestProvision = IIf(IsDBNull(.Rows(0).Item("InterestProvision")), 0, .Rows(0).Item("InterestProvision"))
                InterestPaid = IIf(IsDBNull(.Rows(0).Item("InterestPaid")), 0, .Rows(0).Item("InterestPaid"))
                ' The provision, provision-due and interest-paid dates all keep DBNull when unset,
                ' so later date arithmetic on them must check for null first.
                ProvisionDate = IIf(IsDBNull(.Rows(0).Item("ProvisionDate")), DBNull.Value, .Rows(0).Item("ProvisionDate"))
                ProvisionDueDate = IIf(IsDBNull(.Rows(0).Item("ProvisionDueDate")), DBNull.Value, .Rows(0).Item("ProvisionDueDate"))
                InterestPaidDate = IIf(IsDBNull(.Rows(0).Item("InterestPaidDate")), DBNull.Value, .Rows(0).Item("InterestPaidDate"))
                InterestReference = IIf(IsDBNull(.Rows(0).Item("InterestReference")), 0, .Rows(0).Item("InterestReference"))
                MaturityAmount = IIf(IsDBNull(.Rows(0).Item("MaturityAmount")), 0, .Rows(0).Item("MaturityAmount"))
                MaturityDate = IIf(IsDBNull(.Rows(0).Item("MaturityDate")), DBNull.Value, .Rows(0).Item("MaturityDate"))
                InstallmentFrequency = IIf(IsDBNull(.Rows(0).Item("InstallmentFrequency")), 0, .Rows(0).Item("InstallmentFrequency"))
                InstallmentAmount = IIf(IsDBNull(.Rows(0).Item("InstallmentAmount")), 0, .Rows(0).Item("InstallmentAmount"))
                DueInstallament = IIf(IsDBNull(.Rows(0).Item("DueInstallament")), 0, .Rows(0).Item("DueInstallament"))
                PaidInstallment = IIf(IsDBNull(.Rows(0).Item("PaidInstallment")), 0, .Rows(0).Item("PaidInstallment"))
                InstallmentPaidDate = IIf(IsDBNull(.Rows(0).Item("InstallmentPaidDate")), DBNull.Value, .Rows(0).Item("InstallmentPaidDate"))
                InstallmentDueDate = IIf(IsDBNull(.Rows(0).Item("InstallmentDueDate")), DBNull.Value, .Rows(0).Item("InstallmentDueDate"))
                PenalPattern = IIf(IsDBNull(.Rows(0).Item("PenalPattern")), 0, .Rows(0).Item("PenalPattern"))
                PenalAmount = IIf(IsDBNull(.Rows(0).Item("PenalAmount")), 0, .Rows(0).Item("PenalAmount"))
                ' VB names are case-insensitive, so overduedate refers to the same member whatever
                ' casing it was declared with.
                overduedate = IIf(IsDBNull(.Rows(0).Item("OverDueDate")), DBNull.Value, .Rows(0).Item("OverDueDate"))
                ClosingAmount = IIf(IsDBNull(.Rows(0).Item("ClosingAmount")), 0, .Rows(0).Item("ClosingAmount"))
                ClosingDate = IIf(IsDBNull(.Rows(0).Item("ClosingDate")), DBNull.Value, .Rows(0).Item("ClosingDate"))
                ClosingSource = IIf(IsDBNull(.Rows(0).Item("ClosingSource")), 0, .Rows(0).Item("ClosingSource"))
                FERateClosing = IIf(IsDBNull(.Rows(0).Item("FERateClosing")), 0, .Rows(0).Item("FERateClosing"))
                PaymentMode = IIf(IsDBNull(.Rows(0).Item("PaymentMode")), 0, .Rows(0).Item("PaymentMode"))
                Agent = IIf(IsDBNull(.Rows(0).Item("Agent")), 0, .Rows(0).Item("Agent"))
                TDS = IIf(IsDBNull(.Rows(0).Item("TDS")), 0, .Rows(0).Item("TDS"))
                CummulativeTax = IIf(IsDBNull(.Rows(0).Item("CummulativeTax")), 0, .Rows(0).Item("CummulativeTax"))
                YearlyTax = IIf(IsDBNull(.Rows(0).Item("YearlyTax")), 0, .Rows(0).Item("YearlyTax"))
                FiscalAmount = IIf(IsDBNull(.Rows(0).Item("FiscalAmount")), 0, .Rows(0).Item("FiscalAmount"))
                ExcessInterest = IIf(IsDBNull(.Rows(0).Item("ExcessInterest")), 0, .Rows(0).Item("ExcessInterest"))
                MaturityProvision = IIf(IsDBNull(.Rows(0).Item("MaturityProvision")), 0, .Rows(0).Item("MaturityProvision"))
                Product = IIf(IsDBNull(.Rows(0).Item("Product")), 0, .Rows(0).Item("Product"))
                AccumulateInterest = IIf(IsDBNull(.Rows(0).Item("AccumulateInterest")), 0, .Rows(0).Item("AccumulateInterest"))
                TdsMaturity = IIf(IsDBNull(.Rows(0).Item("TdsMaturity")), 0, .Rows(0).Item("TdsMaturity"))
                MaturityProvDate = IIf(IsDBNull(.Rows(0).Item("MaturityProvDate")), DBNull.Value, .Rows(0).Item("MaturityProvDate"))
                OriginalDepoDate = IIf(IsDBNull(.Rows(0).Item("OriginalDepoDate")), DBNull.Value, .Rows(0).Item("OriginalDepoDate"))
                ' Like ReceiptNumber, a missing original receipt number becomes "" rather than 0.
                OriginalReceiptNo = IIf(IsDBNull(.Rows(0).Item("OriginalReceiptNo")), "", .Rows(0).Item("OriginalReceiptNo"))
                DateOfDeposit = IIf(IsDBNull(.Rows(0).Item("DateOfDeposit")), DBNull.Value, .Rows(0).Item("DateOfDeposit"))
                RenewalDate = IIf(IsDBNull(.Rows(0).Item("RenewalDate")), DBNull.Value, .Rows(0).Item("RenewalDate"))
                NoOfRenewal = IIf(IsDBNull(.Rows(0).Item("NoOfRenewal")), 0, .Rows(0).Item("NoOfRenewal"))
                TotalRenewal = IIf(IsDBNull(.Rows(0).Item("TotalRenewal")), 0, .Rows(0).Item("TotalRenewal"))
                SBLinkBranchCode = IIf(IsDBNull(.Rows(0).Item("SBLinkBranchCode")), 0, .Rows(0).Item("SBLinkBranchCode"))
                SBLinkAccount = IIf(IsDBNull(.Rows(0).Item("SBLinkAccount")), 0, .Rows(0).Item("SBLinkAccount"))
                FirstDeposit = IIf(IsDBNull(.Rows(0).Item("FirstDeposit")), 0, .Rows(0).Item("FirstDeposit"))
                RDtoFDLinkBranchCode = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkBranchCode")), 0, .Rows(0).Item("RDtoFDLinkBranchCode"))
                RDtoFDLinkAccount = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkAccount")), 0, .Rows(0).Item("RDtoFDLinkAccount"))
                ByOldRate = IIf(IsDBNull(.Rows(0).Item("ByOldRate")), 0, .Rows(0).Item("ByOldRate"))
                IntFrequency = IIf(IsDBNull(.Rows(0).Item("IntFrequency")), 0, .Rows(0).Item("IntFrequency"))
                FDRprinted = IIf(IsDBNull(.Rows(0).Item("FDRprinted")), 0, .Rows(0).Item("FDRprinted"))
                FDRinCostody = IIf(IsDBNull(.Rows(0).Item("FDRinCostody")), 0, .Rows(0).Item("FDRinCostody"))
                Lien = IIf(IsDBNull(.Rows(0).Item("Lien")), 0, .Rows(0).Item("Lien"))
                LienReference = IIf(IsDBNull(.Rows(0).Item("LienReference")), 0, .Rows(0).Item("LienReference"))
                InterestPayment = IIf(IsDBNull(.Rows(0).Item("InterestPayment")), 0, .Rows(0).Item("InterestPayment"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ReceiptPrintCnt = IIf(IsDBNull(.Rows(0).Item("ReceiptPrintCnt")), 0, .Rows(0).Item("ReceiptPrintCnt"))
                ' Unlike the other date columns, a null LastPrintDate becomes an empty string
                ' instead of DBNull.Value.
                LastPrintDate = IIf(IsDBNull(.Rows(0).Item("LastPrintDate")), "", .Rows(0).Item("LastPrintDate"))
                IsFwdChqIssued = IIf(IsDBNull(.Rows(0).Item("IsFwdChqIssued")), 0, .Rows(0).Item("IsFwdChqIssued"))
                InterestCreditToAccount = IIf(IsDBNull(.Rows(0).Item("InterestCreditToAccount")), 0, .Rows(0).Item("InterestCreditToAccount"))
                MaturityCrAcNo = IIf(IsDBNull(.Rows(0).Item("MaturityCrAcNo")), 0, .Rows(0).Item("MaturityCrAcNo"))
                TDSFromAcNo = IIf(IsDBNull(.Rows(0).Item("TDSFromAcNo")), 0, .Rows(0).Item("TDSFromAcNo"))
                RenewInstruction = IIf(IsDBNull(.Rows(0).Item("RenewInstruction")), 0, .Rows(0).Item("RenewInstruction"))
                RenewalPeriodDays = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodDays")), 0, .Rows(0).Item("RenewalPeriodDays"))
                RenewalPeriodMonth = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodMonth")), 0, .Rows(0).Item("RenewalPeriodMonth"))
                RenewWithInterest = IIf(IsDBNull(.Rows(0).Item("RenewWithInterest")), 0, .Rows(0).Item("RenewWithInterest"))
                EnticipatedTDS = IIf(IsDBNull(.Rows(0).Item("EnticipatedTDS")), 0, .Rows(0).Item("EnticipatedTDS"))
                EnticipatedInterest = IIf(IsDBNull(.Rows(0).Item("EnticipatedInterest")), 0, .Rows(0).Item("EnticipatedInterest"))
                ReceiptInCustody = IIf(IsDBNull(.Rows(0).Item("ReceiptInCustody")), 0, .Rows(0).Item("ReceiptInCustody"))
                ' This test is broader than IsDBNull: any value IsDate does not accept, DBNull
                ' included, becomes "". For example, a stored valid date is kept as is, while a
                ' null or unparseable value yields "".
                CustodyDate = IIf(Not IsDate(.Rows(0).Item("CustodyDate")), "", .Rows(0).Item("CustodyDate"))
                CustodyRemarks = IIf(IsDBNull(.Rows(0).Item("CustodyRemarks")), "", .Rows(0).Item("CustodyRemarks"))
                CustodyOperator = IIf(IsDBNull(.Rows(0).Item("CustodyOperator")), 0, .Rows(0).Item("CustodyOperator"))
                CustodySupervisor = IIf(IsDBNull(.Rows(0).Item("CustodySupervisor")), 0, .Rows(0).Item("CustodySupervisor"))
                IsCustodyAuthorised = IIf(IsDBNull(.Rows(0).Item("IsCustodyAuthorised")), 0, .Rows(0).Item("IsCustodyAuthorised"))
                ' Uses the same IsDate test as CustodyDate, so an unset or invalid revoke date
                ' also reads as "".
                CustodyRevokeDate = IIf(Not IsDate(.Rows(0).Item("CustodyRevokeDate")), "", .Rows(0).Item("CustodyRevokeDate"))
                CustodyRevokeOperator = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeOperator")), 0, .Rows(0).Item("CustodyRevokeOperator"))
                CustodyRevokeSupervisor = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeSupervisor")), 0, .Rows(0).Item("CustodyRevokeSupervisor"))
                IsCustodyRevokeAuthorised = IIf(IsDBNull(.Rows(0).Item("IsCustodyRevokeAuthorised")), 0, .Rows(0).Item("IsCustodyRevokeAuthorised"))
                RevokeNode = IIf(IsDBNull(.Rows(0).Item("RevokeNode")), 0, .Rows(0).Item("RevokeNode"))
                CustodyNode = IIf(IsDBNull(.Rows(0).Item("CustodyNode")), 0, .Rows(0).Item("CustodyNode"))
                OldAcNo = IIf(IsDBNull(.Rows(0).Item("OldAcNo")), 0, .Rows(0).Item("OldAcNo"))
                OldDepositNumber = IIf(IsDBNull(.Rows(0).Item("OldDepositNumber")), 0, .Rows(0).Item("OldDepositNumber"))
                ExtConvRenInd = IIf(IsDBNull(.Rows(0).Item("ExtConvRenInd")), 0, .Rows(0).Item("ExtConvRenInd"))
                TDSReceived = IIf(IsDBNull(.Rows(0).Item("TDSReceived")), 0, .Rows(0).Item("TDSReceived"))
                ' Flag columns such as this one default to False rather than 0, so a null reads as
                ' not set.
                IntThroughECS = IIf(IsDBNull(.Rows(0).Item("IntThroughECS")), False, .Rows(0).Item("IntThroughECS"))
                ECSRefAuto = IIf(IsDBNull(.Rows(0).Item("ECSRefAuto")), 0, .Rows(0).Item("ECSRefAuto"))
                FDODActivated = IIf(IsDBNull(.Rows(0).Item("FDODActivated")), False, .Rows(0).Item("FDODActivated"))
                TDSRecoverable = IIf(IsDBNull(.Rows(0).Item("TDSRecoverable")), False, .Rows(0).Item("TDSRecoverable"))
                ' The repo-rate fields that follow default to 0 when null, so a deposit with no
                ' repo settings shows zero for each of them.
                RepoRateReq = IIf(IsDBNull(.Rows(0).Item("RepoRateReq")), 0, .Rows(0).Item("RepoRateReq"))
                RepoPattern = IIf(IsDBNull(.Rows(0).Item("RepoPattern")), 0, .Rows(0).Item("RepoPattern"))
                RepoRate = IIf(IsDBNull(.Rows(0).Item("RepoRate")), 0, .Rows(0).Item("RepoRate"))
                ToSpreadRate = IIf(IsDBNull(.Rows(0).Item("ToSpreadRate")), 0, .Rows(0).Item("ToSpreadRate"))
                ' Margin, MinRate and MaxRate all become 0 when null, so a MaxRate of 0 may mean
                ' either no value stored or a stored zero.
                Margin = IIf(IsDBNull(.Rows(0).Item("Margin")), 0, .Rows(0).Item("Margin"))
                MinRate = IIf(IsDBNull(.Rows(0).Item("MinRate")), 0, .Rows(0).Item("MinRate"))
                MaxRate = IIf(IsDBNull(.Rows(0).Item("MaxRate")), 0, .Rows(0).Item("MaxRate"))
                ' Last column copied; after it, every column-based property reflects row 0 of
                ' rsMain.
                TenderDepositName = IIf(IsDBNull(.Rows(0).Item("TenderDepositName")), "", .Rows(0).Item("TenderDepositName"))
            End With

            ' A nonzero mvarDoNotFillOtherProperties skips both FillOtherProperties and the
            ' premature assignments. In that case PrematureRate and PrematureAmount keep whatever
            ' values they held before this call.
            If mvarDoNotFillOtherProperties = 0 Then
                ' Runs only after every column above has been copied, so the column-based
                ' properties are already set when it starts.
                FillOtherProperties()
                ' IsPreMature is read after FillOtherProperties returns. When it is true, the rate
                ' and amount are copied from mvarPreMatureInterestRate and mvarPreMatureInterest.
                If IsPreMature Then
                    PrematureRate = mvarPreMatureInterestRate
                    PrematureAmount = mvarPreMatureInterest
                Else
                    ' Both values are zeroed so that a premature figure from an earlier fill of
                    ' this same object does not carry over to a deposit that is not premature.
                    PrematureRate = 0
                    PrematureAmount = 0
                End If
            End If
        Catch ex As Exception
            ' Every failure, including an empty table or a missing column, goes to LANVOVEXError along
            ' with the method name and g_modName. Whatever LANVOVEXError returns is what gets thrown.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

End Class
