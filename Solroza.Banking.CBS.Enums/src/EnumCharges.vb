''' <summary>
''' Holds a single nested enumeration that gives each kind of charge a fixed integer code. The class
''' has no members of its own, so callers name the codes as EnumCharges.ChargesEnum.&lt;member&gt;.
''' </summary>
Public Class EnumCharges

    ''' <summary>
    ''' No underlying type is given, so the enum is Integer-based. Every member sets its value
    ''' explicitly, so reordering or inserting members never shifts an existing code. Renumbering a
    ''' member changes the integer it converts to, which matters for any stored or compared code.
    ''' </summary>
    Public Enum ChargesEnum

        ''' <summary>
        ''' Codes come in blocks with gaps between them, for example 1 to 15, then 21, then 31 to
        ''' 40. Casting a number from a gap, such as 16, to ChargesEnum still succeeds. The result
        ''' has no name, so ToString returns the digits and Enum.IsDefined returns False.
        ''' </summary>
        chgAccountOpenCharges = 1
        chgAccountFreeze = 2
        chgAccountTemporaryInactive = 3
        chgUtilityServiceCharges = 4
        chgChequebookIssueCharges = 5
        chgStoppaymentIssue = 6
        chgStoppaymentReversal = 7
        chgDuplicatePassbookIssue = 8
        chgDuplicateVarientStatement = 9
        chgInwardClearingReturn = 10
        chgOutwardClearingReturn = 11
        chgSICharges = 12
        chgAccountClosingCharges = 13
        chgSIPostageCharges = 14
        chgPassbookIssue = 15
        ''' <summary>
        ''' This is the only code between 16 and 30.
        ''' </summary>
        chgTravellingExpenses = 21
        chgDraftIssueCharges = 31
        chgDraftDuplicateIssue = 32
        chgDraftRevalidate = 33
        chgDraftCancelCharges = 34
        chgBCIssueCharges = 35
        chgBCDuplicateIssueCharges = 36
        chgBCRevalidate = 37
        chgBCCancelCharges = 38
        chgMTTTCharges = 39
        chgTravellersCheque = 40
        chgFDDuplicatePrint = 51
        chgRDPassbookPrintDuplicate = 52
        chgRDPenalCharges = 53
        chgOCCCommissionExchange = 71
        chgOCCPostage = 72
        chgOBCCommissionExchange = 73
        chgOBCPostage = 74
        chgICCCommission = 75
        chgIBCCommission = 76
        chgICCPostage = 77
        chgIBCPostage = 78
        chgOCCReturnCharges = 79
        chgOBCReturnCharges = 80
        chgIBCReturnCharges = 81
        chgICCReturnCharges = 82
        ''' <summary>
        ''' The 101 block skips 112, and the next member is 113.
        ''' </summary>
        chgCallDepositReceipt = 101
        chgRemmittanceAgaTenderofCash = 102
        chgIssuanceofSolvencyCertf = 103
        chgRegisteringDeathMarriage = 104
        chgIssuingCertificatePertaining = 105
        chgIssueofNoDueCertificates = 106
        chgAttestationofCustomer = 107
        chgCollectionofineterstdw = 108
        chgPurchaseSaleRedemption = 109
        chgCollectionofDepositReceipts = 110
        chgHandlingofCashDepWith = 111
        chgAllTypePostageOrdinary = 113
        chgBankGuaranteeCommission = 121
        chgBankGuaranteeConcessional = 122
        chgBankGuaranteeExchange = 123
        chgBankGuaranteeCharges = 124
        chgLetterofCerditCommission = 131
        chgLCConcessional = 134
        chgStatementCharges = 151
        chgInwardClearingTransaction = 152
        chgOutwardClearingTransaction = 153
        chgAccountINOperativeDormant = 154
        chgAverageBalance = 155
        chgFolioEntryCharges = 156
        chgChargesOnLimit = 157
        chgMinimumBalanceCharges = 158
        chgInspectionCharges = 159
        chgUnUtilisedLimitCharges = 160
        chgWithdrawalCharges = 161
        chgCustodianCharges = 162
        chgSealedCoversCharges = 163
        chgSealedBoxesCharges = 164
        chgBank = 165
        chgOtherBank = 166
        chgATMDebitOtherATMCard = 167
        chgABBTransaction = 168
        chgCreditCard = 169
        chgDebitCard = 170
        chgDormantAcCharges = 171
        chgSweepCharges = 172
        chgSweepReverseCharges = 173
        chgBCPOLost = 174
        ''' <summary>
        ''' The 151 block runs without a break up to 176, then skips 177 and ends at 178.
        ''' </summary>
        chgDraftIssueExchange = 175
        chgMTTTIssueExchange = 176
        chgBCPOStopPay = 178
        chgSafeCustody = 201
        chgDailyDepositAgentComm = 211
        chgFundsSweep = 801
        ''' <summary>
        ''' Declaration order does not affect values. Enum.GetValues returns members sorted by
        ''' value, so 9999 comes after 9052 there, even though it is declared before 1001.
        ''' </summary>
        chgTravellingCharges = 9999
        chgSolvencyCertificate = 1001
        chgLienNoting = 1011
        chgLoanAdvRecovery = 9014
        chgPPFAgentCommission = 9016
        chgBrokerage = 9017
        chgGovtBondCommission = 9018
        ''' <summary>
        ''' Here 9015 is declared after 9018, and no member takes 9020. Lookups and casts depend
        ''' only on the numeric value, not on where a member is declared.
        ''' </summary>
        chgECSReturn = 9015
        chgCashDepositForClg = 9019
        chgChequebookPostageCharges = 9021
        chgECSTransactionCharges = 9022
        chgInwClgReturnPostages = 9023
        chgOutwardClgReturnPostages = 9024
        chgLoanProcessCharges = 9025
        chgCashHandlingCharges = 9026
        chgMobilBankingCharges = 9027
        chgRTGSCharges = 9028
        chgLoanAppraisalCharges = 9029
        chgLoanRiskFundAmount = 9030
        chgRDAgentcommission = 9031
        chgCashDepositForAvgBalance = 9032
        chgInterBranchCharges = 9033
        chgSICreationCharges = 9034
        chgSIUnExecutionCharges = 9035
        chgDuplicateCardIssue = 9036
        chgFDPrematurePenalty = 9037
        chgLoanNoticeChg = 9038
        chgOCCPurchaseChg = 9039
        chgMoneyExchange = 9040
        chgLockerOperationCharges = 9041
        chgLoanAdvanceRepayCharges = 9042
        chgLoanPrecloseLegalCharges = 9043
        chgFrankingCharges = 9044
        chgPortfolioMgmtCharges = 9045
        chgFICharges = 9046
        ''' <summary>
        ''' After 9047 the codes skip 9048 and resume at 9049.
        ''' </summary>
        chgDailyDepCommReversal = 9047
        chgThirdPartyTransfer = 9049
        chgGroupTransfer = 9050
        ''' <summary>
        ''' Unlike every other member, these last two names have no "chg" prefix. Code that picks
        ''' members by matching that prefix, for example by filtering Enum.GetNames, will leave them
        ''' out.
        ''' </summary>
        IssueofBCShare = 9051
        CardIssueCharges = 9052

    End Enum

End Class
