' Copies one deposit record from the first row of the table held in rsMain into this class's
' properties, one column per property. Each NULL column is swapped for a default chosen by kind: 0
' for numbers and codes, "" for text, DBNull.Value for most dates, and False for a few flags. A
' handful of date columns are passed through GetDateFromDB or IsDate instead. rsMain must already
' hold the record before FillProperties runs, and afterwards the properties are the in-memory copy
' that the rest of the class works from. Any failure is rethrown through LANVOVEXError.
Imports iCBSEnums.bDepositBooking
Imports System.Transactions
Imports System.Data.SqlClient
Imports iCBSData.DatabaseLayer

Partial Public Class bDepositBooking
    Inherits BusinessCommon

#Region "Property Filling"

    ''' <summary>
    ''' Reads row 0 only, so if rsMain holds several rows the rest are ignored. If it holds no rows,
    ''' the first .Rows(0) access throws and the Catch below reports it. Every column named here
    ''' must exist in rsMain. The ADO.NET row indexer throws an ArgumentException for an unknown
    ''' column name, so the query that fills rsMain and this list have to be changed together.
    ''' </summary>
    Private Sub FillProperties()
        ' One Try wraps the whole copy, so a failure partway through leaves the earlier properties
        ' already overwritten and the later ones holding their old values.
        Try

            ' Inside the With block each .Rows(0) means rsMain.Rows(0). The lines run top to
            ' bottom with no dependence on each other, so their order does not matter.
            With rsMain

                ' IIf is a function, so both of its branches are evaluated before it chooses one.
                ' Here that only costs a second read of the column. The Object it returns is then
                ' converted to the property's type on assignment, and a value that will not
                ' convert throws. Example: AutoNo NULL gives IsDBNull True, so AutoNo = 0.
                AutoNo = IIf(IsDBNull(.Rows(0)("AutoNo")), 0, .Rows(0)("AutoNo"))
                ClgTrnBranch = IIf(IsDBNull(.Rows(0)("ClgTrnBranch")), 0, .Rows(0)("ClgTrnBranch"))
                ClgTrnAuto = IIf(IsDBNull(.Rows(0)("ClgTrnAuto")), 0, .Rows(0)("ClgTrnAuto"))
                ' ClgTrnDate does not use the IIf default pattern. Whatever happens to a NULL or
                ' invalid value here depends on GetDateFromDB, not on this line.
                ClgTrnDate = Me.GetDateFromDB(.Rows(0)("ClgTrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                Scheme = IIf(IsDBNull(.Rows(0)("Scheme")), 0, .Rows(0)("Scheme"))
                ' Text columns such as ReceiptNumber default to an empty string rather than 0, so
                ' a NULL receipt number reads as "".
                ReceiptNumber = IIf(IsDBNull(.Rows(0)("ReceiptNumber")), "", .Rows(0)("ReceiptNumber"))
                ' Amounts default to 0, so a NULL amount and a true zero amount cannot be told
                ' apart once loaded.
                DepositAmount = IIf(IsDBNull(.Rows(0)("DepositAmount")), 0, .Rows(0)("DepositAmount"))
                ' A NULL DepositDate is not replaced by any default date. The property receives
                ' DBNull.Value itself, so code that reads DepositDate has to test for DBNull
                ' before treating it as a date. The same holds for every date below that defaults
                ' to DBNull.Value.
                DepositDate = IIf(IsDBNull(.Rows(0)("DepositDate")), DBNull.Value, .Rows(0)("DepositDate"))
                DepositSource = IIf(IsDBNull(.Rows(0)("DepositSource")), 0, .Rows(0)("DepositSource"))
                PeriodMonth = IIf(IsDBNull(.Rows(0)("PeriodMonth")), 0, .Rows(0)("PeriodMonth"))
                PeriodDays = IIf(IsDBNull(.Rows(0)("PeriodDays")), 0, .Rows(0)("PeriodDays"))
                Dicgcfees = IIf(IsDBNull(.Rows(0)("Dicgcfees")), 0, .Rows(0)("Dicgcfees"))
                ITCode = IIf(IsDBNull(.Rows(0)("ITCode")), 0, .Rows(0)("ITCode"))
                Country = IIf(IsDBNull(.Rows(0)("Country")), 0, .Rows(0)("Country"))
                FEAmount = IIf(IsDBNull(.Rows(0)("FEAmount")), 0, .Rows(0)("FEAmount"))
                FERate = IIf(IsDBNull(.Rows(0)("FERate")), 0, .Rows(0)("FERate"))
                FECurrency = IIf(IsDBNull(.Rows(0)("FECurrency")), 0, .Rows(0)("FECurrency"))
                ' The five PartWithdrawal amount columns each default to 0 independently, so a
                ' partly filled set of withdrawal figures loads with zeros in the empty places.
                PartWithdrawalTotal = IIf(IsDBNull(.Rows(0)("PartWithdrawalTotal")), 0, .Rows(0)("PartWithdrawalTotal"))
                PartWithdrawal = IIf(IsDBNull(.Rows(0)("PartWithdrawal")), 0, .Rows(0)("PartWithdrawal"))
                PartWithdrawalDue = IIf(IsDBNull(.Rows(0)("PartWithdrawalDue")), 0, .Rows(0)("PartWithdrawalDue"))
                PartWithdrawalPaid = IIf(IsDBNull(.Rows(0)("PartWithdrawalPaid")), 0, .Rows(0)("PartWithdrawalPaid"))
                PartWithdrawalTax = IIf(IsDBNull(.Rows(0)("PartWithdrawalTax")), 0, .Rows(0)("PartWithdrawalTax"))
                PartWithdrawalDate = IIf(IsDBNull(.Rows(0)("PartWithdrawalDate")), DBNull.Value, .Rows(0)("PartWithdrawalDate"))
                ' Column lookup is by the exact name string, so this spelling has to stay as the
                ' column is named in the source table.
                PartWithrawalMaturity = IIf(IsDBNull(.Rows(0)("PartWithrawalMaturity")), 0, .Rows(0)("PartWithrawalMaturity"))
                InterestIndicator = IIf(IsDBNull(.Rows(0)("InterestIndicator")), 0, .Rows(0)("InterestIndicator"))
                InterestPattern = IIf(IsDBNull(.Rows(0)("InterestPattern")), 0, .Rows(0)("InterestPattern"))
                InterestRate = IIf(IsDBNull(.Rows(0)("InterestRate")), 0, .Rows(0)("InterestRate"))
                InterestFrequency = IIf(IsDBNull(.Rows(0)("InterestFrequency")), 0, .Rows(0)("InterestFrequency"))
                InterestAmount = IIf(IsDBNull(.Rows(0)("InterestAmount")), 0, .Rows(0)("InterestAmount"))
                InterestProvision = IIf(IsDBNull(.Rows(0)("InterestProvision")), 0, .Rows(0)("InterestProvision"))
                InterestPaid = IIf(IsDBNull(.Rows(0)("InterestPaid")), 0, .Rows(0)("InterestPaid"))
                ProvisionDate = IIf(IsDBNull(.Rows(0)("ProvisionDate")), DBNull.Value, .Rows(0)("ProvisionDate"))
                ProvisionDueDate = IIf(IsDBNull(.Rows(0)("ProvisionDueDate")), DBNull.Value, .Rows(0)("ProvisionDueDate"))
                InterestPaidDate = IIf(IsDBNull(.Rows(0)("InterestPaidDate")), DBNull.Value, .Rows(0)("InterestPaidDate"))
                InterestReference = IIf(IsDBNull(.Rows(0)("InterestReference")), 0, .Rows(0)("InterestReference"))
                MaturityAmount = IIf(IsDBNull(.Rows(0)("MaturityAmount")), 0, .Rows(0)("MaturityAmount"))
                MaturityDate = IIf(IsDBNull(.Rows(0)("MaturityDate")), DBNull.Value, .Rows(0)("MaturityDate"))
                InstallmentFrequency = IIf(IsDBNull(.Rows(0)("InstallmentFrequency")), 0, .Rows(0)("InstallmentFrequency"))
                InstallmentAmount = IIf(IsDBNull(.Rows(0)("InstallmentAmount")), 0, .Rows(0)("InstallmentAmount"))
                DueInstallament = IIf(IsDBNull(.Rows(0)("DueInstallament")), 0, .Rows(0)("DueInstallament"))
                PaidInstallment = IIf(IsDBNull(.Rows(0)("PaidInstallment")), 0, .Rows(0)("PaidInstallment"))
                InstallmentPaidDate = IIf(IsDBNull(.Rows(0)("InstallmentPaidDate")), DBNull.Value, .Rows(0)("InstallmentPaidDate"))
                InstallmentDueDate = IIf(IsDBNull(.Rows(0)("InstallmentDueDate")), DBNull.Value, .Rows(0)("InstallmentDueDate"))
                PenalPattern = IIf(IsDBNull(.Rows(0)("PenalPattern")), 0, .Rows(0)("PenalPattern"))
                PenalAmount = IIf(IsDBNull(.Rows(0)("PenalAmount")), 0, .Rows(0)("PenalAmount"))
                ' The value read from column "OverDueDate" is stored in overduedate. A NULL leaves
                ' DBNull.Value there, as with the other dates.
                overduedate = IIf(IsDBNull(.Rows(0)("OverDueDate")), DBNull.Value, .Rows(0)("OverDueDate"))
                ClosingAmount = IIf(IsDBNull(.Rows(0)("ClosingAmount")), 0, .Rows(0)("ClosingAmount"))
                ClosingDate = IIf(IsDBNull(.Rows(0)("ClosingDate")), DBNull.Value, .Rows(0)("ClosingDate"))
                ClosingSource = IIf(IsDBNull(.Rows(0)("ClosingSource")), 0, .Rows(0)("ClosingSource"))
                FERateClosing = IIf(IsDBNull(.Rows(0)("FERateClosing")), 0, .Rows(0)("FERateClosing"))
                PaymentMode = IIf(IsDBNull(.Rows(0)("PaymentMode")), 0, .Rows(0)("PaymentMode"))
                Agent = IIf(IsDBNull(.Rows(0)("Agent")), 0, .Rows(0)("Agent"))
                TDS = IIf(IsDBNull(.Rows(0)("TDS")), 0, .Rows(0)("TDS"))
                CummulativeTax = IIf(IsDBNull(.Rows(0)("CummulativeTax")), 0, .Rows(0)("CummulativeTax"))
                YearlyTax = IIf(IsDBNull(.Rows(0)("YearlyTax")), 0, .Rows(0)("YearlyTax"))
                FiscalAmount = IIf(IsDBNull(.Rows(0)("FiscalAmount")), 0, .Rows(0)("FiscalAmount"))
                ExcessInterest = IIf(IsDBNull(.Rows(0)("ExcessInterest")), 0, .Rows(0)("ExcessInterest"))
                MaturityProvision = IIf(IsDBNull(.Rows(0)("MaturityProvision")), 0, .Rows(0)("MaturityProvision"))
                Product = IIf(IsDBNull(.Rows(0)("Product")), 0, .Rows(0)("Product"))
                AccumulateInterest = IIf(IsDBNull(.Rows(0)("AccumulateInterest")), 0, .Rows(0)("AccumulateInterest"))
                TdsMaturity = IIf(IsDBNull(.Rows(0)("TdsMaturity")), 0, .Rows(0)("TdsMaturity"))
                MaturityProvDate = IIf(IsDBNull(.Rows(0)("MaturityProvDate")), DBNull.Value, .Rows(0)("MaturityProvDate"))
                OriginalDepoDate = IIf(IsDBNull(.Rows(0)("OriginalDepoDate")), DBNull.Value, .Rows(0)("OriginalDepoDate"))
                OriginalReceiptNo = IIf(IsDBNull(.Rows(0)("OriginalReceiptNo")), "", .Rows(0)("OriginalReceiptNo"))
                DateOfDeposit = IIf(IsDBNull(.Rows(0)("DateOfDeposit")), DBNull.Value, .Rows(0)("DateOfDeposit"))
                RenewalDate = IIf(IsDBNull(.Rows(0)("RenewalDate")), DBNull.Value, .Rows(0)("RenewalDate"))
                NoOfRenewal = IIf(IsDBNull(.Rows(0)("NoOfRenewal")), 0, .Rows(0)("NoOfRenewal"))
                TotalRenewal = IIf(IsDBNull(.Rows(0)("TotalRenewal")), 0, .Rows(0)("TotalRenewal"))
                SBLinkBranchCode = IIf(IsDBNull(.Rows(0)("SBLinkBranchCode")), 0, .Rows(0)("SBLinkBranchCode"))
                SBLinkAccount = IIf(IsDBNull(.Rows(0)("SBLinkAccount")), 0, .Rows(0)("SBLinkAccount"))
                FirstDeposit = IIf(IsDBNull(.Rows(0)("FirstDeposit")), 0, .Rows(0)("FirstDeposit"))
                RDtoFDLinkBranchCode = IIf(IsDBNull(.Rows(0)("RDtoFDLinkBranchCode")), 0, .Rows(0)("RDtoFDLinkBranchCode"))
                RDtoFDLinkAccount = IIf(IsDBNull(.Rows(0)("RDtoFDLinkAccount")), 0, .Rows(0)("RDtoFDLinkAccount"))
                ByOldRate = IIf(IsDBNull(.Rows(0)("ByOldRate")), 0, .Rows(0)("ByOldRate"))
                IntFrequency = IIf(IsDBNull(.Rows(0)("IntFrequency")), 0, .Rows(0)("IntFrequency"))
                ' FDRprinted, FDRinCostody, Lien and similar indicator columns default to the
                ' number 0 rather than False, unlike the three flags further down.
                FDRprinted = IIf(IsDBNull(.Rows(0)("FDRprinted")), 0, .Rows(0)("FDRprinted"))
                FDRinCostody = IIf(IsDBNull(.Rows(0)("FDRinCostody")), 0, .Rows(0)("FDRinCostody"))
                Lien = IIf(IsDBNull(.Rows(0)("Lien")), 0, .Rows(0)("Lien"))
                LienReference = IIf(IsDBNull(.Rows(0)("LienReference")), 0, .Rows(0)("LienReference"))
                InterestPayment = IIf(IsDBNull(.Rows(0)("InterestPayment")), 0, .Rows(0)("InterestPayment"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                ReceiptPrintCnt = IIf(IsDBNull(.Rows(0)("ReceiptPrintCnt")), 0, .Rows(0)("ReceiptPrintCnt"))
                ' LastPrintDate defaults to "" rather than DBNull.Value. A NULL here therefore
                ' loads as empty text, while the dates above load as DBNull.
                LastPrintDate = IIf(IsDBNull(.Rows(0)("LastPrintDate")), "", .Rows(0)("LastPrintDate"))
                IsFwdChqIssued = IIf(IsDBNull(.Rows(0)("IsFwdChqIssued")), 0, .Rows(0)("IsFwdChqIssued"))
                InterestCreditToAccount = IIf(IsDBNull(.Rows(0)("InterestCreditToAccount")), 0, .Rows(0)("InterestCreditToAccount"))
                MaturityCrAcNo = IIf(IsDBNull(.Rows(0)("MaturityCrAcNo")), 0, .Rows(0)("MaturityCrAcNo"))
                TDSFromAcNo = IIf(IsDBNull(.Rows(0)("TDSFromAcNo")), 0, .Rows(0)("TDSFromAcNo"))
                RenewInstruction = IIf(IsDBNull(.Rows(0)("RenewInstruction")), 0, .Rows(0)("RenewInstruction"))
                RenewalPeriodDays = IIf(IsDBNull(.Rows(0)("RenewalPeriodDays")), 0, .Rows(0)("RenewalPeriodDays"))
                RenewalPeriodMonth = IIf(IsDBNull(.Rows(0)("RenewalPeriodMonth")), 0, .Rows(0)("RenewalPeriodMonth"))
                RenewWithInterest = IIf(IsDBNull(.Rows(0)("RenewWithInterest")), 0, .Rows(0)("RenewWithInterest"))
                EnticipatedTDS = IIf(IsDBNull(.Rows(0)("EnticipatedTDS")), 0, .Rows(0)("EnticipatedTDS"))
                EnticipatedInterest = IIf(IsDBNull(.Rows(0)("EnticipatedInterest")), 0, .Rows(0)("EnticipatedInterest"))
                ReceiptInCustody = IIf(IsDBNull(.Rows(0)("ReceiptInCustody")), 0, .Rows(0)("ReceiptInCustody"))
                ' Uses Not IsDate instead of IsDBNull, so any value not recognised as a date
                ' becomes "", and that includes DBNull. Example: NULL gives IsDate False, so
                ' CustodyDate = "". A stored valid date gives IsDate True and is passed through
                ' unchanged.
                CustodyDate = IIf(Not IsDate(.Rows(0)("CustodyDate")), "", .Rows(0)("CustodyDate"))
                CustodyRemarks = IIf(IsDBNull(.Rows(0)("CustodyRemarks")), "", .Rows(0)("CustodyRemarks"))
                CustodyOperator = IIf(IsDBNull(.Rows(0)("CustodyOperator")), 0, .Rows(0)("CustodyOperator"))
                CustodySupervisor = IIf(IsDBNull(.Rows(0)("CustodySupervisor")), 0, .Rows(0)("CustodySupervisor"))
                IsCustodyAuthorised = IIf(IsDBNull(.Rows(0)("IsCustodyAuthorised")), 0, .Rows(0)("IsCustodyAuthorised"))
                ' CustodyRevokeDate follows the same IsDate rule as CustodyDate, so an unrevoked
                ' custody with a NULL date loads as "".
                CustodyRevokeDate = IIf(Not IsDate(.Rows(0)("CustodyRevokeDate")), "", .Rows(0)("CustodyRevokeDate"))
                CustodyRevokeOperator = IIf(IsDBNull(.Rows(0)("CustodyRevokeOperator")), 0, .Rows(0)("CustodyRevokeOperator"))
                CustodyRevokeSupervisor = IIf(IsDBNull(.Rows(0)("CustodyRevokeSupervisor")), 0, .Rows(0)("CustodyRevokeSupervisor"))
                IsCustodyRevokeAuthorised = IIf(IsDBNull(.Rows(0)("IsCustodyRevokeAuthorised")), 0, .Rows(0)("IsCustodyRevokeAuthorised"))
                RevokeNode = IIf(IsDBNull(.Rows(0)("RevokeNode")), 0, .Rows(0)("RevokeNode"))
                CustodyNode = IIf(IsDBNull(.Rows(0)("CustodyNode")), 0, .Rows(0)("CustodyNode"))
                ExtConvRenInd = IIf(IsDBNull(.Rows(0)("ExtConvRenInd")), 0, .Rows(0)("ExtConvRenInd"))
                ' IntThroughECS, FDODActivated and TDSRecoverable are the only columns here that
                ' default to False. A NULL in any of them therefore loads as a Boolean off rather
                ' than as 0.
                IntThroughECS = IIf(IsDBNull(.Rows(0)("IntThroughECS")), False, .Rows(0)("IntThroughECS"))
                ECSRefAuto = IIf(IsDBNull(.Rows(0)("ECSRefAuto")), 0, .Rows(0)("ECSRefAuto"))
                FDODActivated = IIf(IsDBNull(.Rows(0)("FDODActivated")), False, .Rows(0)("FDODActivated"))
                TDSRecoverable = IIf(IsDBNull(.Rows(0)("TDSRecoverable")), False, .Rows(0)("TDSRecoverable"))
                ' The interest credit split is read as five account/percentage pairs, IntCrAcNo1
                ' with IntCrPerc1 through IntCrAcNo5 with IntCrPerc5. Each member of a pair
                ' defaults to 0 separately, so an unused slot loads as account 0 with 0 percent.
                IntCrAcNo1 = IIf(IsDBNull(.Rows(0)("IntCrAcNo1")), 0, .Rows(0)("IntCrAcNo1"))
                IntCrPerc1 = IIf(IsDBNull(.Rows(0)("IntCrPerc1")), 0, .Rows(0)("IntCrPerc1"))
                IntCrAcNo2 = IIf(IsDBNull(.Rows(0)("IntCrAcNo2")), 0, .Rows(0)("IntCrAcNo2"))
                IntCrPerc2 = IIf(IsDBNull(.Rows(0)("IntCrPerc2")), 0, .Rows(0)("IntCrPerc2"))
                IntCrAcNo3 = IIf(IsDBNull(.Rows(0)("IntCrAcNo3")), 0, .Rows(0)("IntCrAcNo3"))
                IntCrPerc3 = IIf(IsDBNull(.Rows(0)("IntCrPerc3")), 0, .Rows(0)("IntCrPerc3"))
                IntCrAcNo4 = IIf(IsDBNull(.Rows(0)("IntCrAcNo4")), 0, .Rows(0)("IntCrAcNo4"))
                IntCrPerc4 = IIf(IsDBNull(.Rows(0)("IntCrPerc4")), 0, .Rows(0)("IntCrPerc4"))
                IntCrAcNo5 = IIf(IsDBNull(.Rows(0)("IntCrAcNo5")), 0, .Rows(0)("IntCrAcNo5"))
                IntCrPerc5 = IIf(IsDBNull(.Rows(0)("IntCrPerc5")), 0, .Rows(0)("IntCrPerc5"))
                ' The maturity credit split uses the same five-pair layout as the interest split,
                ' from MatCrAcNo1 with MatCrPerc1 to MatCrAcNo5 with MatCrPerc5, with 0 for any
                ' NULL.
                MatCrAcNo1 = IIf(IsDBNull(.Rows(0)("MatCrAcNo1")), 0, .Rows(0)("MatCrAcNo1"))
                MatCrPerc1 = IIf(IsDBNull(.Rows(0)("MatCrPerc1")), 0, .Rows(0)("MatCrPerc1"))
                MatCrAcNo2 = IIf(IsDBNull(.Rows(0)("MatCrAcNo2")), 0, .Rows(0)("MatCrAcNo2"))
                MatCrPerc2 = IIf(IsDBNull(.Rows(0)("MatCrPerc2")), 0, .Rows(0)("MatCrPerc2"))
                MatCrAcNo3 = IIf(IsDBNull(.Rows(0)("MatCrAcNo3")), 0, .Rows(0)("MatCrAcNo3"))
                MatCrPerc3 = IIf(IsDBNull(.Rows(0)("MatCrPerc3")), 0, .Rows(0)("MatCrPerc3"))
                MatCrAcNo4 = IIf(IsDBNull(.Rows(0)("MatCrAcNo4")), 0, .Rows(0)("MatCrAcNo4"))
                MatCrPerc4 = IIf(IsDBNull(.Rows(0)("MatCrPerc4")), 0, .Rows(0)("MatCrPerc4"))
                MatCrAcNo5 = IIf(IsDBNull(.Rows(0)("MatCrAcNo5")), 0, .Rows(0)("MatCrAcNo5"))
                MatCrPerc5 = IIf(IsDBNull(.Rows(0)("MatCrPerc5")), 0, .Rows(0)("MatCrPerc5"))
                PostingStatus = IIf(IsDBNull(.Rows(0)("PostingStatus")), 0, .Rows(0)("PostingStatus"))
                ' DailyAuto defaults to 0 like the other numeric references. DailyTrnDate on the
                ' next line goes through GetDateFromDB, as ClgTrnDate does.
                DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")), 0, .Rows(0)("DailyAuto"))
                DailyTrnDate = Me.GetDateFromDB(.Rows(0)("DailyTrnDate"))
                DepNo = IIf(IsDBNull(.Rows(0)("DepNo")), 0, .Rows(0)("DepNo"))
                ' Five nominee groups follow, each with the same six fields: name, relation code,
                ' relation name, birth date, percentage and customer number. Names default to "",
                ' codes and numbers to 0, and birth dates pass through GetDateFromDB. A slot with
                ' no nominee therefore loads as empty text and zeros.
                NomNm1 = IIf(IsDBNull(.Rows(0)("NomNm1")), "", .Rows(0)("NomNm1"))
                NomRelCd1 = IIf(IsDBNull(.Rows(0)("NomRelCd1")), 0, .Rows(0)("NomRelCd1"))
                NomRelNm1 = IIf(IsDBNull(.Rows(0)("NomRelNm1")), "", .Rows(0)("NomRelNm1"))
                NomBirthDate1 = Me.GetDateFromDB(.Rows(0)("NomBirthDate1"))
                NomPerc1 = IIf(IsDBNull(.Rows(0)("NomPerc1")), 0, .Rows(0)("NomPerc1"))
                NomCustNo1 = IIf(IsDBNull(.Rows(0)("NomCustNo1")), 0, .Rows(0)("NomCustNo1"))
                NomNm2 = IIf(IsDBNull(.Rows(0)("NomNm2")), "", .Rows(0)("NomNm2"))
                NomRelCd2 = IIf(IsDBNull(.Rows(0)("NomRelCd2")), 0, .Rows(0)("NomRelCd2"))
                NomRelNm2 = IIf(IsDBNull(.Rows(0)("NomRelNm2")), "", .Rows(0)("NomRelNm2"))
                ' The second nominee's birth date is handled by GetDateFromDB, exactly like the
                ' other four nominee birth dates.
                NomBirthDate2 = Me.GetDateFromDB(.Rows(0)("NomBirthDate2"))
                NomPerc2 = IIf(IsDBNull(.Rows(0)("NomPerc2")), 0, .Rows(0)("NomPerc2"))
                NomCustNo2 = IIf(IsDBNull(.Rows(0)("NomCustNo2")), 0, .Rows(0)("NomCustNo2"))
                NomNm3 = IIf(IsDBNull(.Rows(0)("NomNm3")), "", .Rows(0)("NomNm3"))
                NomRelCd3 = IIf(IsDBNull(.Rows(0)("NomRelCd3")), 0, .Rows(0)("NomRelCd3"))
                NomRelNm3 = IIf(IsDBNull(.Rows(0)("NomRelNm3")), "", .Rows(0)("NomRelNm3"))
                NomBirthDate3 = Me.GetDateFromDB(.Rows(0)("NomBirthDate3"))
                NomPerc3 = IIf(IsDBNull(.Rows(0)("NomPerc3")), 0, .Rows(0)("NomPerc3"))
                NomCustNo3 = IIf(IsDBNull(.Rows(0)("NomCustNo3")), 0, .Rows(0)("NomCustNo3"))
                NomNm4 = IIf(IsDBNull(.Rows(0)("NomNm4")), "", .Rows(0)("NomNm4"))
                NomRelCd4 = IIf(IsDBNull(.Rows(0)("NomRelCd4")), 0, .Rows(0)("NomRelCd4"))
                NomRelNm4 = IIf(IsDBNull(.Rows(0)("NomRelNm4")), "", .Rows(0)("NomRelNm4"))
                NomBirthDate4 = Me.GetDateFromDB(.Rows(0)("NomBirthDate4"))
                NomPerc4 = IIf(IsDBNull(.Rows(0)("NomPerc4")), 0, .Rows(0)("NomPerc4"))
                NomCustNo4 = IIf(IsDBNull(.Rows(0)("NomCustNo4")), 0, .Rows(0)("NomCustNo4"))
                ' The fifth nominee group is the last one. Adding a sixth would need both new
                ' columns in rsMain and new lines here.
                NomNm5 = IIf(IsDBNull(.Rows(0)("NomNm5")), "", .Rows(0)("NomNm5"))
                NomRelCd5 = IIf(IsDBNull(.Rows(0)("NomRelCd5")), 0, .Rows(0)("NomRelCd5"))
                NomRelNm5 = IIf(IsDBNull(.Rows(0)("NomRelNm5")), "", .Rows(0)("NomRelNm5"))
                NomBirthDate5 = Me.GetDateFromDB(.Rows(0)("NomBirthDate5"))
                NomPerc5 = IIf(IsDBNull(.Rows(0)("NomPerc5")), 0, .Rows(0)("NomPerc5"))
                NomCustNo5 = IIf(IsDBNull(.Rows(0)("NomCustNo5")), 0, .Rows(0)("NomCustNo5"))
                ' Remarks are read as two text/type pairs. The text defaults to "" and the type
                ' code to 0.
                Remarks1 = IIf(IsDBNull(.Rows(0)("Remarks1")), "", .Rows(0)("Remarks1"))
                RemarksType1 = IIf(IsDBNull(.Rows(0)("RemarksType1")), 0, .Rows(0)("RemarksType1"))
                Remarks2 = IIf(IsDBNull(.Rows(0)("Remarks2")), "", .Rows(0)("Remarks2"))
                RemarksType2 = IIf(IsDBNull(.Rows(0)("RemarksType2")), 0, .Rows(0)("RemarksType2"))
                ' TenderDepositName is the last column copied. A new column added to the record
                ' needs both a line here and the column in the query that fills rsMain, or the
                ' indexer throws for the missing name.
                TenderDepositName = IIf(IsDBNull(.Rows(0)("TenderDepositName")), "", .Rows(0)("TenderDepositName"))

            End With

        Catch ex As Exception
            ' Any failure above, including a missing row or column or a failed conversion, is
            ' rethrown as the exception LANVOVEXError builds from the original, tagged with this
            ' routine's name and g_modName.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

#End Region
End Class
