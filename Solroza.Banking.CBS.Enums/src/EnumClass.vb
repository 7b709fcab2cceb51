''' <summary>
''' Defines the numeric codes that the data and business layers pass between methods and compare
''' with stored columns. The codes are enums nested in one class and reached as
''' EnumClass.Name.Member; myListOptions, for example, steers dZones.GetList. Nothing here executes.
''' A member with no initializer takes the previous member's value plus one, and a leading one takes
''' 0, so a member pinned to a number already in use shares it with the earlier name, and a jump
''' leaves the numbers in between without a name. Inserting, deleting or reordering an unpinned
''' member renumbers every later unpinned member of that enum, which changes what is written to and
''' matched against the database. BankConstantEnum, BusinessEnums, GeneralEnum and basEnum only add
''' a level of grouping, ImpDailyAscii is empty, and the Database enum sits outside the class.
''' </summary>
Public Class EnumClass

    ''' <summary>
    ''' Credit is the lone member and so 0, the value any unassigned variable of this type already
    ''' holds; a field never set reads as Credit.
    ''' </summary>
    Public Enum AcAccessEnum
        Credit
    End Enum

    ''' <summary>
    ''' Add 0, Modify 1, AuthorisationMode 2, numbered by position, so a member inserted above
    ''' AuthorisationMode would change its stored number.
    ''' </summary>
    Public Enum AcAddEditEnum
        Add
        Modify
        AuthorisationMode
    End Enum

    Public Enum AcBaseType
        Incomes
        Advances
        Loans
    End Enum

    Public Enum AccessFromOtherBranchEnum
        No
    End Enum

    Public Enum AccNatureEnum
        anSystem
    End Enum

    ''' <summary>
    ''' Loan 0 through GLAc 8, numbered by position. Deposits is 1 here while
    ''' AccountBaseTypeEnum.Deposit is 0, so a value of one enum cannot stand in for the other by
    ''' number.
    ''' </summary>
    Public Enum AccountBaseEnum
        Loan
        Deposits
        PL
        TermLoans
        LoanAc
        SBGroupAc
        CurrntDepGroupAc
        DeptGrpAc
        GLAc
    End Enum

    ''' <summary>
    ''' The four implicit members come first: Deposit 0, GeneralLedgerOrProfitAndLoss 1, Loan 2,
    ''' OtherLiability 3. The pinned members below then reset the count.
    ''' </summary>
    Public Enum AccountBaseTypeEnum
        Deposit
        GeneralLedgerOrProfitAndLoss
        Loan
        OtherLiability
        ''' <summary>
        ''' Pinned to 2, the same number as Loan. The two names compare equal, a stored 2 satisfies
        ''' a test for either, and ToString of the value cannot be relied on to give one particular
        ''' name.
        ''' </summary>
        AccountBaseTypeLimit = 2
        ''' <summary>
        ''' Pinned to 5, which leaves 4 without a name; the members below count on from here.
        ''' </summary>
        AccountBaseTypeRecurringDeposits = 5
        ''' <summary>
        ''' Takes 6 from the member above, so LoanAdvance is 7 and Term_Deposits is 8.
        ''' </summary>
        AccountBaseTypeLoanAccount
        LoanAdvance
        Term_Deposits
    End Enum

    Public Enum AccountClass
        GLAccount
    End Enum

    Public Enum AccountGetOptionsEnum
        AccountGetAuthorise
        FOREDIT
    End Enum

    ''' <summary>
    ''' Ten implicit heads from LoanCharges 0 to LoanDuePenal 9; for example, LoanInterest is 6,
    ''' LoanDueInterest 7 and NPAInterest 8.
    ''' </summary>
    Public Enum AccountHeadTypesEnum
        LoanCharges
        InsuranceCharges
        DBMSCharges
        BCShareCharges
        PenalOnChgReceivable
        LoanPenalInterest
        LoanInterest
        LoanDueInterest
        NPAInterest
        LoanDuePenal
    End Enum

    Public Enum AccountLienEnum
        Released
    End Enum

    ''' <summary>
    ''' Twenty-seven natures numbered 0 to 26 by position: CashGl 11, CashInHand 15, LoanAccount 16,
    ''' Liability 17, Asset 26. A member added anywhere but the end shifts every later number.
    ''' Liability is 0 in GLAccountNatureEnum and 6 in GLPLAccountNatureEnum.
    ''' </summary>
    Public Enum AccountNatureEnum
        SavingBankAccount
        CurrentBankAccount
        DepositsForPl
        BankingAProfitLossAccount
        IncomeDepition
        Commision
        OtherExpensesMinor
        Others
        Deposition
        Todaly
        OemiumA
        CashGl
        MiscrlAnouss
        BadDoubtfulDebts
        OtherExpenses
        CashInHand
        LoanAccount
        Liability
        MiscLiability
        Expendeture
        Income
        InstrumentIssue
        ProvisionAC
        CITA
        DemandDraft
        PayOrder
        Asset
    End Enum

    Public Enum AccountNatureTypes
        Loans
        DepositAc
    End Enum

    ''' <summary>
    ''' Thirty-five steps numbered 0 (ScreenVerification) to 34 (DailyDeposit); Modify is 24, cfNone
    ''' 32 and Not_Done_Yet 33, so neither of the last two is the zero default.
    ''' </summary>
    Public Enum AccountOpeningProcessEnum
        ScreenVerification
        AcOpProcessMultipleAcCustomerChange
        ACCOUNT_IN_MULTIPLECURRENCY
        GeneralDetails
        Signatures
        JointNames
        Nominee
        PowerOfAttorney
        StatisticsCodes
        SuretyNames
        LimitsAndSecurity
        TDLinking
        BulkAccountOpening
        Remarks
        Loan
        Disbursement
        RepaySchedule
        Charges
        DrInterest
        CrInterest
        PenalInterest
        PenalInterestCalculation
        AgclgInt
        DepositMaster
        Modify
        CorrectionMenu
        LoanAccountModification
        AdminMails
        Other
        AcMembers
        EditPowerOfAttorney
        CurrentAccount
        cfNone
        Not_Done_Yet
        DailyDeposit
    End Enum

    Public Enum AccountOperationModeEnum
        SingleOperation
    End Enum

    Public Enum AccountPrimaryScreenProcess
        YesInc
    End Enum

    ''' <summary>
    ''' Done 0 and Not_Required 1. A variable of this type that is never assigned is 0 and so
    ''' already reads as Done.
    ''' </summary>
    Public Enum AccountProcessFlagEnum
        Done
        Not_Required
    End Enum

    Public Enum AccountProcessOverEnum
        COMPLETED
    End Enum

    ''' <summary>
    ''' The count starts with AccountClosed at 9 and rises by one per member to heConverted at 61:
    ''' Active 11, Frozen 12, Written_off 18, Normal 48, NPA 53, Deleted 59. No member is 0 to 8, so
    ''' a zero or default value matches none of them. Converting an unlisted integer with CType
    ''' raises no error but yields a value with no name.
    ''' </summary>
    Public Enum AccountStatusEnum
        AccountClosed = 9
        Redeemed
        Active
        Frozen
        InOperativeAccount
        InCompleteApplication
        CHEQUE_BOOK_NOT_ISSUED_ALLOWED
        RenewedAccount
        OpenAccount
        Written_off
        Suspense
        Dead
        Inactive
        ActiveDormant
        InactiveDormant
        Cancelled
        Regular
        dormantAccounts
        Operative
        Allocated
        DeadAccount_2
        NonOperative
        StopPayment
        AcReserved
        Locked
        ''' <summary>
        ''' AccountStatusNotAvailable is 34 by position, not 0; an unread status left at its default
        ''' does not equal it.
        ''' </summary>
        AccountStatusNotAvailable
        AccountStatusMinorStd
        AccountStatusBookNotHanded
        AccountStatusOnlyNonCashTrn
        AccountStatusRenewal
        AccountStatusSanctionRen
        AccountStatusStockDue
        AccountStatusInsuranceDue
        AccountPassingWithAgainstClearing
        AccountStatusDebit
        AccountStatusVoucherGen
        AccountStatusPassingIndRestrict
        AccountStatusPendingClearing
        AccountStatusOverDrawn
        Normal
        WithdrawalStopped
        OperationsStopped
        SuitFile
        Decree
        NPA
        PartDormant
        Transfered
        asMatured
        asPartialFreezed
        asTransactionStopped
        Deleted
        Recalled
        heConverted
    End Enum

    ''' <summary>
    ''' TermLoan 0, GLPL 1, GLCash 2, GL 3, PL 4. ACTypeEnum also has GL, at 0, in a separate type.
    ''' </summary>
    Public Enum AccountTypeEnum
        TermLoan
        GLPL
        GLCash
        GL
        PL
    End Enum

    Public Enum AccountTypesEnum
        ToChkForNewCrline
    End Enum

    ''' <summary>
    ''' FreezeAc 0, FreezRejected 1, UnFreeze 2, UNFreezRejected 3, numbered by declaration order.
    ''' </summary>
    Public Enum AcFreezEnum
        FreezeAc
        FreezRejected
        UnFreeze
        UNFreezRejected
    End Enum

    Public Enum AcGroup
        Account
    End Enum

    Public Enum AchenatureEn
        RemitAcpointer
        PtRemitGatewayAc
        Cash
    End Enum

    Public Enum ActionTypeEnum
        DML
    End Enum

    Public Enum ACTypeEnum
        GL
    End Enum

    ''' <summary>
    ''' Both values are pinned, so reordering changes nothing; 0 to 7 have no name.
    ''' UserIndicator.Discarded and ChequeBookIndicatorEnum.Cancelled also use 9.
    ''' </summary>
    Public Enum ACTypeStatus
        Deleted = 8
        Closed = 9
    End Enum

    ''' <summary>
    ''' The codes up to InternetTransferToRegisteredBenepaidToBanks are pinned: 52-55, 59-62, 75 and
    ''' 78-80. From LoanOverdue on, each member counts up from 80, so LoanOverdue is 81, NPAMARKING
    ''' 86, Low_Balance 117 and LetterofCreditexpirydate 125. The numbers 56-58, 63-74 and 76-77
    ''' have no name.
    ''' </summary>
    Public Enum AlertType
        PayNSaveCash = 52
        SBInterestCredited = 53
        SBInterestDebited = 54
        cashDeositAtCashDeposit = 55
        CashWithdrawalAtATM = 59
        Salary = 60
        InterestCode = 61
        CashBackATPOS = 62
        cashDeositAtATM = 75
        InternetTransferToRegisteredBenepaidToInsurance = 78
        InternetTransferToRegisteredBenepaidToOthers = 79
        InternetTransferToRegisteredBenepaidToBanks = 80
        ''' <summary>
        ''' This is the first implicit alert, 81, one past the pinned 80. Adding an alert anywhere
        ''' below renumbers every alert after it.
        ''' </summary>
        LoanOverdue
        LoanMaturity
        PromoScheme
        InwardRequestByCMS
        CreditClg
        NPAMARKING
        WEEKLYBALCONFIRMATION
        DailyBalanceMessage
        AdvanceOverDueAmtCA
        AccountStatusChanged
        NewChequeBookAllotted
        NetBankingActiveDeactive
        ICCRealised
        Account_Signatory_photo_signature_is_changed
        Changes_in_Customer_Photo_Signature
        Address_Changes_in_Customer
        RetOutwardCheque
        RetInwardCheque
        EmailAcctAct
        Welcome_Message
        ATM_Welcome_Message
        Email_Alert_Activation
        LicenceExpireReminder
        LimitAmountModified
        InsuranceRenewal
        WeeklyBalance
        MonthlyBalance
        Limit_Next_Review_Date_Due
        LimitDocumentExpiry
        SecurityStockExpiry
        LimitExpiry
        RDInstallmentDue
        NextSIDue
        LockerRentDue
        BANK_GUARANTEE_MATURITY_ALERTS
        STOCK_STATEMENT_DUE_ALERTS
        Low_Balance
        Debit_Interest_Rate_Change
        Loan_Due_Instalment_Alert
        Deposit_Maturity_Date_Due_Alert
        bonaFideRefund
        ChargesDebited
        ACCOUNTOPENED
        ScheduleInstructionnotExecuted
        LetterofCreditexpirydate
    End Enum

    ''' <summary>
    ''' MobAlert 0, eBankAlert 1, EmailAlert 2.
    ''' </summary>
    Public Enum AlertTypesEnum
        MobAlert
        eBankAlert
        EmailAlert
    End Enum

    Public Enum AllowAccessFromOtherBranchEnum
        IsAllowed
    End Enum

    Public Enum AllowInternetTransactionEnum
        NotAllow
    End Enum

    Public Enum ApprovalStatusEnum
        Authorized
    End Enum

    ''' <summary>
    ''' APPROVED 1, UNAPPROVED 0 and REJECTED 2 are pinned, so their order does not matter.
    ''' </summary>
    Public Enum ApprovedYesNoEnum
        APPROVED = 1
        UNAPPROVED = 0
        REJECTED = 2
        ''' <summary>
        ''' This member has no initializer and follows REJECTED, so it is 3. Placing it directly
        ''' after UNAPPROVED would make it 1 and equal to APPROVED.
        ''' </summary>
        AUTHORISATIONTRANSACTIONDEFAULTVALUE
    End Enum

    Public Enum ASLiLBalAccNatEnum
        gLiability
    End Enum

    Public Enum AuthenticationEnum
        AuthDataUpdated
        AuthUnauthorised
        AuthTransactionCreated
    End Enum

    ''' <summary>
    ''' PassEntry 0 and RejectEntry 1.
    ''' </summary>
    Public Enum AuthoEnum
        PassEntry
        RejectEntry
    End Enum

    ''' <summary>
    ''' 193 implicit members numbered 0 to 192 by position: InterestPayment 0, Supervisor 5, None 6,
    ''' AccountAutho 54, StopPayRvFC 192. None is not the zero default; a value left unset reads as
    ''' InterestPayment.
    ''' </summary>
    Public Enum AuthoIDEnum
        InterestPayment
        AccountClosing
        CustomerAccountPass
        LimitAccount_Pass
        AccountOpening
        Supervisor
        None
        _NA
        NEW_RECORD
        OLD_RECORD
        Authorisation1
        NoAuthorisation
        OneStep
        TwoStep
        BackOffice
        ModifyAutho
        verificationAutho
        ClosingOdAutho
        LimitAuthorisation
        Correction_Pass
        LimitModification
        Limit_Acc_Security
        Limit_Acc
        UpdateIBsi
        FirstUserModified
        FirstUserAddNew
        AllPass
        Correction
        FixedDeposit
        DeleteAuthorisation
        ICCSheetEntryAutho
        IccSheetEntryBranchWiseAutho
        Cash
        LocalCheques
        CashWithdrawal
        TransferCheques
        TDSubBatch
        ClearingChequesCreditMulti
        NewAccountCreditTransferClearing
        NewAccountTransfer
        ForwardBooking
        ForwardBookingCorrection
        DailyTransactions
        Customer
        CustomerCorrectionAutho
        CustomerCorrectionSiBiAutho
        SortedTrn
        CustomerDeathAutho
        CustomerDeathCorrAutho
        CustomerInsolventAutho
        CustomerInsolventCorrAutho
        CustomerCompanyAutho
        CustomerCompanyCorrAutho
        Authorised_Customer_AuthoCorrection
        AccountAutho
        AccountCorrectionAutho
        AccountFreezeAutho
        AccountFreeze_LienAutho
        AccountDelReqAutho
        AccountDelCorrAutho
        StopPaymentAutho
        ExtendStopPaymentAutho
        TDClose
        CallBackAccount
        UserCorrectionAutho
        StandingInstructionCancellationAutho
        SignatureCorrectionHO
        BillsLimitAmenwal
        BillsAuthorise
        OCCPaymentAuthorise
        OCCCancellationAuthorise
        BillsDueDateChange
        OBCEntryAuthorise
        OBCPaymentAuthorise
        OBCDiscountAuthorise
        OCCOBC_IntRate
        ICCEntryAuthorise
        ICCEntryBatchAuthoHOLevel
        ICCChequeCancellationAuthorise
        IBCEntryAuthorise
        IBCChequeReceivedAuthorise
        IBCChequeCancellationAuthorise
        BillIBC
        ICCReceiveAutho
        HBLFIVLSuretingEntry
        HBLFIVLSuretingCorrection
        Slip_Dd_Autho
        Slip_Dd_Revalidation
        Slip_Dd_Duplicate
        Slip_Dd_LostBooking
        Slip_Bc_LostBooking_Asstockifc
        Slip_Dd_LostReversal
        Slip_Bc_LostReversal_Asstockifc
        Slip_Dd_Cancel
        Slip_Dd_Rev
        Slip_Bc_LostBooking
        LostDDAutho
        Slip_Bc_LostReversal
        LostDDReversalAutho
        Slip_Bc_Duplicate
        LimitCorrectionAutho
        FirstCashWithdraw
        LockerDelReqAutho
        LockerEffectiveDateCorrAutho
        CustomerSecurity
        CustomerSecurityCorrAutho
        CustomerStockAutho
        AccountStockAutho
        FreezeLimitCreationAutho
        FreezeLimitCorrAutho
        ConstituentBankAutho
        ConstituentBranchAutho
        FundSweepingTrfAutho
        CallBackAccountMark
        CallBackAccountUnMark
        IbitCodeAutho
        IbitCodeCorrAutho
        ECSRBIFileAutho
        ECSRBIBalFileAutho
        ECSMastAutho
        AcTypeTranfer
        AcTypeIBTTranfer
        CustomerPIS
        CustomerPIMCorrectionsAutho
        CurrencyChestCash
        CurrencyChestClearing
        ClientDematAutho
        ClientSharesTransAutho
        ClientSharesTransSettle
        MutualFundPurchase
        MutualFundSale
        BullionPurchase
        BullionSale
        PMPurchaseAutho
        PMSaleAutho
        CustomerSubsidy
        SubsidyReceive
        CFATransfer
        CFAOBTTransfer
        CustomerFreeze
        CustomerFreezeAuth
        ECSMastRegisterAutho
        ECSMastDeregisterAuth
        ECSMastReregisterAuth
        EmailStatementAutho
        ECS_IW
        UserPasswordResetAuthoHO
        BankCreditLine
        BankCreditLineModify
        transfervoucher
        customeropen
        chequebookIssue
        ChequeBookDelete
        StopPaymentspecific
        StopPayRevokeIssue
        NewLimitSanctioned
        LienNoting
        LienRelease
        StandingInstructionAdd
        OCCBooking
        OCCPurchase
        OBCPurchase
        OCCOBCReceipt
        ICCRemitToOwnBR
        CreditLineCustBased
        DDSTDRenewal
        DDSTDDateChange
        DDSTDADNewIntRate
        DDSTDCorrection
        POCancel
        DDCancel
        CFATransaction
        CFATransactionAdvance
        ''' <summary>
        ''' The AT_ and AL_ members are 173 to 177. Appending new members after StopPayRvFC keeps
        ''' these numbers, while any insert above them shifts them.
        ''' </summary>
        AT_PROCESSOVER_ACCOUNTS
        AT_CLOSE_ACCOUNTS
        AT_UN_FREEZE_CUSTOMER
        AT_Freeze_Customer
        AL_INWARD_CLEARING_STOP_CHEQUE
        ChequeLeftAuthorisation
        Modification
        Deletion
        Create
        LimitPass
        LimitVerification
        LimitAccount
        LimitAccountDeletion
        NewAcCustomer
        NewAccount
        ModifyAcCustomer
        ModifyAccount
        ModifyCustomer
        StopPayRv
        StopPayRvFC
    End Enum

    Public Enum AuthorisationTypeEnum
        Authorised
    End Enum

    ''' <summary>
    ''' UnAuthorised 0, Authorised 1 and UNAUTHORISED_MODIFIED 2 are pinned; closingAuthorisation
    ''' follows as 3.
    ''' </summary>
    Public Enum AuthorisedEnum
        UnAuthorised = 0
        Authorised = 1
        UNAUTHORISED_MODIFIED = 2
        closingAuthorisation
    End Enum

    ''' <summary>
    ''' Authorised is pinned at 1, so Unauthorised is 2, Confirmed 3 and NotInitialize 4. No member
    ''' is 0, so an unset variable of this type is not NotInitialize. In AuthorisedEnum,
    ''' unauthorised is 0.
    ''' </summary>
    Public Enum AuthoriseStatusEnum
        Authorised = 1
        Unauthorised
        Confirmed
        NotInitialize
    End Enum

    Public Enum AuthorityToOperateEnum
        Others
        NPA
    End Enum

    ''' <summary>
    ''' Pending 0 and HoldForReversal 1 are pinned; Reject follows as 2.
    ''' </summary>
    Public Enum AuthStatusEnum
        Pending = 0
        HoldForReversal = 1
        Reject
    End Enum

    Public Enum AuthToOperateEnum
        MinOption_given_out_of_more_than_1
    End Enum

    ''' <summary>
    ''' Zero 0, Asset 1, Expenditure 2, Liability 3, Income 4, Trading 5. GLBalanceSheetType groups
    ''' these under other numbers: AssetOrExpense 1 and LiabilityOrIncome 2.
    ''' </summary>
    Public Enum BalanceSheetEnum
        Zero
        Asset
        Expenditure
        Liability
        Income
        Trading
    End Enum

    Public Enum BankCrLineStatusEnum
        TransactionDeleted
    End Enum

    ''' <summary>
    ''' CoOperativeBank 0, ROK_RKI 1, ZalvezaSahakariBank 2, CBS 3, numbered by position.
    ''' </summary>
    Public Enum BankEnum
        CoOperativeBank
        ROK_RKI
        ZalvezaSahakariBank
        CBS
    End Enum

    Public Enum BankingMethodEnum
        LoanOnCompoundInterest
    End Enum

    ''' <summary>
    ''' Starts at Nepal = 12 and counts one per member to BankNatureCode at 342; 0 to 11 have no
    ''' name. Each member's number depends on every member above it (PL 194, SBI 217, [Private]
    ''' 222), so new members belong at the end.
    ''' </summary>
    Public Enum BankNatureEnum
        Nepal = 12
        BRISAREL
        DortezaCathlolic
        SYSALINBANK
        GraminBank
        ABC
        IFT
        BHARAT
        Banking
        PNB
        BankNatureIMF
        BankNatureJMCUB
        BankNatureHFC
        enmPlainVanila
        enmNonCBS
        std_Bank_XO_
        az_Small_Finance_Bank
        std_Bank_XOX_
        az_Payment_Bank
        eNormalBank
        PrimaryAgriculturalCoOpBank
        DistrictCoopBank
        NABard
        NABardFCI
        Bharti
        EBA
        cbsSystemOnly
        CoBanking
        Urban
        AnGramin
        ApexBank
        AlviRel
        UrbanCooperativeBank
        RegionalRuralBank
        CBC
        CoopSanchayanPatra
        Exporter
        Goa
        EvnoRix
        LORRATO
        CoopBankRalnonor1
        CyvelixMahilaSahakariCooperativeBank
        Brb
        IndianOverseas
        AndhraPragathiGraminaBank
        Karnataka
        UtkalModule
        Maharashtra
        Gujarat
        CreditSociety
        eBUDDHIST
        HO
        Specialised
        PrimaryUrbanInstitution
        PrimaryAgric_Dev_Bank
        Treasury
        NDCC
        DevelopmentBank
        Bank
        NBFC
        DDCC
        NakkasiWala
        AutoSansthaNationalised
        Coop
        CoopBankNewYML
        SrnaEmployees
        CommercialBank
        DR
        DRCoop
        Mandal
        Cherat
        GBank
        IBank
        HBBank
        CKGBBank
        CKPBank
        ForeignBank
        ForCreditSupervisionBank
        Forcbb
        Isalami
        ForAgriculturalBank
        CentralCoopBank
        BankOf11
        ''' <summary>
        ''' CoOperativeBank here is 95 and CBS three lines down is 98. BankEnum uses the same two
        ''' names for 0 and 3, so the two enums do not match by number.
        ''' </summary>
        CoOperativeBank
        CoopCS2
        VELBEBEX
        CBS
        ILA
        Er_De_CBS
        GEN
        ERP
        Er_De_DBI
        Thrift
        MicroFinance
        VallaLor
        Dorvonia
        ZenteFen
        VALRELIO
        FENSANOR
        ZENBEFEN
        BangladeshBank
        InvestorServicesTORRELIA
        GALTETRA
        ExportImportBank
        IIBBank
        Syndicate
        Ixriro_Bank
        ZALRORIA
        IFDS
        EVBEFEN
        CBD
        GMS
        Quasanex
        IFINB
        Norvirex
        bsJodhpurBank
        ruralbankmp
        MELRETEC
        PACs
        NonCoopBank
        Saving_Bank
        Overdraft
        Loan
        TermLoan
        PPF
        UBI
        BGB
        AAB
        JAKA
        D_B
        SFB
        IXVIVEX
        ELLELIA
        ZENRONIX
        HUF
        _AUCB_CBS_
        BuildingSocietyBank
        CooperativeMillsSamiti
        SahakariBank
        IndividualBank
        Investment
        Bank_Union_Cooporative
        BankGroup
        Bank_Union_Cooperative_Multiplic
        StateCooperative
        ObvoVia
        ELRABEX
        EVRIREN
        CreditBank
        Imprest
        RegionalBank
        Lanremex
        JclCooperativeBank
        MCoreCoOperativeBank
        StandardChartered
        gIndependentBank
        gPrimaryCoOpBank
        Mutual
        Regular
        NoFRILending
        ARS
        DAR
        AgriCoopBank
        RisingTide
        Corporation
        Rural_Bank
        Federal
        Raldeza_Bank
        DistrictCentralCooperativeBank
        boiCoOperative
        BankOfIndia
        Other_Private
        TALNORIO_CO_OPERATIVE_BANK_LTD_HUBLI
        DRANOTRA_KOOTA_URBAN_COP_BANK_KENGERI
        SelveTec
        AgricultureDevBank
        ZalviTec
        Priverel
        Lantevio
        WeakerSection
        Tier1Bank
        VCB
        PL
        Handicrafts
        Customer_Web_Bank
        FinanceCorporation
        DenaBank
        IDBI
        SGB
        Kerala
        J_K
        MelvoNor
        Ixlarex
        Obnelio
        Bhutan
        NBE
        Bahrain
        Dewa
        Pakistan
        NewZealand
        RenroRenNidhiLtd
        NonEliminatingBank
        MunicipalBodies
        Generic
        CoopSociety
        SBI
        MultiCurrency
        FINO
        Petroleum
        FENMELIO
        ''' <summary>
        ''' The brackets let the keyword Private serve as a member name; its value is 222.
        ''' </summary>
        [Private]
        RBI_CBS
        IslamicBank
        TortezaCentralCoOpBank
        JuspayPayGate
        Insurance
        enmBankNature_BranchBanking
        Islamic_Afghani
        IBA
        British
        Islamic_Dinar
        Islamic_Rupee
        ES
        PRIRIBEX
        SELRETOR
        Bank_ZoneOffice
        Cooperative_Specified_Bank
        Deposit_Taking_Banking
        INDUS
        NCC
        PRIDAVIO
        BSR
        SELTATRO
        FC
        Mumbai
        SelsavoCBS
        PunjabIndia
        enICICI
        TransferSuspenceAC
        Multi_State_HO
        Multi_State_HO_Cooperative
        Non_Scheduled_UCB
        Single_State_HO
        Single_State_HO_Cooperative
        Bralerix
        BralerixCity
        ChalDeposit
        Extension_Counter
        ID_BANK_NORTH_EAST_SMALL_FINANCE
        ID_BANK_PACKS
        SBBank
        CBIBankGroup
        Hospitals
        HOUSING_FINANCE_COMPANY
        RD_MUTUAL_BENEFIT_FUND
        MELRETEC_STATE_COOPERATIVE_BANK_LTD
        PCPBL
        RRBL
        LCBL
        DCCBL
        Kucbl
        Fennorix
        Plusgiro
        LansaDex
        OBTERO_Bank_Ltd
        Multi_Entry
        LORRETOR_Bank
        LORVIRA_Bank
        AXIS_Bank
        PublicSectorBank
        AndhraUttarPrdeshRURALBANK
        Federation
        eSourceIndosuez
        eSourceStandardChartered
        eSourceHSBC
        eSourceIDBI
        BankOfDhaka
        GujaratStateCooPBank_Ltd
        JKBank
        SB2
        SB2LB
        SB2CB
        MICR
        FenranixBank
        BridafenBank
        Finacle
        GSCO
        GSCMFACT
        MEGHALAYA
        BMCB
        NonProfit
        NAMASTE
        NUTFB
        CFA
        ZENTAVIA
        JPSF
        CRBank
        WellarixBank
        ModelDevelopmentBank
        ImpericialBank
        IIBF
        ProMutual
        VCBank
        Society
        InternetBanking
        MICRO_FINANCE_PLUS
        NomineesBank
        SYNOROBank
        ZALLETOKar
        SCB
        SCB1
        NonScheduledBanks
        CreditCoOperativeSociety
        TalleVex
        FennoMex
        CyvaZa
        CydeNex
        Overseas
        MCB
        AP
        Nationalised
        ELockerRent
        EBank
        Pune
        Andra
        Zonal
        IndxDep
        FinIncusion
        JCB
        SongyaBankingsystem
        BankNatureCode
    End Enum

    ''' <summary>
    ''' Eleven members numbered 0 to 10: District 0 but LDBDistrict 6, and Block 3 but LDBBlock 5.
    ''' </summary>
    Public Enum BankNatureLDB
        District
        Tahsil
        Thana
        Block
        Gram
        LDBBlock
        LDBDistrict
        LDBGram
        LDBMajhara
        LDBTahsil
        LDBThana
    End Enum

    Public Enum BankProcessInEnum
        CBSInd2_11
    End Enum

    ''' <summary>
    ''' TermDepositAc 0, Loan 1, BorrowalAccountType 2, CashCredit 3.
    ''' </summary>
    Public Enum BaseAccountTypeEnum
        TermDepositAc
        Loan
        BorrowalAccountType
        CashCredit
    End Enum

    ''' <summary>
    ''' LocalZonal is pinned at 1, giving Outstation 2, Clearing 3, FOutstation 4, FLocal 5 and
    ''' FClearing 6. Outward is then pinned to 6 as well, so it equals FClearing, and Purchased
    ''' follows as 7. No member is 0.
    ''' </summary>
    Public Enum BaseBillType
        LocalZonal = 1
        Outstation
        Clearing
        FOutstation
        FLocal
        FClearing
        Outward = 6
        Purchased
    End Enum

    ''' <summary>
    ''' Pinned values reset the count several times, so numbers repeat and leave gaps. 6 is Deposit,
    ''' btReceivableAsset and FixedDeposit; 5 is CashCredit and LoanAccounts; 2 is ClearingBillsBase
    ''' and SavingAccounts. 0, 31, 56 and 73 have no name, and the largest value is SOCIETYAC at
    ''' 104. An implicit member inserted inside any run shifts that run and can create new clashes.
    ''' </summary>
    Public Enum BaseTypeEnum
        ''' <summary>
        ''' Pinned to 6 although declared first. OtherAccount below resets the count to 1, and the
        ''' implicit run that follows reaches 6 again at btReceivableAsset.
        ''' </summary>
        Deposit = 6
        OtherAccount = 1
        ClearingBillsBase
        ClearingBillsForward
        OutStationBillsBase
        CashCredit
        ''' <summary>
        ''' Implicit 6 (OtherAccount 1 plus five), equal to Deposit, so a test for one name also
        ''' accepts the other.
        ''' </summary>
        btReceivableAsset
        Gold
        SundryCreditors
        BankAccounts
        Suspense
        Expense
        TermLoanAc
        LineOfCredit
        CCAC
        LNAC
        GLAc3
        SBAC
        SBLN
        CDAC
        Borrowers
        CashInTransit
        All_Transaction
        BaseGroup
        RemittancePayable
        MiscellaneousRemittanceAdj
        NostroBase
        MiscellaneousDepositTD
        SBCA
        KhataBook
        ''' <summary>
        ''' DailyDeposit is 30 and ends the first implicit run (Gold 7, SBCA 28, KhataBook 29).
        ''' </summary>
        DailyDeposit
        ''' <summary>
        ''' Pinned to 6, a third name for the value of Deposit and btReceivableAsset. 31 stays
        ''' unnamed because Subsidiary below is pinned to 32.
        ''' </summary>
        FixedDeposit = 6
        ''' <summary>
        ''' Resets to 32; General 33 through BranchCash 55 count on from here.
        ''' </summary>
        Subsidiary = 32
        General
        BankCustomer
        eODAccount
        Term
        InterBankLoan
        Term_Deposits
        Saving_Bank_Current
        OD_CC_LOAN
        Assets
        PuklaAccounts
        SchemeAccounts
        NonCustomerAccounts
        CashBook
        Mis
        InvestmentAccounts
        DepositLoan
        CustomerAccounts
        bstBadLoans
        bstProfitAndLoss
        bstLockerSecurityAccount
        bstCashCredit
        Borrowings
        BranchCash
        ''' <summary>
        ''' Pinned to 5, the value CashCredit already has. 56 gets no name because LoansAndAdvances
        ''' is pinned to 57.
        ''' </summary>
        LoanAccounts = 5
        ''' <summary>
        ''' Counts on to gClientDeposits at 72: GLPL 58, Cash 61, BaseSB 70, BaseCA 71.
        ''' </summary>
        LoansAndAdvances = 57
        GLPL
        SecuredAdvances
        StaffLoans
        Cash
        Earnings
        Businessman
        SSI_ACCOUNT
        NRIs
        StaffSBAc
        cusAccountLoan
        CusAccountMargin
        cusAccountRegular
        BaseSB
        BaseCA
        gClientDeposits
        ''' <summary>
        ''' Pinned to 2, the value of ClearingBillsBase.
        ''' </summary>
        SavingAccounts = 2
        ''' <summary>
        ''' Starts the last run at 74 and ends with SOCIETYAC at 104 (All 75, CurrentAccount 78,
        ''' Locker 81, Guarantee 96); 73 has no name.
        ''' </summary>
        BorrowingAccounts = 74
        All
        BorrowerAccount
        GeneralLedgerAccount
        CurrentAccount
        CurrentLoanAccounting
        Advance
        Locker
        Recurring
        IndividualCC
        NRICC
        TrustCC
        CorporateHouseCC
        HighNetworthIndCC
        DemandLoan
        S_GODOWN
        INVENTORY
        btGlobal
        btOperative
        btOverDraftLoans
        btExternalLoans
        enuLiabilityBase
        Guarantee
        byLoanNatureTL0
        byLoanNatureADPC
        PayOrderAc
        DepositsScheme
        Passbook
        ODSecured
        Employee
        SOCIETYAC
    End Enum

    ''' <summary>
    ''' IS_PO 0, IS_LD 1 and RE_b_TT_L 2 come first. Paid is then pinned to 1, the value of IS_LD,
    ''' and Instruction_Not_Found to 4, leaving 3 unnamed. From Remitted the count runs 5 to Pending
    ''' at 23: DraftIssued 8, Cancelled 19, Returned 22.
    ''' </summary>
    Public Enum BCPOStatusEnum
        IS_PO
        IS_LD
        RE_b_TT_L
        ''' <summary>
        ''' Paid and IS_LD share 1. In a Select Case, the first Case that lists either name takes
        ''' every row holding 1.
        ''' </summary>
        Paid = 1
        Instruction_Not_Found = 4
        Remitted
        Payment_Stopped
        Revalidated
        DraftIssued
        DraftreverseAuthorised
        DuplicateDraftWithBc
        DraftDamageOrLostReissueWithBc
        DraftDamageOrLostReissueWithoutBc
        Issuedinbalance
        CopyIssued
        Ready
        BCPOCancelled
        BCPOValidated
        BCPODuplicateIssued
        Cancelled
        CancelValidated
        freeze
        Returned
        Pending
    End Enum

    ''' <summary>
    ''' AddEdit1 0, AddEdit2 1, AUTHORIZE 2, UnAuthorise 3, UpdateLimitList 4.
    ''' </summary>
    Public Enum BillLimitOperationType
        AddEdit1
        AddEdit2
        AUTHORIZE
        UnAuthorise
        UpdateLimitList
    End Enum

    ''' <summary>
    ''' Fourteen members numbered 0 to 13: CashLimit 3, Purchase 9, Discount 10, Combined 11, OCC
    ''' 12, LimitTypeAll 13. basEnum.PassingLimitType also has a CashLimit, at 0.
    ''' </summary>
    Public Enum BillLimitType
        ProduceLimit
        CirculateLimit
        CombinedLimit
        CashLimit
        ChequeLimit
        PayOrderLimit
        CashOrderLimit
        DraftLimit
        BillsLimit
        Purchase
        Discount
        Combined
        OCC
        LimitTypeAll
    End Enum

    ''' <summary>
    ''' Thirty-eight field names numbered 0 (BillsVostroAc) to 37 (GLAc) by position, for example
    ''' TypeCode 13, CODE 17 and Status 36.
    ''' </summary>
    Public Enum BillsControlFields
        BillsVostroAc
        BillsNostroAc
        BillsAgentChargeAc
        BillsPostageAc
        BillsTelegramChargeAc
        BillsLateChargesAc
        BillsIncidentalChgAc
        ServiceTaxAc
        BillsInsuranceChgAc
        BillsLoanInterestAc
        BillsLoanODAc
        BillsForexGainAc
        ServiceTaxCreditAc
        TypeCode
        OBCPOGLAC
        callingcode
        chqreturnchrgplac
        CODE
        commincomeplac
        commpaidplac
        description
        discountglac
        GLNo
        interestrecplac
        marginglac
        miscpaidplac
        miscincomeplac
        miscexpplac
        obcadvglac
        odintrecvplac
        OthBankDDIssueGLAc
        postageincomeplac
        postagepaidplac
        purchaseglac
        rebateexpplac
        SelfBrAdvGLAc
        Status
        GLAc
    End Enum

    Public Enum BillsControlTypeEnum
        iDDControl
        iUPControl
        iMTControl
        iOutwardBillControl
        iBillPaymentControl
        iMailTransferControl
        iICCCOntrol
    End Enum

    ''' <summary>
    ''' OCC 0, OBC 1, LCP 2, ICC 3, IBC 4, through HomeCurrChequeRemittance 10. iBase puts enuICC at
    ''' 0.
    ''' </summary>
    Public Enum BILLSCTRLTYPE
        OCC
        OBC
        LCP
        ICC
        IBC
        CollectionCharges
        DemandBillRemittance
        COMM
        DD
        MT
        HomeCurrChequeRemittance
    End Enum

    ''' <summary>
    ''' Thirty-five options numbered 0 (CMSTrn) to 34 (CreditInstalmentCollection); Clearing is 11
    ''' and ClearingInput 22.
    ''' </summary>
    Public Enum BookingClgTrnOption
        CMSTrn
        ''' <summary>
        ''' Return is a Visual Basic keyword, so the brackets are needed to use it as a member name;
        ''' its value is 1.
        ''' </summary>
        [Return]
        OutwardClearing
        BillPayableWithCheque
        CustomerCredit
        BankCredit
        KscoopReturn
        NonCBSOutClgAdvises
        CancelledCheques
        SCWSCredit
        SCWSDebit
        Clearing
        MulipleCreditAcBookingClearing
        BookingClgcashnote
        bookingClgMetals
        BookingClgCashNotePayment
        BookingClgMetalsPayment
        BookingClearing1
        bookingClearing2
        bookingClgCurrenyPaymentOrder
        ServiceCashNote
        RecurringClg
        ClearingInput
        SPEEDCLG_REC
        SPEEDCLG_PAY
        ChqRetREC
        BookingReleaseReceipt
        EXPIRY
        S_Trn
        FDA_CLOSE_INT_TDS
        FDA_CLOSE_INT_TDS_Reversal
        CollDeptCrParkingGL
        GLCredit
        GLDebit
        CreditInstalmentCollection
    End Enum

    Public Enum BookingMultiIndicator
        MULTIPLE
    End Enum

    ''' <summary>
    ''' All four values are pinned, so declaration order does not matter: Cash 1, Clearing 2,
    ''' TransactionByTransfer 3, OCC 9. CollTrnType and TransactionTypeEnum (CASH 1, CLEARING 2,
    ''' Transfer 3) use the same numbers for cash, clearing and transfer.
    ''' </summary>
    Public Enum BookingTrnTypeEnum
        Cash = 1
        TransactionByTransfer = 3
        OCC = 9
        Clearing = 2
    End Enum

    Public Enum BooleanDataEnum
        BooleanTrue
    End Enum

    ''' <summary>
    ''' Yes 1 and No 0 are pinned in reverse of declaration order and match YesNoEnum.
    ''' </summary>
    Public Enum BooleanDataNullEnum
        Yes = 1
        No = 0
    End Enum

    ''' <summary>
    ''' Ten implicit members numbered 0 to 9: TrueValue 0, BYes 1, BooleanFalse 2, BooleanTrue 3,
    ''' [FALSE] 4, [TRUE] 5, BoolTrue 6, YES 7, NO 8, TRUE_FROM_USER 9. None is a Boolean: CBool
    ''' gives False for TrueValue and True for every other member, BooleanFalse and NO included.
    ''' </summary>
    Public Enum BooleanEnum
        TrueValue
        BYes
        BooleanFalse
        BooleanTrue
        ''' <summary>
        ''' The brackets let the keywords False and True serve as names. [FALSE] is 4 and [TRUE] is
        ''' 5, neither equal to the Integer forms 0 and -1 of the Boolean values.
        ''' </summary>
        [FALSE]
        [TRUE]
        BoolTrue
        YES
        NO
        TRUE_FROM_USER
    End Enum

    Public Enum BorrowerAcEnum
        CashCredit
    End Enum

    Public Enum BorrowerTypeEnum
        LoanAccount = 1
    End Enum

    ''' <summary>
    ''' ALLBRANCHES 0 and SuperControllerBranch 1.
    ''' </summary>
    Public Enum BranchConst
        ALLBRANCHES
        SuperControllerBranch
    End Enum

    Public Enum BranchMastTokenTypesEnum
        gNo
    End Enum

    Public Enum BranchMastYesNoEnum
        gYes
    End Enum

    Public Enum BranchModeEnum
        NotInMaintenance
    End Enum

    ''' <summary>
    ''' BankingOnline 0 to Normal_Branch 8 by position; Yes is 2 and HeadOffice 3. BranchTypeEnum
    ''' pins HeadOffice to 10, a different number.
    ''' </summary>
    Public Enum BranchStatusEnum
        BankingOnline
        Off_Line
        Yes
        HeadOffice
        OfflineRemote
        BrClose
        BrOpen
        HODayBegin
        Normal_Branch
    End Enum

    ''' <summary>
    ''' All pinned: TempBranch 1, RegionalOffice 2, Service_Branch 3, BranchYN 4, Agency 5,
    ''' HeadOffice 10. 0 and 6 to 9 have no name, so an unset value matches none of them.
    ''' </summary>
    Public Enum BranchTypeEnum
        HeadOffice = 10
        TempBranch = 1
        RegionalOffice = 2
        Service_Branch = 3
        BranchYN = 4
        Agency = 5
    End Enum

    ''' <summary>
    ''' btnFind 0 and btnAdd 1.
    ''' </summary>
    Public Enum ButtonMode
        btnFind
        btnAdd
    End Enum

    ' Enums the data layer uses and no file held.
    Public Enum CollTrnStatus
        ''' <summary>
        ''' Postive is the lone member and so 0.
        ''' </summary>
        Postive
    End Enum

    Public Enum CollTrnType
        ''' <summary>
        ''' Pinned codes Cash 1, Clearing 2, Transfer 3 and OCC 9, the same as BookingTrnTypeEnum; 0
        ''' and 4 to 8 have no name.
        ''' </summary>
        Cash = 1
        Clearing = 2
        Transfer = 3
        OCC = 9
    End Enum

    Public Enum CustomerCategory
        ''' <summary>
        ''' General 0, Staff 1, SeniorCitizen 2, All 3, WithOutStaffandSC 4.
        ''' </summary>
        General
        Staff
        SeniorCitizen
        All
        WithOutStaffandSC
    End Enum

    Public Enum eAccountNature
        ''' <summary>
        ''' Every member is pinned, 1 to 13 without gaps, so reordering the lines changes no value;
        ''' no member is 0.
        ''' </summary>
        ccCashGLPL = 1
        ccTreasuryGLPL = 2
        ccCoinGLPL = 3
        ccOtherLiability = 4
        ccTellerType = 5
        ccBranchTransactionGLPL = 6
        ccDraftsGLPL = 7
        ccDraftsCancelledGLPL = 8
        ccPayOrdersGLPL = 9
        ccGovtGLPL = 10
        ccUtilityGLPL = 11
        ccPurseFunds = 12
        ccDeficit = 13
    End Enum

    Public Enum enProductIntegration
        IBS
    End Enum

    Public Enum eReceiptPayment
        ''' <summary>
        ''' All values are pinned and distinct. The run from LoanRecovery 24 to
        ''' IntraTellerReversalTeller2 39 has no gaps, while 3-4, 6-7, 9-11 and 14-23 have no name.
        ''' </summary>
        AcToAcReceipt = 1
        AcToAcPayment = 2
        AckReceipt = 5
        AckPayment = 8
        IntraTellerPayment = 12
        IntraTellerReceipt = 13
        LoanRecovery = 24
        LoanDisbur = 25
        LoanPayment = 26
        ClgReceiptOld = 27
        ClgReceiptNew = 28
        ClgOthBranchPayment = 29
        ClgOthBranchReceiptNew = 30
        ClgOthBranchReturn = 31
        DiscAddAcReceipt = 32
        DiscAddCashReceipt = 33
        DiscAddDDReceipt = 34
        FalseReceipt = 35
        SalaryPayment = 36
        MivinixCashCharges = 37
        IntraTellerReversalTeller1 = 38
        IntraTellerReversalTeller2 = 39
    End Enum

    Public Enum Priority
        Low
    End Enum

    Public Enum TranType
        ''' <summary>
        ''' CrVoucher 0 through AccountCredited 8, numbered by position.
        ''' </summary>
        CrVoucher
        DrVoucher
        DrBCVoucher
        DepositTrn
        TransferTrn
        ValidTrn
        TransferFromCashier
        AccountDebited
        AccountCredited
    End Enum

    Public Enum UserDeptWiseAutho
        UsedFor
    End Enum

    Public Enum CardProdStatusEnum
        ''' <summary>
        ''' Both pinned, cpsFinalStage 100 and cpsSingleStage 1; 0 has no name.
        ''' </summary>
        cpsFinalStage = 100
        cpsSingleStage = 1
    End Enum

    Public Enum CardProductionStatus
        CardClosedStatus
    End Enum

    Public Enum CashbookAccountNatureEnum
        ''' <summary>
        ''' Undefined 0, IBCrRetailHD 1, IBDrTillAccount 2; an unset value reads as Undefined.
        ''' </summary>
        Undefined
        IBCrRetailHD
        IBDrTillAccount
    End Enum

    Public Enum CashierTransactionsStatusEnum
        Detail_Entry_Rejected
    End Enum

    ''' <summary>
    ''' None 0, CashPayment 1, CashReceipt 2.
    ''' </summary>
    Public Enum CashierTypeEnum
        None
        CashPayment
        CashReceipt
    End Enum

    Public Enum CBSBankTypeEnum
        HO
    End Enum

    Public Enum ChangeAuth
        Authorized
    End Enum

    Public Enum ChangeEnum
        Changes
    End Enum

    Public Enum ChangeHistoryEnum
        Authorised
        Unauthorised
    End Enum

    Public Enum ChargeBaseTypeEnum
        TransactionBase
        SlabBase
    End Enum

    ''' <summary>
    ''' Forty pattern ids numbered 0 to 39 by position: OCC_AOLD 0, DormancyCharge 7, AccountClosing
    ''' 25, commisionOnBankInstruments 39.
    ''' </summary>
    Public Enum ChargesPatternIdEnum
        OCC_AOLD
        OBC_AOLD
        DD_AOLD
        CBwithdraw
        ICOLD_SelfBranch
        SI_DVD
        DAG
        DormancyCharge
        MTTTC
        OCC_AORR
        OBC_AORR
        ICRR_SelfBranch
        SI_DD
        SI_PCD
        DD_AORR
        OCCR
        OBCR
        IBDD
        IRR
        MTTTCO
        IR
        OCCR_SBank
        OCC_PO_DD
        OBCR_PO
        SlabPenal
        AccountClosing
        ColorCharge
        OCC_Other
        OBC_Other
        RDP_SI_RINT
        IntrstPymntCmsn
        DDcommission
        StandingInstDDComm
        StandingInstDDExch
        StandingInstSICharges
        StandingInstPostage
        OBCPostage
        OBCCommission
        PostageChargesOnBankInstruments
        commisionOnBankInstruments
    End Enum

    Public Enum ChargesTypeEnum
        IBCCommission
        IBCPostage
    End Enum

    Public Enum CheckEnum
        Check_Yes
    End Enum

    ''' <summary>
    ''' Cancelled is pinned at 9. ChequeBookStatusEnum.Cancelled is 16, a different number.
    ''' </summary>
    Public Enum ChequeBookIndicatorEnum
        Cancelled = 9
    End Enum

    ''' <summary>
    ''' ChequeLost 0 through [ReadOnly] 10 are numbered by position. Paid and StopPayment are then
    ''' pinned to 1 and 2, and Reserved to 13, so 11 and 12 have no name. Valid 14 to Found 23
    ''' follow Reserved (Cancelled 16, Cleared 21).
    ''' </summary>
    Public Enum ChequeBookStatusEnum
        ChequeLost
        ChequePosted
        ChequeIssued
        ChequeVerifying
        ChequeReceived
        PostedToClosed
        PostedToInProcess
        PostedToUnused
        IscFrTd
        NotAuthorised
        ''' <summary>
        ''' ReadOnly is a keyword, hence the brackets; its value is 10.
        ''' </summary>
        [ReadOnly]
        ''' <summary>
        ''' Paid = 1 shares its number with ChequePosted, and StopPayment = 2 with ChequeIssued. A
        ''' status column holding 1 or 2 cannot show which of the pair was meant.
        ''' </summary>
        Paid = 1
        StopPayment = 2
        Reserved = 13
        Valid
        ClosedAcResidue
        Cancelled
        Used
        NotFound
        IssuedforClearing
        Available
        Cleared
        gChqIssued
        Found
    End Enum

    ''' <summary>
    ''' Canceled 0, NotCleared 1, Deleted 2.
    ''' </summary>
    Public Enum ChequeStatusEnum
        Canceled
        NotCleared
        Deleted
    End Enum

    ''' <summary>
    ''' PrevQtr 1, AvgMonthly 5, AvgQuarter 6 and AlwaysWaive 7 are pinned. The rest count on from
    ''' 7: OutstandingAmt 8, FixedAmount 18, Slab 20, atCalculatedComm 27. 0 and 2 to 4 have no
    ''' name.
    ''' </summary>
    Public Enum ChgApplyAmtTypeEnum
        PrevQtr = 1
        AvgMonthly = 5
        AvgQuarter = 6
        AlwaysWaive = 7
        OutstandingAmt
        ODAmt
        UTRSAmt
        BlockValue
        FullAmount
        AverageBalance
        MinimumBalance
        LimitBalance
        DebitMoneyUtilised
        ControlMoneyDues
        FixedAmount
        FixedAmtWithTurnOver
        Slab
        SlabWithProgWOff
        AccountBalance
        Limit
        TotalLoanAmt
        atDeposit
        atBalOrDeposit
        atCalculatedComm
    End Enum

    ''' <summary>
    ''' Folio 1 to TransAmount 14 are pinned one by one. CashWDTotAmount jumps to 9050 and every
    ''' later member counts on from it, ChgDefined 9051 to LockerCashDeposit 9155: Perc 9078,
    ''' FlatCharge 9095.
    ''' </summary>
    Public Enum ChgCalBaseTypeEnum
        Folio = 1
        Entries = 2
        Leaves = 3
        Withdrawals = 4
        Deposits = 5
        DaysBelowMinBal = 6
        MonthsBelowMinBal = 7
        AverageBalance = 8
        Limit = 9
        UnUtilisedLimit = 10
        CashDeposits = 11
        CashWithdrawals = 12
        Transfers = 13
        TransAmount = 14
        ''' <summary>
        ''' From here the values sit above 9000 and cannot clash with the codes 1-14 above.
        ''' Inserting a member below this line renumbers all the members after it.
        ''' </summary>
        CashWDTotAmount = 9050
        ChgDefined
        AnyOneOfStat
        AnyStatement
        ApplyNumPayAcrossPeriod
        ChequeBook
        ChequeBookStat
        DDPaidNotDeptd
        DepositCharges
        MiniBalStat
        MinimumBalStat
        TermDeposit
        MinBalStatForAdd
        AvgBalJoinHolder
        FixedBasedOnEntryLeaf
        FixedBasedOnWithdrawal
        FixedBasedOnBoth
        FixedOnAmtForCashWithdrawal
        FixedForDaysBelowMinimumBalance
        FixedBasedOnDaysBelowMinimum
        FixedBasedOnMonthsBelowMinimum
        FixedBasedOnAvgBal
        FixedOnLimit
        FixedForUnutilLimit
        FixedOnCashDeposit
        FixedOnCashWithdrawal
        SpecialTransactions
        FixedOnTrnAmount
        Perc
        Rate
        MinCharge
        Factor1
        ClearCharge
        DayDebit
        MonthBll
        AvgAmount
        UtilLimit
        DebitOpr
        NoOfWithDrawal
        NoOfDr
        FolioEntryLeaves
        ChqLeavesIssued
        DDPOStmpLeavesIssued
        BasisLeavesWithDraw
        AllWithDrawal
        FlatCharge
        Cashtransaction
        BasisLeavesTransfer
        BasisAmount
        CashDepositForAmount
        InterBranchTrnChg
        AllWithDrawalEntry
        MthsBelowMinLmtSingVch
        Lockeroperation
        chrNoOfDebitsNOrLEQVE
        chrNoOfCreditsNOrGEQVE
        chrDOrSPLedgerType1_2
        chrFOrSPLedgerType4_1
        chrFOrSPLedgerType4_2
        chrFOrSPLedgerType4_3
        chrFOrSPLedgerType4_4
        chrAddressChngOrChqRet
        chrIndividualType
        chrCapLimitExcessAmt
        chrCapLimitExcessCr
        chrNoOfChgTransactions
        chrNoOfOvrLimitNOrGEQVE
        chrOverdrawnAmount
        SancAmt
        GrantAmt
        CurrentLimitAmt
        AccountBal
        StockBal
        DebitBal
        InterestBal
        LimitAmt
        CurrentLimitDebkBal
        LimitDebitBal
        GovtExpr
        DroppLinesWithdraw
        DrawingPowerBal
        AdhocLimit
        NoOfFolioEntryDebit
        NoOfFolioEntryTotal
        NoOfFolioEntryCredit
        MonthlyMinBal
        TransferDebit
        AMTTYPE
        FOLIOENTRIES
        NOTEMARGINAMT
        MONEYWITHWITHDRAWAL
        DAYSBELOWMINIMUMBALANCE
        MONTHSBELOWMINIMUMBALANCE
        UNUTILISELIMIT
        MONEYDEPOSIT
        CASHWITHDRAWAL
        OVERDRAFTLIMIT
        LIMITBALANCE
        BaseTypeBranchCharges
        BaseTypeLeafRatio
        BaseTypeCashWithDraw
        CashWithDrawalForDraftMrkt
        CashDeposit
        CashReceiptEntryByVouchNo
        WithdrawalAmount
        LockerCashDeposit
    End Enum

    ''' <summary>
    ''' None is pinned to 1, not 0, so an unset variable matches no member. After Limit 4, the
    ''' implicit run goes from LastFinYearIntPaid 5 to AppTrnTypeNoOfOperationinPeriod 12.
    ''' </summary>
    Public Enum ChgCalcBasisEnum
        None = 1
        AvgBal = 2
        MinBal = 3
        Limit = 4
        LastFinYearIntPaid
        LastSingleYearInt
        FlatType
        AppTrnTypeCashRcpt
        AppTrnTypeCashRcptByVouch
        AppTrnTypeInterBranch
        AppTrnTypeCashPayment
        AppTrnTypeNoOfOperationinPeriod
    End Enum

    ''' <summary>
    ''' Thirty-three functions numbered 0 to 32: Flat 0, AlwaysWaive 11, GetError 28,
    ''' ChgIndModuleCalc 32. ChgApplyAmtTypeEnum.AlwaysWaive is 7.
    ''' </summary>
    Public Enum ChgCalFunction
        Flat
        Slab_On_Balance
        Slab_On_Transactions
        TrnPartLiq
        ByFunction
        NotConfigured
        NoApplicability
        AverageLive
        AnyDrOD
        AverageStat
        AnyDrStat
        AlwaysWaive
        chrImpossible
        chrNoOfDebits
        chrFlatAndADP
        chrFlatAndF
        chrADPAndLeaveFlat
        chrLeaveFlat
        NoAcNoRecordFound
        PartialChgDueOnBlockValueArrear
        PeriodicalCharge
        PartialChgDueOnArrear
        PartialChgDueOnCurrLimit
        FullChgDueOnArrear
        FullChgDueOnCurrLimit
        TransactionCharge
        AccountTypeCharge
        BaseTypeCharge
        GetError
        enuSysChgOnlyFlatFormula
        enuSysChgOnlySTRuleFormula
        enuSysChgOnlyVarRules
        ChgIndModuleCalc
    End Enum

    ''' <summary>
    ''' None 0, Closing 1, BookIndent 2, ChqBook 3, DemandDraft 5, StopPayment 10, by position.
    ''' </summary>
    Public Enum ChgGroupEnum
        None
        Closing
        BookIndent
        ChqBook
        clgret
        DemandDraft
        FolioCharges
        ObCheque
        OurCheque
        Statements
        StopPayment
    End Enum

    Public Enum ChqBookPrintStatus
        NotPrinted
        Printed
    End Enum

    ''' <summary>
    ''' Twenty-four members numbered 0 to 23: PostCreditsDayEnd 0, Returned 15, IsPosted 17,
    ''' LockPassLaterAddtoMaxcredit 23.
    ''' </summary>
    Public Enum ClearingPostCreditEnum
        PostCreditsDayEnd
        ReleasesOverdraftDayEnd
        gNormalCreditClgPosting
        CreditAutoPosting_OtherThanPendingForfiltration
        PostClearing
        ReleaseClearing
        Post_by_Dr
        Post_by_Cr
        PostCreditWithNoClearng
        PostingCredit
        ClearingPasstoAuthroisation
        OnlyPostcredit
        Posting_Cr
        UnPosting_Cr
        Not_Posted
        Returned
        CreditCleared
        IsPosted
        IsReadyToPost
        Process_Ready
        Process_UnClear
        eCreditTrueClearingAfterRelease
        RejectBalnceAddtoMaxcredit
        LockPassLaterAddtoMaxcredit
    End Enum

    Public Enum ClearingTakenFromEnum
        LoanClosing
    End Enum

    ''' <summary>
    ''' NotClearingType 0 to Emergency_Clearing_Or 6 are pinned, with 3 unnamed, and All_ is 99. The
    ''' members after All_ count past it to 100-103, so a comparison such as value &lt; All_ leaves
    ''' them out.
    ''' </summary>
    Public Enum ClearingTypesEnum
        NotClearingType = 0
        Instrument = 1
        ACH_Debit = 2
        Back_Value_Clearing = 4
        Emergency_Clearing_Dr = 5
        Emergency_Clearing_Or = 6
        All_ = 99
        ''' <summary>
        ''' ACH_Credit continues from All_ as 100; HighValue_Clg is 101, CTS 102 and
        ''' Instruments_Credit 103.
        ''' </summary>
        ACH_Credit
        HighValue_Clg
        CTS
        Instruments_Credit
    End Enum

    ''' <summary>
    ''' LoanClosing 0, NewFD 1, NewRD 2. ClearingTakenFromEnum.LoanClosing is also 0, in a separate
    ''' type.
    ''' </summary>
    Public Enum ClearingVchrTypeEnum
        LoanClosing
        NewFD
        NewRD
    End Enum

    Public Enum ClgTransTypeEnum
        Unposted
    End Enum

    Public Enum ClientTypes
        MISATRA
    End Enum

    Public Enum ClrTypesEnum
        utilityService
    End Enum

    Public Enum CommandTimeOutEnum
        Time_3_Min
    End Enum

    Public Enum CommonStatusEnum
        comModified
    End Enum

    Public Enum CoreBankingEnum
        dSwitchOff
    End Enum

    Public Enum CoreBankingStatusEnum
        None
    End Enum

    Public Enum CorrectionStateEnum
        Edited
    End Enum

    ''' <summary>
    ''' Live 0 and Received 1.
    ''' </summary>
    Public Enum CPCSStatus
        Live
        Received
    End Enum

    ''' <summary>
    ''' Only 3 and 6 are named here; other numbers stored in the same column map to no member.
    ''' </summary>
    Public Enum CRDR
        Member_Deposits = 3
        Interest_Received = 6
    End Enum

    Public Enum CRDRIndicatorEnum
        PostDatedPayment
    End Enum

    ''' <summary>
    ''' VirCR 0, Debit_Cr 1, Transaction 2, Transaction_Trf_Corporation 3.
    ''' </summary>
    Public Enum CrDrTypesEnum
        VirCR
        Debit_Cr
        Transaction
        Transaction_Trf_Corporation
    End Enum

    Public Enum CreditStatusEnum
        Pending
    End Enum

    Public Enum CreditType
        Debit
    End Enum

    Public Enum CtlModuleTypeEnum
        LoanS = 5
    End Enum

    Public Enum CummNonCumm
        NonCummulative
    End Enum

    ''' <summary>
    ''' DraftVoucher 0 through CreditCurrency_Base 4, by position.
    ''' </summary>
    Public Enum CurrencyEnum
        DraftVoucher
        MailTransferVoucher
        TelegrafTransferVoucher
        DebitCurrency_Base
        CreditCurrency_Base
    End Enum

    Public Enum CustomerTypeEnum
        AllCustomer
        IsSuspiciousCustomer
    End Enum

    ''' <summary>
    ''' Fourteen types numbered 0 to 13: bvtPPFAcs 0, Individual 5, Corporate 6, Minor 12,
    ''' StaffAccount 13. InstitutionTypeEnum.Corporate is 0.
    ''' </summary>
    Public Enum CustomerTypesEnum
        bvtPPFAcs
        PersonAsCustomer
        PersonsGroup
        Internal_Accounts
        Bank_Customer
        Individual
        Corporate
        NonResidentCitizen
        BusinessHouse
        Trust
        HNI
        Society
        Minor
        StaffAccount
    End Enum

    ''' <summary>
    ''' ddsAll 0 through SAVED 8, by position; an unset value equals ddsAll.
    ''' </summary>
    Public Enum DailyDepEntryStateEnum
        ddsAll
        ddsGeneratedData
        ddsVoucherGenerated
        ddsAltered
        ddsCommNotCalculated
        ddsVouGenConfirm
        ddsAlterConfirm
        ddsCommCalConfirm
        SAVED
    End Enum

    ''' <summary>
    ''' Charges 0, PLEntry 1, LedgerTransfr 2, DebitTransfer 3, CreditWithInDebitAc 4,
    ''' RefInterestPaid 5, RefTDS 6.
    ''' </summary>
    Public Enum DailyTrnTypeEnum
        Charges
        PLEntry
        LedgerTransfr
        DebitTransfer
        CreditWithInDebitAc
        RefInterestPaid
        RefTDS
    End Enum

    ''' <summary>
    ''' All pinned, SQLSERVER 1 to OLEDB 7; no member is 0, so a default value selects none of them.
    ''' </summary>
    Public Enum DataBaseTypeEnum
        SQLSERVER = 1
        ORACLE = 2
        MYSQL = 3
        DB2 = 4
        MSACCESS = 5
        ODBC = 6
        OLEDB = 7
    End Enum

    Public Enum DataIndicatorEnum
        diTransactionFlag
        diUnAuthorised
        diDeletedTransaction
    End Enum

    ''' <summary>
    ''' EODPDSchemeProv 0 through AllInvolved 5; AllRecords is 2 and ActiveRecords 3.
    ''' </summary>
    Public Enum DataSelectEnum
        EODPDSchemeProv
        EODSchemeProv
        AllRecords
        ActiveRecords
        PartiesInvolved
        AllInvolved
    End Enum

    ''' <summary>
    ''' Insert 1 and Update 2 are pinned and the rest count on: InsertUpdate 3, Delete 4,
    ''' AuthoriseRecord 5, Success 11, Validate 17, Complete 23, UpdateMaster 26. No member is 0.
    ''' </summary>
    Public Enum DataUpdateEnum
        Insert = 1
        Update = 2
        InsertUpdate
        Delete
        AuthoriseRecord
        OverWrite
        duForDailyVoucher
        VoucherEntry
        duEnumUnlock
        Main
        Success
        InsertUpdateWithHistory
        InsertUpdate_SucessiveTransaction
        INSERTUPDATE_DELAYEDPOSTING
        enuDuplicateData
        Customize
        Validate
        Write
        ModeNormal
        Immediate
        ePass
        StandingInstruction
        Complete
        LogChanges
        i
        UpdateMaster
    End Enum

    ''' <summary>
    ''' Cancelled 0 and Issued 1; DupInstrStatusEnum also has Issued at 1 but Cancel at 0.
    ''' </summary>
    Public Enum DDStatusEnum
        Cancelled
        Issued
    End Enum

    Public Enum DeathEnum
        Death_for_Account_Holder
    End Enum

    Public Enum DebitInterestCategory
        Monthly
        Quaterly
    End Enum

    Public Enum DefaultValues
        Zero
    End Enum

    ''' <summary>
    ''' Reject 0, CASHIER_CONS_REJECTION 1, DailyTrnReject 2, through DuplicateTransaction 7.
    ''' </summary>
    Public Enum DeleteSourceEnum
        Reject
        CASHIER_CONS_REJECTION
        DailyTrnReject
        AuthorisationScreen
        VoucherEntryScreenAfterTokenRelease
        ForceDelete
        InvalidTransaction
        DuplicateTransaction
    End Enum

    Public Enum DenominationFlagEnum
        NotMatched
        AllNotNeeded
        eWithoutDenomination
    End Enum

    Public Enum DenominationStatusEnum
        NONDONE_DENO
        None
    End Enum

    Public Enum DepositClosureENum
        dpsTDClosed
    End Enum

    ''' <summary>
    ''' Monthly 0, NotApplicable 1, Quarterly 2, HalfYearly 3, Yearly 4. FDIntFreqEnum and
    ''' EnumInterestFreq put Quarterly at 1, and InterestFrequencyType puts Monthly at 1. A
    ''' frequency must be carried between these enums by name, not by number.
    ''' </summary>
    Public Enum DepositInterestFrequencyEnum
        Monthly
        NotApplicable
        Quarterly
        HalfYearly
        Yearly
    End Enum

    Public Enum DepositMastStatusEnum
        Rejected
    End Enum

    ''' <summary>
    ''' Closed is pinned to 9, then Matured 10, PreMatured 11, Paid 12; 0 to 8 have no name.
    ''' </summary>
    Public Enum DepositStatusEnum
        Closed = 9
        Matured
        PreMatured
        Paid
    End Enum

    Public Enum DepositTypeEnum
        Cancelled
    End Enum

    Public Enum DETransactionAuthorisationEnum
        getTrnAuthorisationAllowed
    End Enum

    Public Enum DETransactionTypeEnum
        getTrnTypeTransfer
    End Enum

    Public Enum DraftLostStatus
        DraftLost
        Reversed
    End Enum

    Public Enum DrawnAccountTypeEnum
        IWDClg
    End Enum

    ''' <summary>
    ''' Cancel 0, Issued 1, Paid 2, Stopped 3.
    ''' </summary>
    Public Enum DupInstrStatusEnum
        Cancel
        Issued
        Paid
        Stopped
    End Enum

    Public Enum ECSEnumMstType
        ECSCredit
        ECSDebit
    End Enum

    Public Enum eDeliveryChannels
        DelChnlATM
    End Enum

    ''' <summary>
    ''' Twenty-four options numbered 0 to 23: TRN2GROUP 0, DDISSUE 8, STOPPAYMENT 10, AGENDA1 15,
    ''' OptIntPayment 23.
    ''' </summary>
    Public Enum eDeliveryChnlOpts
        TRN2GROUP
        TRN2OTHER
        TRN2UTILITY
        TRN2GOVT
        TRN2RD
        TRN2FD
        TDINTTRANSFER
        TDRENEW
        DDISSUE
        LOCKERRENT
        STOPPAYMENT
        CHQISSUE
        PARTYSTMT
        FILEDOWNLOAD
        FILEUPLOAD
        AGENDA1
        AGENDA2
        AGENDA3
        AGENDA4
        AGENDA5
        AGENDA6
        AGENDA7
        OptBLRights
        OptIntPayment
    End Enum

    ' Choice for GetGovtUtilAcList: dDeliveryChennels lists accountnature 6 GLs for 1 and accountnature 10 GLs otherwise.
    Public Enum eGovtUtil
        ''' <summary>
        ''' Both are pinned; no member is 0.
        ''' </summary>
        Utility = 1
        Govt = 2
    End Enum

    ''' <summary>
    ''' Eleven statuses numbered 0 to 10: Retired 0, Issued 5, Cancelled 8, Invoked 10.
    ''' </summary>
    Public Enum eGuaranteeStatus
        Retired
        eExpired
        eChange
        eSuspense
        Reject
        Issued
        Amended
        Extended
        Cancelled
        Revoked
        Invoked
    End Enum

    Public Enum EnBaseType
        BaseTypeCommercial
    End Enum

    Public Enum EnBillCollBaseType
        Sale
        Purchase
    End Enum

    ''' <summary>
    ''' Initial 0 to PurchaseEntry 4 are numbered by position; the pinned members below then repeat,
    ''' reorder and skip values.
    ''' </summary>
    Public Enum EnBillCollectionStatus
        Initial
        Verified
        Discount
        Purchase
        PurchaseEntry
        ''' <summary>
        ''' Despatch = 4 equals PurchaseEntry, and Receipt follows as 5.
        ''' </summary>
        Despatch = 4
        Receipt
        ''' <summary>
        ''' ReceiptAuthorization 7 is declared before RealisedFully 6, so declaration order is not
        ''' value order. RealiseAuthorization 9 then resets the run, giving ReSet 10, Cancellation
        ''' 11 and Modified 12; 8 has no name.
        ''' </summary>
        ReceiptAuthorization = 7
        RealisedFully = 6
        RealiseAuthorization = 9
        ReSet
        Cancellation
        Modified
    End Enum

    ''' <summary>
    ''' OCC 0, Cheque_Handling 1, OBDC 2, Remittance 3, ICCandIBC 4, All 5.
    ''' </summary>
    Public Enum EnBillsModule
        OCC
        Cheque_Handling
        OBDC
        Remittance
        ICCandIBC
        All
    End Enum

    Public Enum enChqStationaryType
        Cheque
        FixedDepositReceipt
        DD
        PO
    End Enum

    ''' <summary>
    ''' Forty-four operations numbered 0 to 43: enuAuthorise 0, BookingAuthorisation 18, ChequeRemit
    ''' 43.
    ''' </summary>
    Public Enum EnIBcOperationType
        enuAuthorise
        enuIBCRemittancePending
        enuUnRemit
        IbcInstrumentAcceptance
        IbcIbcLodgement
        IbcSupervisorAuthorisation
        IbcDeleteSupervisorAuthorisation
        IBcChequeRecDelAuth
        IBcChequeRealised
        IBcChequeReturned
        IBcChequeCanceled
        IBcChequeCancelledAuth
        IBcChqDelAuth
        IBcReturn
        IBcReturnAuth
        IBcDeleteReturnAuth
        IBcAcceptance
        IBcDelChqRemit
        BookingAuthorisation
        RemitGenerate
        RemitCancel
        ChqRemittance
        ChqRemittanceAuth
        RemitEntry
        ChqReceived
        ChqreceivedAuth
        RemittAuth
        BookingModify
        BillCancel
        ChequeReturnReq
        BillReject
        BillCancelAuth
        BookingEntry
        IBcReal
        IBcRealPost
        Post
        IBCRemove
        AuthorisationOfIBC
        ChequeReceived
        ChequeRealisation
        ChequeRealisationReject
        ChequeReceivedAuthorisation
        ChequeRealisedAuthorisation
        ChequeRemit
    End Enum

    ''' <summary>
    ''' ICCBooking 1 and ICCReturnEntry 6 are pinned; Interbank_Return 7 and the rest count on to
    ''' Remit 34 (enuAuthorise 8, ICCCancelled 12, ClearingPost 26). 0 and 2 to 5 have no name.
    ''' </summary>
    Public Enum EnICCOperationType
        ICCBooking = 1
        ICCReturnEntry = 6
        Interbank_Return
        enuAuthorise
        enuIccRemmittancePending
        enuICCUnMarkRemitt
        ICCBookingAuthorise
        ICCCancelled
        ReceiveEntry
        ReceiveAuthorise
        ReaziliseEntry
        ReaziliseAuthorise
        ICCRemittanceEntry
        ICCRemittanceAuthorise
        ICCReturnAuthorise
        ICCRemittanceCancel
        ICCCanceledEntry
        ICCCanceledAuthorise
        ICCCancelDelete
        IccDishonored
        ICC_OP_ICCRemit
        ClearingPost
        UpdateICCReturn
        AuhorisePayment
        AuthoriseReceive
        AuthoriseRemit
        Pay
        Receive
        ICCRealization
        Remit
    End Enum

    ''' <summary>
    ''' Yes is pinned to 1 here and in EnIsRealiseAuthorised and EnPurchaseAuthorised, but left at 0
    ''' in EnIsDiscounted and EnIsPurchased. Yes is therefore not the same number across these
    ''' flags.
    ''' </summary>
    Public Enum EnIsDespatched
        Yes = 1
    End Enum

    ''' <summary>
    ''' Yes is 0, the same as an unset value of this type, so a default EnIsDiscounted reads as Yes.
    ''' </summary>
    Public Enum EnIsDiscounted
        Yes
    End Enum

    Public Enum EnIsPurchased
        Yes
    End Enum

    Public Enum EnIsRealiseAuthorised
        Yes = 1
    End Enum

    Public Enum EnLocationType
        NPC
    End Enum

    ''' <summary>
    ''' OBCNew 0 to OBSForciblyDue 3 are numbered by position, and the next five are pinned out of
    ''' order. From EN_REVERT_RECEIVE 9 the count climbs to AuthoriseSettlementList at 54 and passes
    ''' 22 and 23 again on the way.
    ''' </summary>
    Public Enum EnOBCOperationType
        OBCNew
        OBCChangeReal
        OBCSale
        OBSForciblyDue
        EnRecOBC = 22
        EN_UN_RECEIVE = 5
        EN_RE_AUTHORISE = 23
        ''' <summary>
        ''' EnAuthOBC = 22 repeats EnRecOBC's value, so the two names compare equal.
        ''' </summary>
        EnAuthOBC = 22
        EnReturnOBC = 8
        EN_REVERT_RECEIVE
        OBCReceiveRevoke
        Insert
        Recovery
        Verfication
        Reset
        DiscountAuth
        ResetAuth
        Purchase
        PurchaseRest
        PurchaseAuth
        PurchaseRes
        Despatch
        ''' <summary>
        ''' Implicit 22 (EnReturnOBC 8 plus fourteen), the third name for 22 after EnRecOBC and
        ''' EnAuthOBC. ReceiveAuth below is 23, equal to EN_RE_AUTHORISE. In a Select Case, the
        ''' first Case that lists any of these names takes the value.
        ''' </summary>
        Receipt
        ReceiveAuth
        Realise
        RealiseAuth
        Reminder
        Cancellation
        CancelAuth
        DueDateChange
        ModifyBill
        EnOBCOperationType_Transfer
        EnOBCOperationType_EditingOBC
        EnOBCOperationType_Purchase_Modify
        EnOBCOperationType_Discount
        EnOBCOperationType_ChangeDueDate_Revert
        EnOBCOperationType_Finacing_Authorisation
        EnOBCOperationtype_sendToCollection
        EnOBCOperationtype_Finacing
        UpdateChangeDueDate
        AuthorizeChangeDueDate
        Entry
        AllList
        AuthorisePurchase
        AuthoriseDiscounting
        AuthorisedReceive
        DiscountedList
        MarkDiscountList
        MarkReturnedList
        AuhPurchaseList
        AuthoriseDiscountlist
        AuthoriseReceiveList
        AuthoriseRealiseList
        AuthoriseDespatchList
        AuthoriseSettlementList
    End Enum

    ''' <summary>
    ''' Twelve members numbered 0 to 11; None is 6, not the zero default, and Purchase is 11.
    ''' </summary>
    Public Enum EnOCCOBCBaseType
        BaseTypeProduceLimit
        BaseTypeCirculateLimit
        Bill
        Cheque
        PayOrder_DemandDraft
        enIntReceivable
        None
        BP
        BD
        OCC
        Batch
        Purchase
    End Enum

    ''' <summary>
    ''' Forty-four operations numbered 0 to 43: SetCPStatus 0, Purchase 17, Normal 28, Realisation
    ''' 43. EnOBCOperationType.Purchase also comes out at 17.
    ''' </summary>
    Public Enum EnOCCOperationType
        SetCPStatus
        SetAcno
        AmendOCC
        DeleteOCC
        Purchase_DiscountOCCAuthorisation
        PurchaseDiscountOCCAuthorise
        Dispatch
        ReceiveOCC
        ReceiveOCCAuthorisation
        LostOCC
        MarkAsReturned
        SetCPDueDt
        SetDueDateAuthorisation
        SetDueDateRejection
        Purchase_DiscountOCC
        Payment
        AdjustFull
        Purchase
        enmSend
        enmReauthRealise
        enmReauthReceive
        enmReauthPurchase
        EnRecOcc
        EN_UN_RECEIVE
        EN_RE_AUTHORISE
        EnAuthOcc
        EnReturnOcc
        OCCReceiveRevoke
        Normal
        AddNew
        Authorisation
        DueDateChange
        BankGuarantee
        OCCAdd
        PurchaseOpenDeposit
        DirectRealise
        EntryAuthoris
        AuthoriseDelete
        ReceiveAuthorisDelete
        PurShaserAuthoris
        Despatch
        Receiving
        ReceiveAuthoris
        Realisation
    End Enum

    ''' <summary>
    ''' BankersCheque 0, BillToCollect 1, BillOnCollection 2.
    ''' </summary>
    Public Enum EnOCCType
        BankersCheque
        BillToCollect
        BillOnCollection
    End Enum

    Public Enum EnPurchaseAuthorised
        Yes = 1
    End Enum

    Public Enum EnSendToSelfBranch
        No
    End Enum

    ''' <summary>
    ''' enSignatory 0, enCustomer 1, enUserLogin 2.
    ''' </summary>
    Public Enum enThumbEntryType
        enSignatory
        enCustomer
        enUserLogin
    End Enum

    Public Enum EnumAccountsLedgerBaseType
        GLPL
        RDAccount
    End Enum

    ''' <summary>
    ''' Completed is the lone member and so 0, as in EnumChargesProcess, EnumCrIntProcess and the
    ''' other process enums whose only member is Completed. A variable of any of them left unset
    ''' already equals Completed.
    ''' </summary>
    Public Enum EnumAgClgIntProcess
        Completed
    End Enum

    Public Enum enumBankCodes
        BKRDCC
    End Enum

    Public Enum EnumBaseAcTypes
        CashCredit
        actypeCurGLSubHead
    End Enum

    Public Enum enumChargeReason
        chargeRsn_DailyDeposit_Payment_Commission
    End Enum

    Public Enum EnumChargesProcess
        Completed
    End Enum

    ''' <summary>
    ''' Normal 0, Second 1, HighValue 2, Instrument 3, Special 4, Returned 5. ClearingTypesEnum pins
    ''' Instrument to 1, so the two enums differ for the same name.
    ''' </summary>
    Public Enum EnumClearingTypes
        Normal
        Second
        HighValue
        Instrument
        Special
        Returned
    End Enum

    Public Enum EnumCrIntProcess
        Completed
    End Enum

    Public Enum EnumDrIntProcess
        Completed
    End Enum

    Public Enum EnumEntity
        Yes
    End Enum

    Public Enum EnumErrorLogType
        ErrorLog
    End Enum

    Public Enum EnumExistOrDuplicate
        enmDuplicate
        DUPLICATECHECK
    End Enum

    Public Enum EnumGeneralDB
        Yes
    End Enum

    Public Enum EnumGeneralDetProccess
        Completed
    End Enum

    Public Enum EnumInt_Compound_Indicator
        Compound
    End Enum

    ''' <summary>
    ''' Monthly 0, Quarterly 1, HalfYearly 2, Yearly 3, then Daily 4, Weekly 5, Fortnightly 6.
    ''' </summary>
    Public Enum EnumInterestFreq
        Monthly
        Quarterly
        HalfYearly
        Yearly
        Daily
        Weekly
        Fortnightly
    End Enum

    Public Enum EnumJointProcess
        Completed
    End Enum

    Public Enum EnumLimitSecProcess
        Completed
    End Enum

    Public Enum EnumModuleIDS
        m_DayEndSweepmgmnt
    End Enum

    Public Enum EnumNomineesProcess
        Completed
    End Enum

    Public Enum EnumOperationMode
        Singly
        SingleOrAnyOne
    End Enum

    Public Enum EnumPenalIntCalcProcess
        Completed
    End Enum

    Public Enum EnumPenalIntProcess
        Completed
    End Enum

    Public Enum EnumPowerofAttProcess
        Completed
    End Enum

    ''' <summary>
    ''' Completed 0 and ProcessOver_No 1.
    ''' </summary>
    Public Enum EnumProcessOver
        Completed
        ProcessOver_No
    End Enum

    Public Enum enumProducts
        LoanChargesReceivable
        LoanPreCloserLegalCharges
    End Enum

    Public Enum EnumRemarksProcess
        Completed
    End Enum

    Public Enum enumRep
        enumPEPRegister
        enumPEPRegisterBMA
        enumAboveMonthlyIncome
    End Enum

    Public Enum EnumSignatoriesProcess
        Completed
    End Enum

    ''' <summary>
    ''' statusDeleted 0, statusGood 1, CBS_STATUS_PENDING_TO_MAJOR 2, CBS_STATUS_IRREGULAR 3.
    ''' </summary>
    Public Enum enumStatus
        statusDeleted
        statusGood
        CBS_STATUS_PENDING_TO_MAJOR
        CBS_STATUS_IRREGULAR
    End Enum

    Public Enum EnumTDInterestReference
        ePerTDPerIntDate
    End Enum

    Public Enum EnumTranBank
        jB
    End Enum

    Public Enum EnumTransactionFromType
        CABC_COMMISSION
    End Enum

    Public Enum EnumTransactionType
        Deposits
    End Enum

    Public Enum EnumTranType
        ''' <summary>
        ''' Pinned at 21, the same number as TransactionTypeEnum.Contra.
        ''' </summary>
        Contra = 21
    End Enum

    Public Enum EnumUserTransactions
        RecurringDepositMapping
    End Enum

    ''' <summary>
    ''' DD_PAY_VOUCHER 0 through DD_FULL_LOST 4, by position.
    ''' </summary>
    Public Enum EnumVoucherStatus
        DD_PAY_VOUCHER
        MT_PAY_VOUCHER
        TT_PAY_VOUCHER
        DD_FULL_STP
        DD_FULL_LOST
    End Enum

    Public Enum EnumVoucherTypes
        InterestDistribution
    End Enum

    ''' <summary>
    ''' Maruti_Vehicle_Loan 0 through Credit_Card 10, by position.
    ''' </summary>
    Public Enum eRequestID
        Maruti_Vehicle_Loan
        Maruti_Automobile_Loan
        Dealer_OEM_Solutions
        Customer_Grievance
        Open_New_Account
        Home_Loan
        Personal_Loan
        Magnus
        Magnus_Ultima
        Add_Comfort_Loan
        Credit_Card
    End Enum

    Public Enum eStatementFormat
        Summary
    End Enum

    ''' <summary>
    ''' Thirteen options numbered 0 to 12: Debit 0, Credit 1, Both 2. Names that read alike, such as
    ''' Both, CrAndDr and CrdrBoth, are different values (2, 5 and 12).
    ''' </summary>
    Public Enum eSupplimentryOpt
        Debit
        Credit
        Both
        CR
        DR
        CrAndDr
        DebitSupplimentry
        CreditSupplimentry
        DebitOnly
        CreditOnly
        CashCrdr
        CompensationCrdr
        CrdrBoth
    End Enum

    Public Enum ExtConvRenIndEnum
        FDConversion
    End Enum

    Public Enum FDCummEnum
        NonCummulative
    End Enum

    Public Enum FDExtensionEnum
        DueDateChangeExtension
        ExtensionAutoTransferAcNo
    End Enum

    ''' <summary>
    ''' Monthly 0, Quarterly 1, HalfYearly 2, Yearly 3, the same numbers as EnumInterestFreq's first
    ''' four.
    ''' </summary>
    Public Enum FDIntFreqEnum
        Monthly
        Quarterly
        HalfYearly
        Yearly
    End Enum

    ''' <summary>
    ''' Cummulative 0 and NonCumulative 1. FDCummEnum and CummNonCumm put NonCummulative at 0, the
    ''' opposite number.
    ''' </summary>
    Public Enum FDIntIndEnum
        Cummulative
        NonCumulative
    End Enum

    ''' <summary>
    ''' FDAdvance 0 through JointActChange 9, by position.
    ''' </summary>
    Public Enum FDVoucherTypeEnum
        FDAdvance
        FDExchange
        FDDeposit
        FDMatureClosure
        FDPreMatureClosure
        FDNomination
        FDSplit
        FDOrdinaryPre
        FDFinYearClosure
        JointActChange
    End Enum

    Public Enum FiguresIn
        Thousands = 1
        Millions = 2
    End Enum

    ''' <summary>
    ''' ValidationParameterProblem 0 through AntiVirusInstallationProblem 6. An unset result reads
    ''' as ValidationParameterProblem.
    ''' </summary>
    Public Enum FileControlResultCode
        ValidationParameterProblem
        VirusFound
        ExtensionChangeFound
        SizeExceddFound
        DuplicateFileFound
        NoRealseFound
        AntiVirusInstallationProblem
    End Enum

    Public Enum FileStatusEnum
        pending
    End Enum

    Public Enum FirstLastEntryBooleanEn
        Allowed
    End Enum

    ''' <summary>
    ''' iNormalUser 0 to iHRAdminUser 4 are pinned in order; cFIUser follows as 5.
    ''' </summary>
    Public Enum FIUserType
        iNormalUser = 0
        iBankUser = 1
        iFranchisedUser = 2
        iDailyDepositAgent = 3
        iHRAdminUser = 4
        cFIUser
    End Enum

    ''' <summary>
    ''' Authorised 0 and Rejected 1, the same numbers as ModuleStatusEnum.
    ''' </summary>
    Public Enum FlagStatus
        Authorised
        Rejected
    End Enum

    Public Enum FriTransIndicatorEnum
        FriTransIndicator_SuppVchr
    End Enum

    Public Enum FundsTrfTransEnum
        IsFundTrfTransaction
        NotFundTrfTransaction
    End Enum

    ''' <summary>
    ''' Thirty-one conditions numbered 0 to 30: gRecLE 0, None 3, ForEdit 9, RecordModified 30. None
    ''' is not the zero default.
    ''' </summary>
    Public Enum GetRecordConditionEnum
        gRecLE
        GetRecord_ForUpdate
        enmFromFirst
        None
        Active
        GetSchemeRecord
        whereAcType
        eAllScheme
        eOPEN_AGENT
        ForEdit
        GetPrimaryKeyValue
        ByName
        ConFetch
        NoBoDateCheck
        vbBySanctionAuthority
        ForEqual
        GreaterOrEqual
        Model
        byExactValue
        byValue
        PrematureDeposit
        All_Records
        Only_Deleted_Records
        Except_Deleted_Records
        Only_Authorised
        Only_UnAuthorised
        rtAlteredAndUNAuthorised
        rtAuthoisedAndUNAuthorised
        CheckAuthorised
        New_OR_NotAuthorised
        RecordModified
    End Enum

    ''' <summary>
    ''' Thirty-seven reasons numbered 0 to 36: gRrFill 0, None 14, ForUpdate 18, GetRecord 36.
    ''' </summary>
    Public Enum GetRecordReasonEnum
        gRrFill
        gRrAuthorisation
        gRrAuthDelete
        gRrUnAuthDelete
        gRrAuthPass
        gRrAuthReject
        GetRecord_Other
        GetRecord_CalledByUpdate
        GetRecord_CalledForApprove
        GetRecord_CalledForReject
        GetRecord_CalledForAuthorisedCheck
        GetRecord_CalledForAuthorisedEdit
        enmForDetails
        enmForAgentCom
        None
        ForViewing
        eViewScheme
        BusinessReason
        ForUpdate
        VoucherTypeNotInBGCCharge
        ConForEdit
        OtherPurpose
        vbForCharge
        ForDescription
        GetForAdd
        GetForModify
        GetForDelete
        GetForAuthorise
        GetForDisplay
        GetForCorrection
        GetRecordForDataModification
        NonCustomerID
        NotAuthorised
        Authorised
        Modified
        New_
        GetRecord
    End Enum

    ''' <summary>
    ''' Liability 0, Transit 1, PayOrder 2.
    ''' </summary>
    Public Enum GLAccountNatureEnum
        Liability
        Transit
        PayOrder
    End Enum

    ''' <summary>
    ''' Asset 0 through ReceiptPayment 12: None 5, Liability 6, CashClearingAccount 7. None is not
    ''' the zero default, and Liability's number differs from GLAccountNatureEnum (0) and
    ''' AccountNatureEnum (17).
    ''' </summary>
    Public Enum GLPLAccountNatureEnum
        Asset
        gDraftsPOs
        gDDPOs
        gGovernmentDues
        gUtilityPayments
        None
        Liability
        CashClearingAccount
        TransferClearingAccount
        pnAccountPayableGL
        GLPayable
        GLReceivalbe
        ReceiptPayment
    End Enum

    ''' <summary>
    ''' SELALL 0, SELOVERDUE 1, SELVALUEDATE 2, SELWITHOUT 3.
    ''' </summary>
    Public Enum GLRPSELECTTYPE
        SELALL
        SELOVERDUE
        SELVALUEDATE
        SELWITHOUT
    End Enum

    Public Enum GLTransactionOpCodeEnum
        SBReturn
        SBPostage
    End Enum

    ''' <summary>
    ''' Controlling is pinned at 1, so ggLiability is 2 and Recovery 3; no member is 0.
    ''' </summary>
    Public Enum GLTypesEnum
        Controlling = 1
        ggLiability
        Recovery
    End Enum

    Public Enum GPRSFunctionId
        NONE
        FUNDSTRANSFER
    End Enum

    Public Enum GuaranteeMarginEnum
        Increase
    End Enum

    Public Enum HolidayInterestEnum
        YES = 1
    End Enum

    ''' <summary>
    ''' The digit at the end of each name is not its value: RTGSNEFTHoliday_3 is 0, RTGSHoliday_1 is
    ''' 1 and NEFTHoliday_2 is 2.
    ''' </summary>
    Public Enum HolidayTypeEnum
        RTGSNEFTHoliday_3
        RTGSHoliday_1
        NEFTHoliday_2
    End Enum

    Public Enum IBAllowedEnum
        No
    End Enum

    Public Enum IBcChequeBy
        CashClearing
    End Enum

    ''' <summary>
    ''' Thirteen statuses numbered 0 to 12: Dishonoured 0, Cancelled 2, IBCChqRealised 6,
    ''' IBCAccepted 12.
    ''' </summary>
    Public Enum IBCStatusEnum
        Dishonoured
        Transfer
        Cancelled
        IBCModified
        IBCBookSupAuth
        IBCChqReceived
        IBCChqRealised
        IBCChqReturned
        IBCChqRemitted
        IBCChqRemitAuth
        IBCReturned
        IBCReturnAuth
        IBCAccepted
    End Enum

    ''' <summary>
    ''' Twenty-one members numbered 0 to 20: IBTransCr 0, heOriginating 9, AuthoRespDebtor 20.
    ''' </summary>
    Public Enum IBITOrgRespEnum
        IBTransCr
        IBTransDr
        iorIBITResp
        iorIBITOrg
        Respond_HO_Cr_Adjustment_Own_Book
        Issue_Dr_Local
        Issue_Cr_Local
        Response_Cr_Ref_Branch
        Response_Dr_Ref_Branch
        heOriginating
        heResponding
        heRespondingComm
        heOriginatingComm
        enuPaying
        enuTransfer
        IBITOrgCreditor
        IBITOrgDebtor
        IBITRespCreditor
        IBITRespDebtor
        AuthoRespCreditor
        AuthoRespDebtor
    End Enum

    Public Enum iCBSReportEnum
        BalBookGrpSubGrp
        StatmentListMultiBalGroupNPA
        saccountbalshort
        AccountRiskCategorySummaryReport
    End Enum

    Public Enum ICCRemittanceOperationType
        enuICCRemAuthorise
        enuICCRemAdd
        enuRevoke
    End Enum

    Public Enum IncomeLekageModuleEnum
        ChequeBookModule
    End Enum

    Public Enum Ind7TypeEnum
        Charges
        Interest
        Penal
    End Enum

    ''' <summary>
    ''' EqualInstallment 0, Varying 1, EQUATED_PRINCIPAL_AMOUNT 2, DIMINISHING 3.
    ''' </summary>
    Public Enum InstallmentTypeEnum
        EqualInstallment
        Varying
        EQUATED_PRINCIPAL_AMOUNT
        DIMINISHING
    End Enum

    ''' <summary>
    ''' Nested class with no fields or methods; an instance carries nothing beyond what Object
    ''' provides.
    ''' </summary>
    Public Class ImpDailyAscii
    End Class

    Public Enum InstitutionTypeEnum
        Corporate
    End Enum

    Public Enum InstrumentTypeEnum
        Cheque
        DemandDrafts
    End Enum

    Public Enum InterestAfterMaturityEnum
        YES = 1
    End Enum

    Public Enum InterestApplicableEnum
        Yes
        AsComputeObjAccIntSub
    End Enum

    Public Enum InterestCalcIndicatorEnum
        No_Interest
        Interest_Calc_As_Per_Rule
    End Enum

    Public Enum InterestComputationEnum
        Simple
        Compound
    End Enum

    ''' <summary>
    ''' NotSet 0, Monthly 1, Quarterly 2, HalfYearly 3, Yearly 4, AtMaturity 5, so NotSet is the
    ''' default of an unassigned value.
    ''' </summary>
    Public Enum InterestFrequencyType
        NotSet
        Monthly
        Quarterly
        HalfYearly
        Yearly
        AtMaturity
    End Enum

    ''' <summary>
    ''' CreditBalance 1 and AlternateDrCr 2 are pinned; Recovery follows as 3, and no member is 0.
    ''' </summary>
    Public Enum InterestIndEnum
        CreditBalance = 1
        AlternateDrCr = 2
        Recovery
    End Enum

    Public Enum InterestIndicatorEnums
        Credit7Interest
    End Enum

    ''' <summary>
    ''' Twenty-eight rate types numbered 0 to 27: DrawingPowerHistoric 0, PenalInterest 3,
    ''' TermDepositRate 16, PenalAmountRate 27.
    ''' </summary>
    Public Enum InterestRateTypeEnum
        DrawingPowerHistoric
        FDInterest
        Against_Clearing
        PenalInterest
        LoanAgainstClg
        AccountOperative
        AccountDebitRate
        DISBURSEMENTSCHEDULE
        ThresholdInterest
        PenalPLRRate
        PLRType
        LoanUpToDateRates
        CreditInterestRate
        DebitInterestRate
        SavingsInterestRate
        InterestRate
        TermDepositRate
        IntRateLoan
        DepositPosting
        Rates_All
        Rates_Deposit
        Rates_Interest
        Rates_AgCLG
        Rates_Penal
        Rates_IOCrRate
        Com
        Daily
        PenalAmountRate
    End Enum

    Public Enum InterestTransEnum
        ''' <summary>
        ''' Pinned at 26. TransactionEnum.InterestReceivable is 33, a different number.
        ''' </summary>
        InterestReceivable = 26
    End Enum

    Public Enum IntIndDrEnum
        SimpleInterest
    End Enum

    Public Enum IntMatDistributionEnum
        Interest
        Maturity
    End Enum

    Public Enum IntOnEMIBasisEnum
        EMISlabBased
    End Enum

    Public Enum IntOnPartyQtr
        Yes
    End Enum

    Public Enum IntRefEnum
        FromDayMonthYear
    End Enum

    Public Enum IsBlackListed
        Marked
        Active
    End Enum

    Public Enum IsBorrowerTypeEnum
        Borrower
    End Enum

    Public Enum IsCustActive
        Deleted
    End Enum

    Public Enum IWCL_ReturnChgTransTypeEnum
        IWCL_RtnChargesMark
    End Enum

    Public Enum JoinCondEnum
        JCOr
    End Enum

    ''' <summary>
    ''' Amendment is pinned to 1, giving Cancellation 2 and Retirement 3. LC is pinned to 0 and LG
    ''' to 5, followed by Custom 6, AmdBook 7, CanBook 8 and RetBook 9. Payment is pinned to 10, and
    ''' 4 has no name.
    ''' </summary>
    Public Enum LC_Module_Type
        Amendment = 1
        Cancellation
        Retirement
        LC = 0
        LG = 5
        Custom
        AmdBook
        CanBook
        RetBook
        ''' <summary>
        ''' Pinned to 0, the same as LC, so LC and LC_Account_Open are one value under two names.
        ''' </summary>
        LC_Account_Open = 0
        Payment = 10
    End Enum

    Public Enum LiberalFlexibleEnum
        YES = 1
    End Enum

    Public Enum LienEnum
        Renewal
    End Enum

    ''' <summary>
    ''' intReverseLimit 0, Closer 1, Sanc 2, DrawingPower 3, StockValue 4.
    ''' </summary>
    Public Enum LimitAccessEnum
        intReverseLimit
        Closer
        Sanc
        DrawingPower
        StockValue
    End Enum

    ''' <summary>
    ''' NotSet 0, LoanLimit 1, OverDraftLimit 2, Amount_Insert_DrawingPwr_Modify 3,
    ''' WithDocDate_ChgReg 4.
    ''' </summary>
    Public Enum LimitListForEnum
        NotSet
        LoanLimit
        OverDraftLimit
        Amount_Insert_DrawingPwr_Modify
        WithDocDate_ChgReg
    End Enum

    Public Enum LimitNatureEnum
        SecurityBase
    End Enum

    Public Enum LimitsStatusEnum
        EnumLimit_Pending
    End Enum

    Public Enum LimitsTypeEnum
        RenewableLimitType
    End Enum

    Public Enum LimitTypeEnum
        Fund_Based
        Separate
    End Enum

    Public Enum LoanAccountStatusEnum
        Rejected
    End Enum

    Public Enum LoanInstallmentStatusEnum
        NoPaymentYet
    End Enum

    ''' <summary>
    ''' EMI 0, Multiple 1, NewBajaj 2, Arrears 3. LoanTypeEnum puts EMI at 4.
    ''' </summary>
    Public Enum LoanInstallmentTypeEnum
        EMI
        Multiple
        NewBajaj
        Arrears
    End Enum

    Public Enum LoanPurpose
        Home
    End Enum

    Public Enum LoanRepayWithBreakup
        On_clear_balance
        On_All_dues
    End Enum

    Public Enum LoanReport
        PaidInstallments
        UnPaidInstallments
    End Enum

    ''' <summary>
    ''' Thirteen loan types numbered 0 to 12: SOFT_LOAN 0, EMI 4, LoanClosure 6,
    ''' LoanChargesCollection 12.
    ''' </summary>
    Public Enum LoanTypeEnum
        SOFT_LOAN
        CC_ACCOUNT
        HP_LOAN
        SimpleInterest
        EMI
        LoanAdvance
        LoanClosure
        LoanPayment
        LoanSuspension
        LoanInterestPayment
        LoanSuspCreditInt
        LoanSuspInterestPayment
        LoanChargesCollection
    End Enum

    Public Enum LoginEnum
        SystemLogin
    End Enum

    ''' <summary>
    ''' Eight implicit members with cSuccess last, at 7. 0 is cInvalidLoggInAttempt, so a result
    ''' never assigned reads as an invalid attempt rather than success, and a success test has to
    ''' compare with cSuccess, not zero.
    ''' </summary>
    Public Enum LoginStatusEnum
        cInvalidLoggInAttempt
        cUserInDifferentBranch
        cUnauthorised
        cUserDisabled
        cIncorrectPassword
        cMultipleLoginNotAllowed
        cPasswdTimeOver
        cSuccess
    End Enum

    Public Enum LotStatusEnum
        LotReversed
    End Enum

    Public Enum MaintainanceModeEnum
        No
    End Enum

    Public Enum MainVoucherTakenFromEnum
        vtRenewalProcess
        vtRenewalPRocessDateRange
    End Enum

    Public Enum MakerCheckerEnum
        Checker
        Rejected
    End Enum

    Public Enum Misc
        Renewed
    End Enum

    ''' <summary>
    ''' Twenty-two targets numbered 0 to 21: AccountGeneralDetails 0, AdhocCorrection 9, LoanDetails
    ''' 17, DailyDepositCorrection 21.
    ''' </summary>
    Public Enum ModifyingEnum
        AccountGeneralDetails
        AccountJointNames
        AccountNominees
        AccountSignatories
        AccountRemarks
        AccountPowerOfAttornery
        AccountSureties
        AccountLinkOpcls
        AccountStatisticalCodes
        AdhocCorrection
        DormantInBulk
        RegularInBulk
        RemovePermanentLienInBulk
        ModifyInterestDetails
        ModifyRateInBulk
        ModifyRateCode
        ModifyOpClsRateCode
        LoanDetails
        LoanDueDateChange
        DisbursementSchedule
        AccountModificationDailyDeposit
        DailyDepositCorrection
    End Enum

    Public Enum ModuleIDEnum
        atClearBalance
        CommonModule
    End Enum

    Public Enum Modules
        ChequeBook
    End Enum

    Public Enum ModuleStatusEnum
        Authorised
        Rejected
    End Enum


    ''' <summary>
    ''' Five codes are pinned: Accounts 101, UserExit 182, InterbranchBatchTransfer 201, ATMBox 1008
    ''' and GeneralTransaction 1041. Each later member counts on from 1041: Vouchers 1046, NotSet
    ''' 1062, None 1153, NEFT 1174, vchPassing 1322. No member is 0, and despite their names NotSet
    ''' and None are not the default.
    ''' </summary>
    Public Enum ModuleTypesEnum
        Accounts = 101
        UserExit = 182
        InterbranchBatchTransfer = 201
        ATMBox = 1008
        GeneralTransaction = 1041
        ''' <summary>
        ''' This is the first implicit module. Every code from here down depends on its position, so
        ''' a module added mid-list renumbers all the later ones.
        ''' </summary>
        POFC
        BaseGLTrn
        BaseLoanPay
        TransferVoucherForLoanDueSilentInt
        Vouchers
        Head_Office
        CIF
        bDDIssueO
        DayEnd_PL_Init_HO_Branch
        DayEnd_Draft_GL_Init_HO_Branch
        Transfer
        DailyTransactions
        ClamasTransactions
        GLTransactions
        OthersModule
        HeadCasher
        TRANSACTIONMODULE
        CASHIERMODULE
        DemandDraft
        mtCharges
        NotSet
        CHequeTransaction
        PostageCharges
        InwardClearingModule
        SBModule
        ConvClearingModule
        ICBInwardTransfer
        ICBOutwardTransfer
        OCCOBCReceive
        ClearingReturn
        ClearingModule
        Investment
        CommemoriveSales
        MT_COMMEMO_STOCK_RETURN
        enmDaily
        enmDDFI
        OtherThanTransactions
        PayOrderSale
        RemittanceModule
        AccountsEntry
        CashDepositVoucher
        CreditTransfer
        ChequeDebit
        POSv1_System_CashPayment
        POSInstrument
        CashPayment
        CashWithDraw
        OtherPayment
        HeadOfficeTransactionEntry
        Utility
        ChequePayment
        LoanAmountDisbursement
        LoanInstallmentCollection
        ForeignInwardRemittance
        ForeignOutwardRemittance
        ForeignCurrencyPurchase
        ForeignCurrencySale
        EBankingFundTransfer
        CardSettlementVoucher
        ServiceBranchTransactions
        ForReissue
        SripurTransfer
        DDPayment
        TRN
        TRNC
        MODULE_GL
        ATM
        BC
        BB
        Ledger
        BatchEntry
        HeadOfficeUpdate
        Accounting
        NDCClearing
        NDCTransfer
        FundsSweeping
        CGTMSE
        CGTMSEClaim
        REV_REV_AGST_TEMP
        ADMIN_EXP
        TERM_LOANS
        Dr_Charges
        TDS
        BankAccount
        eWITHHOLDING_TAX
        frmSNT
        frmMC
        frmPSB
        frmTELL
        CashPay_DemandLoan
        CashReceipt_DemandLoan
        CashSettlement_DayEnd
        TransferSettlement_DayEnd
        FAToA_c
        H2H_TRANSACTIONS
        Pigmy
        Advances
        ODBC
        TBA
        HO_DataEntry
        GSS
        CashModule
        CPCSModule
        ECSTransationModule
        Branch
        TermDepositModule
        RDIntOrAgentComm
        SixPracticeModule
        BatchPosting
        BankToBranchRemittance
        BranchToBankRemittance
        None
        BrReceipts
        BrPayments
        DayEndProcess
        Agriculture
        CashDepNonHo
        IdaDeposits
        GovtTrn
        HoModule
        HoInterBranch
        PencnSucss
        ForexCharges
        VikashVihar
        ForeignExchange
        ForexDeposited
        ChequeInvestmentAccountOpen
        Recurring
        CurrencyExchange
        RemittancePayment
        STD
        RTGS
        NEFT
        FILE_LOAD_TRN
        ABBA_Trn
        PIGMY_Trn
        Bulk_Transfer
        Guarantee_Trn
        sms_alerts
        InwardReturn
        DepositModule
        LoanModule
        Daily
        FDInterest
        InterestProcessing
        ScrollModules
        Chq_Ser
        ClampBased
        ModBegin
        frmMDIMain
        DepositRecon
        Savings
        IntPayableForSaving
        DepSys_Acc
        NonCustomerVoucher
        Upload
        FriTransactions
        Guarantee_Advances
        Insurance
        BankGuaranteeModule
        CODayEnd
        Interest
        INB
        LoanAccounts
        enmMTLoanPreCloser
        ControlRoom
        LoanSubsidy
        ClearingAdjustments
        Locker
        modLotMaster
        NewDate
        NPA
        PopGenerated
        enuHoForm
        OBC
        OCC
        PDCTransactions
        RTGSOut_42
        NEFTOut_93
        RegionalOffice_FrontOffice
        MoneyExchange
        POBC
        DDIssue
        dtCashInstruments
        SALARY
        eSICreationCharges
        SI
        StopPaymentChargesNReversalCharges
        TellerVoucher
        TDB
        Clearing_Input
        FdConversion
        FixedDeposit
        CTSClearing
        frmCustomerTran
        frmCustomerTrnConfirm
        TrnWrittenOff
        VAT
        frmBGReceive
        Commemorative
        Local_Shroff_E_Bills
        BillsClearing
        enmCA
        CBSModuleTypecsch
        OutwardClearing
        OutwardClearingFile
        Receivable
        DealWithBankAE
        scrollVoucherModule
        SBA_DDI
        ParallelEntry
        ChequeNonRealised
        enuCreditAdvices
        enuICC
        enuIBC
        enuBills
        LoansAndAdvances
        NA
        ChequeTransferwithoutCBS
        HOST_CASH_Coupons_ICONS
        ByCBS
        ComputerisedInstallment
        DayBegin
        FinAccounting
        LoanDisbursement
        Inward
        CodeDetails
        LoanAccountTiny
        RetailProducts
        CBS_Transactions
        ExchangeCounterModule
        NEFT_Files
        Other_Banks
        O_Cash_Receipt
        O_Cash_Payment
        O_Cash
        CoinTran
        OtherServices
        CPCSBills
        Deposit_Transaction
        Loan_Sevice_Charge
        Daily_transfer
        Sanchay_Transaction
        Online_Transaction
        ModuleRegistrar
        AccountClose
        gFoodCouponVoucher
        gPayOrderCancel
        gDepositLoanLinking
        gPrematureFDClosure
        PAY_ORDER
        ClearingVoucherWithUpdation
        SBCA
        CACASA
        ManDelMultiAcFromTrial
        CashWithdrawalAtPOS
        ChargesRecovery
        DepositMobilization
        ATM_Withdrawal
        ATMEJBAnk
        BRANCH_BALANCING
        mChequeInstruments
        FundsTransfer
        IssueOfTickets
        ChitLedger
        MobileRecharge
        Social_Security_Pension
        ExcessRecovery
        InterBranchATMCardsTrn
        InterBankATMCardsTrn
        CashIntransit
        ZeroPostings
        FIUser
        InterBranchHoTrf
        CorporateNetClub
        NetBanking
        Agent
        eOCSIICPayment
        mtNegotiatedInstruments
        mtNewDeposits
        vchPassing
    End Enum

    ''' <summary>
    ''' Forty options numbered 0 (AllRecords) to 39 (ListLangId) by position; mIntegerList is 32.
    ''' </summary>
    Public Enum myListOptions
        AllRecords
        ListAll
        ListCodeAndDescription
        Normal
        Active
        All
        CitywiseList
        AsPerCode
        Code
        CodeAlphaCode
        AllFields
        mlstWithRights
        CodeOrder
        Show_Both_Name_And_Code
        Code_Branch_Name
        Code_Only
        omlCode
        omlDescription
        lsltCodeNarration
        byCode
        List_By_CustomerCode
        welranixCodes
        Codes
        CodesAndNames
        Extended
        ListCodeAndAcNoOnly
        RCZ
        ByDescr
        CodeList
        Statics
        TypeCodeOnly
        TypeCodeName
        ''' <summary>
        ''' dZones.GetList compares its option with this member alone. mIntegerList returns only the
        ''' Code column in code order; every other option, Codes and CodesAndNames included, returns
        ''' code and trimmed name ordered by name.
        ''' </summary>
        mIntegerList
        LO_ForEditing
        LO_ForPrinting
        LO_ForCombo
        listCodeName
        ListINIDWise
        ListDescrWithINID
        ListLangId
    End Enum

    Public Enum NatureEnum
        Revenue
        Expenditure
    End Enum

    ''' <summary>
    ''' Sixteen periods numbered 0 to 15: Monthly 3, Quarterly 4, HalfYearly 5, OCCOBCIntPrd_Monthly
    ''' 6, OCCOBCIntPrd_Daily 7.
    ''' </summary>
    Public Enum OCCOBCIntPrd
        IPLastDateofMonth
        IPFirstDateofMonth
        MaturityInt
        Monthly
        Quarterly
        HalfYearly
        OCCOBCIntPrd_Monthly
        OCCOBCIntPrd_Daily
        OB_OneTime
        OB_None
        OnPurchaseMaturity
        Monthly_Hal4monthly
        Monthly_Qrt4monthly
        OnAlreadyAdded
        interestfromlastdate
        IntPrdToBills
    End Enum

    Public Enum OccOBCRecBy
        ClearingSettlement
    End Enum

    Public Enum OCCOBCReceipt
        Received
    End Enum

    Public Enum OCCOBCReceiveBy
        Collection
        Clearing
        ClearingNormal
    End Enum

    ''' <summary>
    ''' Seventeen operations numbered 0 (ReturnOperation) to 16 (ReturnCCBC).
    ''' </summary>
    Public Enum OCCOBCReceiveOperations
        ReturnOperation
        OCCOBCReceiveAdd
        OCCOBCReceiveEdit
        OCCOBCReceiveAdviceClg
        OCCOBCReceiveAuthorise
        OCCOBCReceiveDDClear
        OCCOBCReceiveRealise
        OCCOBCReceiveCancel
        OCCOBCReceiveRevokRealisation
        DeleteAllBill
        DeleteOneBill
        DeleteBatch
        EN_BATCH_VIEW
        IBCClerance
        ReceiveChqs_InterBr
        ChangeTran
        ReturnCCBC
    End Enum

    ''' <summary>
    ''' Yes and DuringDayOffLine are both pinned to 1. oimOffLineNStatus continues as 2 and the rest
    ''' count to OffLineInd at 12, with OffLine 8 and OnLine 11. No member is 0.
    ''' </summary>
    Public Enum OffLineIndEnum
        Yes = 1
        DuringDayOffLine = 1
        oimOffLineNStatus
        TerminalReplica
        Online_DataEntry_PostDone
        Offline_DataEntry_PostPending
        OFFLINEDATA
        TransactionMannual
        OffLine
        igOffLine
        OffLineTransaction
        OnLine
        OffLineInd
    End Enum

    Public Enum OperationModeNumbers
        OperationMode_Create
        OperationMode_Modify
    End Enum

    Public Enum Organization
        Code
        Description
    End Enum

    ''' <summary>
    ''' All pinned: UnPaid 0, Paid 1, Stoped 2, Reversed 3.
    ''' </summary>
    Public Enum PaidIndEnum
        UnPaid = 0
        Paid = 1
        Stoped = 2
        Reversed = 3
    End Enum

    Public Enum passentrytype
        CreditEntry = 6
    End Enum

    ''' <summary>
    ''' Twelve indicators numbered 0 (enmPassingSOD) to 11 (CHECK_CONTINUOSLY_PENDING_CLEARING).
    ''' </summary>
    Public Enum PassingIndicatorEnum
        enmPassingSOD
        enmPassingSODIgnore
        WARNING
        PASSSUPERVISOR
        PassingIndicatorAllowOnlyNonCashTransaction
        PassingIndicatorStopPayment
        PassingIndicatorTPAnyAmount
        PassingIndicatorNonTPLimitedAmount
        CHECK_CREDITLIMIT_CREDITABLEAMT
        CHECK_CLEARBALANCE_DRAWINGPOWER
        CHECK_CLEARBALANCE_PENDINGCLG
        CHECK_CONTINUOSLY_PENDING_CLEARING
    End Enum

    Public Enum PassingIndTrnEnum
        OtherBranchCHG
    End Enum

    Public Enum PassRejectEnum
        PassEnum
        RejectEnum
    End Enum

    Public Enum PayOrderPrintStatusEnum
        NotPrinted
    End Enum

    Public Enum PayOrderStatusEnum
        POIssued
        DrawnByCustomer
    End Enum

    ''' <summary>
    ''' LimitRate 0, DocRate 1, StockRate 2, InsuranceRate 3, QISRate 4.
    ''' </summary>
    Public Enum PenalRateTypeEnum
        LimitRate
        DocRate
        StockRate
        InsuranceRate
        QISRate
    End Enum

    Public Enum PendingTransactionEnum
        Copied
        FrontDesk
        ReversedTransaction
    End Enum

    Public Enum PensionStatusEnum
        PensionClosed
    End Enum

    Public Enum PLNatureEnum
        Income
        TradingAccount
    End Enum

    ''' <summary>
    ''' NotSet 0, Allow 1, No 2, Yes 3, Allowed 4, No_Posting 5, HOPostingAllowed 6,
    ''' BranchPostingNotAllowed 7. Yes and No are 3 and 2 here, not the 1 and 0 of YesNoEnum.
    ''' </summary>
    Public Enum PostingStatusEnum
        NotSet
        Allow
        No
        Yes
        Allowed
        No_Posting
        HOPostingAllowed
        BranchPostingNotAllowed
    End Enum

    ''' <summary>
    ''' NotPrinted 0 and Printed 1, the same as ChqBookPrintStatus.
    ''' </summary>
    Public Enum PrintInstrumentEnum
        NotPrinted
        Printed
    End Enum

    Public Enum ProccessEnum
        Authorisation
    End Enum

    Public Enum ProgIdEnum
        prgidDDIssueRegChennai
        prgidddissueregister
        EVBEFENLedgerStatement
        AccountAuthorize
        AccountReAuthorize
    End Enum

    Public Enum QueryType
        Trans
    End Enum

    Public Enum RateTypeEnum
        Normal
    End Enum

    Public Enum RealStatusEnum
        IBRealised
    End Enum

    Public Enum ReceiveByEnum
        DD
        Transfer
        Clearing
    End Enum

    ''' <summary>
    ''' Receive 0 and Pay 1, the same numbers as ReceivePayInTransitEnum, though the two are
    ''' separate types.
    ''' </summary>
    Public Enum ReceivePayEnum
        Receive
        Pay
    End Enum

    Public Enum ReceivePayInTransitEnum
        Receive
        Pay
    End Enum

    ''' <summary>
    ''' CASH 1, ACCOUNT 2, CURRENTACCOUNT 3, all pinned; no member is 0.
    ''' </summary>
    Public Enum RemainAmtPayModeEnum
        CASH = 1
        ACCOUNT = 2
        CURRENTACCOUNT = 3
    End Enum

    Public Enum RemarksTypeEnum
        GeneralTransfer
        AllTransaction
        Withdrawal
        Deposit
    End Enum

    Public Enum RemarkTypesEnum
        CustomerDead
    End Enum

    Public Enum RemitCodeEnum
        JVCode
    End Enum

    ''' <summary>
    ''' Fifty-seven parameters numbered 0 to 56: CashPayable 0, DemandDraft 9, All 49, PayOrder 53,
    ''' RemitCanclType_DD 56.
    ''' </summary>
    Public Enum RemittanceParam
        CashPayable
        ClearingPayable
        DraftPayable
        isRemitPayOrder
        DDCommission
        LocalChequeCommission
        BCCommission
        OnUsChequeCommission
        OnLineCommission
        DemandDraft
        DDByBranch
        POByBranch
        MTTByBranch
        Fxr
        EditDrawalAC
        EditSwiftMTA
        EditNostroAC
        EditIBankAC
        RemittReason
        MTTT_Pmt
        MTTT_Rec
        CurrentAcno
        V_PayOrders
        III_DDBearerCert
        CheckTrndateForPayorder
        BC
        OtherBankPO
        DraftOrPayorder
        BankerCheque
        BCPO
        PhysicalInstruments
        ReciptsIssued
        Instruments
        RemitDDPara
        RemitBCPOPara
        GLPayableForCancel
        GLPayableForRevalidation
        GLPayableForCharges
        GL
        SelfMTTTMiscCharges
        DemandDraftMiscCharges
        PayOrderMiscCharges
        HeadOfficeAccount
        MT_TT_FC
        OpenDD
        Mail_Transfer
        Telegraphic_Transfer
        StockPayOrder
        RemitName
        All
        TT_Credit_Transfer
        Own_Cheque_Credit
        ArAccount
        PayOrder
        SoldAmount
        RemitCanclType_BC
        RemitCanclType_DD
    End Enum

    Public Enum RemitteeBankEnum
        OurBank
        ConstituentBank
    End Enum

    ''' <summary>
    ''' Seventy-five operations numbered 0 to 74. IS_LD is 12, IS_PO 13 and RE_b_TT_L 15 here, while
    ''' BCPOStatusEnum gives the same names 1, 0 and 2, so a value cannot move between the two enums
    ''' by number.
    ''' </summary>
    Public Enum RemitTransOperationType
        PaidDrafts
        ManualDrafts
        ElectronicIssuedDrafts
        LostDraftsRepayment
        ManualLostDraftRepaymentClaim
        ElectronicLostDraftRepaymentClaim
        Issue_DD_Reissue
        Payment_DD_Reissue
        Cancel_DD_Reissue
        Issue_DD_Substitute
        Payment_DD_Substitute
        Cancel_DD_Substitute
        IS_LD
        IS_PO
        RE_Inst_TT
        RE_b_TT_L
        IS_Auth_LD
        IS_Auth_PO
        RE_Auth_LD
        RE_Auth_PO
        IS_HO
        IS_TT
        IS_DD
        DD_Origination_Payorder
        DraftParty_Reversal_Authorisation
        DDParty_Reversal_Authorisation
        DDParty_Cancel_Entry
        DDParty_Revalidation_Authorisation
        DraftParty_DuplicateAuthorisation
        Damage_DD_Duplicate_With_BC
        DDParty_Lost_Transaction_DuplicateEntry_Doubt
        Damage_Instrument_Duplicate_With_BC
        BCPO_Lost_Transaction_DuplicateEntry
        Damage_DD_Duplicate_Without_BC_Authorisation
        Damage_Instrument_Dulicate_Without_BC_Authorisation
        BCPO_Lost_Transaction_Authorisation
        Lost_Transaction_Authorisation_Doubt
        BCPO_Stop_Payment
        Instrument_Stop_Payment
        BCPO_Revoke_Stop_Payment_Authorisation
        BCPO_Stop_payment_Revoke_Authorisation_Doubt
        DDCopyEntry
        DDDuplicateLetter
        DDLost
        DDFoundInventory
        DDPaidInventory
        DDPaidLost
        BCPOStopPay
        BCPOFoundInventory
        BCPOPaidInventory
        BCPOPaidLost
        Cancellation
        Revalidation
        IssueEntry
        DDPaidRevalue
        DuplicateCancellation
        DuplicatePayment
        Annulment
        DD_LostReversal
        Discard
        IssueDD
        IssueDupDD
        IssueBC
        DuplicateDraft
        RemitAdvicePaid
        RemitAdviceActivated
        RemitAdviceCancelled
        DraftLostSOc
        DraftLostPurged
        DraftLostStopped
        Encashment
        BankRevalidated
        ReIssueLost
        BackLaterAdvice
        IndemnityReceived
    End Enum

    Public Enum RemitTrnTypeEnum
        PayOrderPayment
    End Enum

    Public Enum RePayAdjType
        LoanTenureRed
    End Enum

    ''' <summary>
    ''' 136 implicit reports, rptBusinessGuarantorLmtRpt 0 to HoExtract 135, then RptALMFdPeriodAmt
    ''' pinned to 10024; 136 to 10023 have no name. A report inserted above shifts every report
    ''' after it.
    ''' </summary>
    Public Enum ReportId
        rptBusinessGuarantorLmtRpt
        LimitRegister
        DraftPendingEntryRegister
        DDUnPaidRegister
        QISRegister
        LimitSummaryRegister
        LimitDetailRegister
        FdcbsrateMaturitySumm
        FdcbsrateMaturityDet
        ODInterestWiseAnalysis
        ENT_WEALTH_OF_SYVIRIO_DATEWISELIST
        ENT_WEALTH_OF_SYVIRIO
        PartyStatement
        LoansStatement
        LoanPartyStatement
        rptDDIssueRegChennai
        rptddissuereg
        PRIntSched
        BudgetPraposalIncrease
        BudgetPraposalDecrease
        AbnormalCollectionRegister
        DailyDepositExcessCashReg
        MemberMinMaxBalOtherBank_M
        MemberMinMaxBalOtherBank
        IntPayoutFDSumPayToAcWise
        IntPayoutFDDetPayToAcWise
        IntPayoutFDSumm
        ATMNimbus
        EVBEFENDayWiseBalSt_Details
        EVBEFENDayWiseBalSt_Summary
        Outstanding_ACTypeWise_Register
        Statement_of_Installment_Recd_Credited_to_Share_Capital_RetReg
        Statement_of_Installment_Recd_Credited_to_Share_Capital_Summary
        Statement_of_Installment_Recd_Credited_to_Share_Capital_Detailed
        Member_Wise_AC_Outstanding_Register
        rptRegPMMaster
        rptPMListWithTransactins
        rptPMTransactionList
        rptCRRAccounts
        rptATMProfile
        rptGLCBSCBSBalTallyTsfBranch
        rptGLCBSCBSBalTallyWithoutTsfBranch
        MultiCurrencyReceiptPaymentBaseTypeWise_witCrDrBal
        MultiCurrencyReceiptPaymentBaseTypeWise
        MonitorySummaryReport
        BalanceTallyDiffAmt
        BalanceTally
        PartyStatementDab
        EVBEFENPartyStatementDAB
        WrittenOffInterest
        PeldavoLoanStatementReport
        FDLedgerForPeldavo
        GLPLTransReport
        ALMFDRATEAMOUNTHOA
        ALMFDRATEAMOUNTSCH4
        RPTMNGNDTRAN
        iCBS_MngDayEnd4GrandTotal
        rptBranchWiseSplDep
        OBC_REGISTER_BOOK_COLLECTION
        OBC_REGISTER_BOOK_DESPATCH
        OBC_REGISTER_BOOK_RECEIPT
        OBC_REGISTER_BOOK_REALISE
        OBC_BOOK_REGISTER
        rptDcbStatment
        RepCashDeno_With
        RepCashDenoVault
        RepCashDeno_Without
        RepCashDeno_Without_Vault
        Cash_PaidSummary
        Cash_Paid
        Cash_PaidVault
        rptBlank
        CustomerLiabilityRegister
        CustomerTotLiabilitySec
        CustomerTotLiabilityAll
        BranchWiseDABandCashOnHand
        DailyDepositPositionBMA
        Rpt_RemDDDUpReg
        Rpt_RemDDCanReg
        BorrAcLedgerSt
        EVBEFENDailyPos
        EVBEFENBorLoanRepaymentSche
        BorrLoanRepayScheDetail
        EVBEFENLoanRepaymentSche
        LoanRepaymentSCheduleEVBEFENDetail
        Trial_Balance_With_PL
        TrialBalanceIndex_Landscape
        Trial_Balance_Landscape
        Trial_Balance
        Trial_Balance_Indexed
        Supplementary
        SurityForLoanReport
        AdvanceInspectionSecDueList
        SecurityDueRegister
        INTERESTACCCRUEDREPORT
        InsurancePremiumDetailReport
        InsurancePremiumSummaryReport
        InterBankBorrowingReport
        RatioAnalysisReport
        UserLevelRegister
        BranchStatus
        MobileBakingAlert
        SecurityWiseReport
        SecurityWiseReportSumm
        DemandCollection
        DemandCollection2
        DCRRegister
        DCRRegister2
        DCRRegister3
        DCRRegister4
        rptBalBook3
        rptBalanceBook
        rTrialBalanceNepalSummaryWithOpening
        rTrialBalSummaryWithOpening
        rTrialBalanceNepal
        rTrialBal
        rTrialBalanceNepalSummaryWithOutOpening
        rTrialBalSummaryWithOutOpening
        rTrialBalanceNepalWithOutOpening
        rTrialBalWithOutOpening
        UnClaimedDepositForRBI
        Rep_CreditAdvice
        Rep_SlipBookingData
        Rep_MofGlobalchqReport
        CashierwiseSummaryScroll
        REJECTION_REASON_REPORT
        RETIRE_EMPLOYEE_AC_LIST
        NewAccountOpeningHD
        Customer_Document
        SeniorCitizen_Reg
        ForwardBooking_Reg
        OffLine_Limit_Entry
        Clearing_Banks
        Clearing_Branches
        HO_Clearing_Banks
        HoExtract
        ''' <summary>
        ''' This is the one pinned report number; members appended below it would continue from
        ''' 10025.
        ''' </summary>
        RptALMFdPeriodAmt = 10024
    End Enum

    ''' <summary>
    ''' DetailedReport 1, Summary 2, TripleColumn 3, all pinned; no member is 0.
    ''' </summary>
    Public Enum ReportOption
        DetailedReport = 1
        Summary = 2
        TripleColumn = 3
    End Enum

    Public Enum ReportScreen
        Inoperative_Account
        InwardChaqReturn
        TransactionDeletion
    End Enum

    ''' <summary>
    ''' HTML 0, EXcel 1, NormalBS 2, Horizontal 3, Landscape 4, rptSummary 5.
    ''' </summary>
    Public Enum ReportTypeEnum
        HTML
        EXcel
        NormalBS
        Horizontal
        Landscape
        rptSummary
    End Enum

    Public Enum ReversalTypeEnum
        Reversal
    End Enum

    Public Enum RpEnum
        AnnualIncomeRegister
        costcenterledger
        costcenterledger1
    End Enum

    ''' <summary>
    ''' 175 file types numbered 0 (Maincrp) to 174 (RPF) by position, for example PDF 12, Excel 17
    ''' and [Default] 62.
    ''' </summary>
    Public Enum RptFileTypeEnum
        Maincrp
        frptFileTypeNormalReportOnPaper
        frptFileTypeExcel
        CrystalReport
        Crystal
        Rpt
        Datareport
        Active
        CrystalReports
        CRY
        rptTypeCrystal
        rptNew
        PDF
        actReportfile
        CrystalReport_204
        Crpt
        RTF
        Excel
        iCBS
        CrystalFile
        RptInline
        crptFileCrystalReport
        cmTrialNotProcessed
        rptFileQuery
        rptFileMultiLang
        CR9
        FTCrystal
        MainReport
        Portrait
        Report
        CrystalReport2003
        PrimaryFile
        RptLayout
        RepUserId
        File
        Embedded
        OneView
        PaperView
        Normal
        PasbookSAll
        Register
        CR
        Crystal_Report_Active
        Landscape
        CRP_REPORT
        CrystalRptFile
        FileTypeCrystal
        FileTypeHtml
        GrdRptFile
        CBO
        REPORT_PREVIEWS
        REPORT_PRINTS
        STIMULSOFT
        crptFile
        Standard
        HeadOffice
        DataModule
        FileCrystal
        crptPdf
        ReportFile
        BaseReport
        BIN
        ''' <summary>
        ''' Default is a keyword, hence the brackets; its value is 62.
        ''' </summary>
        [Default]
        rptFileA4PortraitFont10
        crReportFileRPT
        CSDisk
        RPT_File_rpt
        CrystalReportFile
        clsreport
        ReportObject
        Reports
        Reports2
        CryRpt
        CRSubReport
        crptToWindow
        rptDReport
        Transaction
        Deposit
        General
        ReportDocument
        BinaryFormat
        CrystalReportFiles
        rptTypeText
        rptTypeClassic
        Regular
        Branches
        RPTData
        Pdf_File
        STAND
        rptApplReport
        Crp
        rptFileCrdet
        Detail
        Summary
        LoanRegisterReports
        rptDesignedFile
        Clearing
        RPTNT
        MapPath
        Financial
        PageWise
        cdxiRtfEditableFormat
        cdxiRtfFormat
        Preformatted
        Keys
        DotMatrix
        GrouByHeads
        None
        CrystalLandscape
        RPTRDLC
        RPTBankSpecific
        RPT_SELECTION
        RPT_DIALOGUEBOX
        MDB
        Loan
        CrystalDB
        edmsrpt
        RTPFileType
        File_PDF
        FILE_RPT
        Std
        CBS
        Template
        CrysReport
        crptFileCRF
        RPT_REP
        WITHPATH
        RPT_FILE_CRYSTAL
        CRPrintingFile
        rptFileCrystalReport
        rptFile_Active
        RPTPreview
        RPTPrint
        rptStdFormA4V
        ExcelFile
        Basic
        Grid
        CrystalReport_rpt
        rptFileCrystalLayout
        RPT_FILE
        Memory
        frptr
        STANDARDREPORT
        CR_RPT
        TextFile
        RPTXml
        ExportReport
        Scroll
        Daily
        Monthly
        crppPath
        RPT_RDLC
        Detail_Report
        XLS
        ReportCrystal
        ctRPT
        RPTTYPE_PDF
        RPT_Crystal
        RPT_RPT
        RPT2
        RPT_REPORTDOCUMENT
        rptHOA
        crptRPT
        Crystal2011
        Dat1
        CustomizedServerReports
        Frpt
        csr
        rptFileCPT
        Rpt_PDF
        eRptFileOption_Text
        CrystalWebReport
        rftCrystal
        ENGLISHREPORT
        RPF
    End Enum

    Public Enum RTGSMessageType
        RTGS
        NEFT
    End Enum

    Public Enum RuleNo
        UpdatePrinciple_56
        CheckDRBalAtAcOpen
        EnableGenProcChgVchAtAcOpen
        LoanValueDateCharges
    End Enum

    ''' <summary>
    ''' DayBegin 0, Daily 1, Yearly 2, Never 3.
    ''' </summary>
    Public Enum RunningNumberIntialiseWhen
        DayBegin
        Daily
        Yearly
        Never
    End Enum

    ''' <summary>
    ''' Forty-five counters numbered 0 to 44: ChangeHistoryBatchID 0, BatchID 1, VoucherNo 23,
    ''' CustomerNo 24, UserCode 44.
    ''' </summary>
    Public Enum RunningNumbersEnum
        ChangeHistoryBatchID
        BatchID
        BatchNumber
        ClgScrollId
        TDBatchNumber
        InterBranchTransferBatchNo
        CashOut
        CashIn
        SwitchOut
        SwitchIn
        Transfer
        ForwardBookingID
        TokenNumber
        ScrollID
        UTRNO_24
        MoneyExchangeNumber
        TransportMaster
        RunningNumbers_CashPayIn_ScrollNumber
        RunningNumbers_CashReceipt_ScrollNumber
        RunningNumbers_DebitClearing_ScrollNumber
        RunningNumbers_CreditClearing_ScrollNumber
        RunningNumbers_Transfer_ScrollNumber
        LoginHistoryNo
        VoucherNo
        CustomerNo
        TrfBatchNo
        CRClgScroll
        DRClgScroll
        CRCashScroll
        DRCashScroll
        TDRateCode
        PassingLevelNo
        NomineeNo
        pBuyerCode
        GuaranteeNo
        DelChnlAccessLog
        TdRunnigReceiptNo
        AtmAsciiFileNo
        LCTrxMLFileNo
        PersonaliseChequeBookAscii
        LimitCorrection
        NEFTUTRNO
        VirtualChequeNo
        RecPayNo
        UserCode
    End Enum

    ''' <summary>
    ''' GlAdvancePL is pinned to 1, giving AbstractAnnuity 2 and PurwaAnnuity 3. SpecialDeposit 12
    ''' and FixedDeposit 6 are pinned, LoanAgainstDeposit follows as 7, and the last four are
    ''' pinned. SbPassbook thus equals AbstractAnnuity and CaPassbook equals PurwaAnnuity.
    ''' </summary>
    Public Enum SchemeBaseTypeEnum
        GlAdvancePL = 1
        AbstractAnnuity
        PurwaAnnuity
        SpecialDeposit = 12
        ''' <summary>
        ''' Pinned to 6, the same number as BaseTypeEnum.FixedDeposit.
        ''' </summary>
        FixedDeposit = 6
        LoanAgainstDeposit
        SbPassbook = 2
        CaPassbook = 3
        CcOverdraft = 4
        Overdraft = 11
    End Enum

    Public Enum ScreenStatusEnum
        VisibleOnScreen
        Modify
        Deleted
        Rejected
    End Enum

    ''' <summary>
    ''' FETCH_BY_COMMONCODE 0 through MULTIPLE_CATEGORY 6; NONE is 5, not the default.
    ''' </summary>
    Public Enum SearchBasisEnum
        FETCH_BY_COMMONCODE
        FETCH_BY_FULLKEY
        FETCH_BY_BASICKEY
        CodeNumber
        CustomerNoNumber
        NONE
        MULTIPLE_CATEGORY
    End Enum

    Public Enum SecurityTypeEnum
        Secured
    End Enum

    Public Enum SITypeEnum
        sitFixed
        Fixed
    End Enum

    Public Enum spOrder
        Code
        AlphaCode
    End Enum

    Public Enum SSStatusEnum
        Created
    End Enum

    ''' <summary>
    ''' DefaultPassingEnum 0 through PartPassPermitted 4, by position.
    ''' </summary>
    Public Enum StandardCodesEnum
        DefaultPassingEnum
        Loan_Passing_With_Balance_Short
        NoDebitBalanceAllowedinAc
        PassingWithPendingClgRestrictionEnum
        PartPassPermitted
    End Enum

    ''' <summary>
    ''' ProfitLoss 1 and BalanceSheet 2. enumSTRepType numbers them the other way round,
    ''' BalanceSheet 0 and ProfitAndLoss 1.
    ''' </summary>
    Public Enum Statement
        ProfitLoss = 1
        BalanceSheet = 2
    End Enum

    Public Enum Status
        Initiated
        Adjusted
        DeleteUpdate
        Unadjusted
    End Enum

    ''' <summary>
    ''' Closed is pinned to 10, then Initialised 11, Rejected 12, Authorised 13; 0 to 9 have no
    ''' name.
    ''' </summary>
    Public Enum StatusEnum
        Closed = 10
        Initialised
        Rejected
        Authorised
    End Enum

    Public Enum StatusTypeEnum
        Normal = 0
        EffectedTransaction
        ReversedTransaction
    End Enum

    Public Enum StopPayStatusEnum
        Live
        Executed
    End Enum

    Public Enum StopReversalEnum
        StopPayment
        Reversal
    End Enum

    ''' <summary>
    ''' Thirteen procedure types numbered 0 (VerifyLiquidisation) to 12 (TrialBalance).
    ''' </summary>
    Public Enum StoredProcedureType
        VerifyLiquidisation
        TransferScroll
        GetTransferBatches_SP
        SP_NPA_REPORTS
        MonthlyReportSP
        GetScrollBrDtls
        Report_BankWiseClgScroll
        GetCreditClearing
        GetSlipClgBooking
        vstl_REPCashBook
        VSTL_REPManagementDayEnd
        VSTL_REPProfitLoss
        TrialBalance
    End Enum

    ''' <summary>
    ''' GoldLoan is pinned at 1, so Guarantee is 2 and TempODLoanAcNo 6; no member is 0.
    ''' </summary>
    Public Enum SubAcTypeIND
        GoldLoan = 1
        Guarantee
        ACTOD
        ACTL
        TempOverdraftAdv
        TempODLoanAcNo
    End Enum

    Public Enum SuccessFailureEnum
        Success
    End Enum

    Public Enum SuretyMasterStatusEnum
        mtdeleted
    End Enum

    Public Enum SystemGeneratedEnum
        NotGenerated = 0
        SystemGenerated = 1
    End Enum

    Public Enum TableNumberEnum
        ChangeHistory
        tblRateMaster
    End Enum

    Public Enum TableTypeEnum
        All
    End Enum

    ''' <summary>
    ''' Sixteen natures numbered 0 to 15: OnDeposit 0, FixedDeposit 3, Deposit 10, Regular 15.
    ''' </summary>
    Public Enum TDNatureEnum
        OnDeposit
        Daily
        RecurringDeposit
        FixedDeposit
        PrematureWithdrawal
        FDR
        Dailing
        TD
        BeforeCompMture_Amt
        OnMaturity
        Deposit
        FDWithNonReinvestment
        Cumulative
        clsOnFlow
        Flexi
        Regular
    End Enum

    ''' <summary>
    ''' Twelve operations numbered 0 (AccrueInterestAmount) to 11 (TDSApplyFromIntApply).
    ''' </summary>
    Public Enum TDSOperationsEnum
        AccrueInterestAmount
        Fresh
        Entry
        Accounting
        TDSReversed
        TDSAdd
        TDSModify
        TDSDelete
        TDSView
        TDSPayToGov
        AddTDSForPassbookHolder
        TDSApplyFromIntApply
    End Enum

    ' TDSMaster.Accounting: 1 = interest transferred to the interest account (the value the other TDS callers set).
    Public Enum TDSAccountingEnum
        enmTrfToIntAcc = 1
    End Enum

    ' TDSMaster.ReversalInd: 1 = debit reversal (the value the other TDS callers set).
    Public Enum TDSReversalIndEnum
        enmDebitReversal = 1
    End Enum

    Public Enum TernaryEnum
        Yes
    End Enum

    Public Enum TokenStatusEnum
        eToken
        NotClosed
    End Enum

    Public Enum TransactionAccountEnum
        Revenue
        Expenses
    End Enum

    Public Enum TransactionAllowTypeEnum
        gCashAllowed
        gTransferAllowed
    End Enum

    ''' <summary>
    ''' Authorised 1 and NA 99 are pinned. AllAuthorised has no value of its own and follows NA as
    ''' 100; UnAuthorised is pinned to 0. Moving AllAuthorised directly after Authorised would make
    ''' it 2.
    ''' </summary>
    Public Enum TransactionAuthoriseEnum
        Authorised = 1
        NA = 99
        AllAuthorised
        UnAuthorised = 0
    End Enum

    ''' <summary>
    ''' Ten codes numbered 0 (ChargesCreditTOD) to 9 (LoanODCharge).
    ''' </summary>
    Public Enum TransactionCodeEnum
        ChargesCreditTOD
        ChargesMinBal
        Credit
        LedgerChargesRecoverNoClBal
        FDOpening
        Cash
        Transfer
        olddeposit
        PenPayable
        LoanODCharge
    End Enum

    Public Enum TransactionCodesEnum
        CollectionTypeTrn
    End Enum

    ''' <summary>
    ''' GLOpening 3, OtherChargesPayable 15, ChargesPayable 31 and PLTransfer 32 are pinned. The
    ''' rest count on from 32, InterestReceivable 33 to InterestPayable_Interest_Adjustment 38.
    ''' InterestTransEnum names InterestReceivable 26.
    ''' </summary>
    Public Enum TransactionEnum
        GLOpening = 3
        OtherChargesPayable = 15
        ChargesPayable = 31
        PLTransfer = 32
        InterestReceivable
        InterestPayable
        InterestPayCreditedForMember
        InterestCreditedForMember
        TDSPayableCreditedEnum
        InterestPayable_Interest_Adjustment
    End Enum

    Public Enum TransactionModeEnum
        tmTransfer
        TClg
        TDep
    End Enum

    ''' <summary>
    ''' Values run up to Lien_Credit at 148, but several members are pinned back to low numbers. 1
    ''' is CashCredit and CashDeposit; 3 is Credit, CreditTransferReveral, DepositByTransfer and
    ''' Supplementary; 4 has five names starting with Debit; 6 is TransferDebit, Contra and
    ''' WithdrawalByTransfer. 0, 17, 23, 38, 44, 53, 67, 77, 97 and 98 have no name.
    ''' </summary>
    Public Enum TransactionNatureEnum
        ''' <summary>
        ''' The first six pinned codes follow the crdr numbering in the comments at TransactionDrCr
        ''' and eTrnType below: 1 and 4 cash, 2 and 5 clearing, 3 and 6 transfer.
        ''' </summary>
        CashCredit = 1
        ClearingCredit = 2
        Credit = 3
        Debit = 4
        ClearingDebit = 5
        TransferDebit = 6
        ReceivableCredited
        ReceivableDebited
        CreditEffect
        IntCr
        AccInt
        PendingCharges
        Crdr
        Dbcr
        Receipt
        Payment
        ''' <summary>
        ''' Pinned to 1, another name for CashCredit. ClearingVoucherEntry is then pinned to 18, so
        ''' 17 has no name.
        ''' </summary>
        CashDeposit = 1
        ClearingVoucherEntry = 18
        TransferCredit
        PartTrn
        OutWardSecond
        InWardFirst
        ''' <summary>
        ''' Pinned to 4 like Debit; TrCr then resets the count to 24, which leaves 23 unnamed.
        ''' </summary>
        CashDebit = 4
        TrCr = 24
        TrDr
        TransCredit
        OtherDebit
        PVPCredit
        InclinationDebit
        Cash
        GLTransaction
        PLCr
        Local_Cheque_Issue
        Cheque_Returned
        tnMisc
        DebitWithdraw
        CreditDeposit
        ''' <summary>
        ''' AgentCredit, and Withdrawal and CashAvailable below, are each pinned to 4, the value of
        ''' Debit. Each is followed by a member pinned one past the skipped number (39, 45, 54), so
        ''' 38, 44 and 53 go unnamed.
        ''' </summary>
        AgentCredit = 4
        ThirdPartyCredit = 39
        TrnNatureTransferCredit
        Both
        TransferContra
        BankCharges
        Withdrawal = 4
        ChequeWithdrawal = 45
        ChequeDeposit
        Deposit
        Cheque
        Transfer
        DebitCheque
        bnException
        DebitRenewal
        CashAvailable = 4
        MiscCredits = 54
        InterestCredited
        InternalDebits
        SuspenseCredits
        DrLocalAcs
        CrLocalAcs
        enClCredit
        enClDebit
        CashSettlement
        TransferSettlement
        eFlg_BR
        eACTypeBankCode
        CashWithdrawal
        ''' <summary>
        ''' Contra is pinned to 6, equal to TransferDebit; Clearing resets the count to 68, which
        ''' leaves 67 unnamed.
        ''' </summary>
        Contra = 6
        Clearing = 68
        LimitPayment
        ContraCredit
        ContraDebit
        DebitContraPayment
        DebitContraReceipt
        DebitPayment
        CreditReceipt
        CreditContraReceipt
        ''' <summary>
        ''' Pinned to 3, equal to Credit; CreditPayment resets the count to 78, which leaves 77
        ''' unnamed.
        ''' </summary>
        CreditTransferReveral = 3
        CreditPayment = 78
        DebitTransferReversal
        CreditTransferTo
        DebitTransferTo
        Advances
        Provision
        PenalBaseInterestForBackDatedInt
        CreditBalanceChargeRecoverNoClBal
        Interest_Payable
        Penal
        enmNCrDr
        enmNDr
        JournalDebit
        enLiabilityCredit
        enAssetDebit
        tNatureClearingOW
        tNatureClearingIW
        NonFundBased_OTC_DebitMarketAmt
        NonFundBased_OTC_CreditDueTo
        ''' <summary>
        ''' WithdrawalByTransfer 6 and DepositByTransfer 3 repeat TransferDebit and Credit.
        ''' tnfCredit then jumps to 99, so 97 and 98 have no name.
        ''' </summary>
        WithdrawalByTransfer = 6
        DepositByTransfer = 3
        ''' <summary>
        ''' From here each member counts on from 99: tnfDebit 100, DebitByBCPO 101, GLCredit 121,
        ''' LoanRecovery 122, NotDefined 146, Lien_Credit 148.
        ''' </summary>
        tnfCredit = 99
        tnfDebit
        DebitByBCPO
        CreditByBCP
        CreditByLocalClearing
        Radjust
        Padjust
        CrByTransfer
        OtherBankBusinessCredit
        OtherBankBusinessDebit
        AccountReceivableDebit
        Internal
        AccountReceivableCredit
        External
        Local
        CashB
        LocalC
        NA
        CORRECTIONCR
        TRNOUTCREDIT
        enuClgProcessingDr
        enuClgProcessingCr
        GLCredit
        LoanRecovery
        GLDebit
        OpeningBalanceCredit
        OpeningBalanceDebit
        UnclearedBalanceCredit
        System
        DebitByCheque
        enmReverseCash
        enmReverseTransfer
        enmReverseClearing
        CashOut
        ClearingOut
        ClearingIn
        LocalClearingOut
        DrAdj
        CrDr_Ct
        CrDr_Dt
        Virtual
        dtChargesDebit
        dtChargesCredit
        Reversal_Credit
        Reversal_Debit
        Refund_Credit
        Refund_Debit
        NotDefined
        Lien_Debit
        Lien_Credit
        ''' <summary>
        ''' Supplementary is pinned to 3, so it equals Credit, CreditTransferReveral and
        ''' DepositByTransfer rather than continuing at 149.
        ''' </summary>
        Supplementary = 3
    End Enum

    ''' <summary>
    ''' Pass 1 and Reject 2. PassRejectEnum uses 0 and 1 for the same pair.
    ''' </summary>
    Public Enum TransactionPassRejectEnum
        Pass = 1
        Reject = 2
    End Enum

    ''' <summary>
    ''' Active 0, Deleted 1, Reversed 2, Pass 3, Rejected 4, Cleared 5.
    ''' </summary>
    Public Enum TransactionStatusEnum
        Active
        Deleted
        Reversed
        Pass
        Rejected
        Cleared
    End Enum

    Public Enum TransactionType
        ContraCredit
        ContraDebit
        Returned_At_Clearing
        All
        AllDebit
        Loan
    End Enum

    ''' <summary>
    ''' The first member takes 0. Transfer 3, Utility_Charges 15, Contra 21, LoanEITransfer 23 and
    ''' ttNarration 26 are pinned. Implicit runs follow ttNarration, RECEIPT_THROUGH_CASH_INSTRUMENT
    ''' 30 (to FdExtension 47), Int_On_Deposit_Payable 49 (to GeneralTransaction 63), Other 65 (to
    ''' vDeposit 96) and LoanInsuranceChg 98 (to LockerTrn 122). 29, 48, 64 and 97 have no name.
    ''' </summary>
    Public Enum TransactionTypeEnum
        HO
        Transfer = 3
        Utility_Charges = 15
        Contra = 21
        LoanEITransfer = 23
        ttNarration = 26
        LoanCharges
        GL
        ''' <summary>
        ''' CASH is pinned to 1 between implicit members; the run resumes at
        ''' RECEIPT_THROUGH_CASH_INSTRUMENT 30, so 29 has no name. CASH 1, CLEARING 2 and Transfer 3
        ''' match the codes of CollTrnType and BookingTrnTypeEnum.
        ''' </summary>
        CASH = 1
        RECEIPT_THROUGH_CASH_INSTRUMENT = 30
        CASH_CLOSING
        Loan_Amout_withdrawal_Reversal
        PayAgainstLoan
        Receivable
        WithConv
        TD_Interest
        ReverseWithConv
        Payable
        Loan
        TTType
        Debit
        Credit
        Funds_Realized
        VarCharges
        acTypeDr
        Credittransfer
        FdExtension
        ''' <summary>
        ''' CLEARING is pinned to 2 after FdExtension 47, and Int_On_Deposit_Payable resets the
        ''' count to 49, which leaves 48 unnamed.
        ''' </summary>
        CLEARING = 2
        Int_On_Deposit_Payable = 49
        ChargesGenerated
        InsuranceChargesGenerated
        Int_On_Deposit_Effect
        ChargesEffect
        Cash_Coupon
        IR_Returned_Charges
        LoanIssueDue
        LoanIssueWithMarginDue
        tFreeze
        SystemGenerated
        CardIssueCharges
        ARSInwardCHQReturn
        Cr_Return
        GeneralTransaction
        ''' <summary>
        ''' InterBranch = 15 shares Utility_Charges' value; Other is pinned to 65, so 64 is skipped.
        ''' </summary>
        InterBranch = 15
        Other = 65
        ttInterestPayment
        CBINT
        JVTFR
        Provision
        Cash_Deposit
        OtherRecovery
        Interest
        TDS
        IntRec7Dep
        ttfLockerReceipt
        TransferDebit
        GovtChallan
        VAT
        FundsTransfered
        Charges
        FreeFurnSupervision
        FDIXO
        BranchTrans
        Commission
        BookTransfer
        IntAppl
        DividendPaid
        AutoJV
        ClearingTransfer
        PayInstruments
        CashReceipt
        TransferOutClearing
        Sundries
        InterBankCredit
        CardCTS
        vDeposit
        ''' <summary>
        ''' Pinned to 98 after vDeposit 96, leaving 97 unnamed; NewLoanLedgerfees 99 to LockerTrn
        ''' 122 count on.
        ''' </summary>
        LoanInsuranceChg = 98
        NewLoanLedgerfees
        AmortiseInterestWithChargeCutting
        OCCDiffInterest
        GL_AC_NO_CASH_TRN
        Debit_PayableAccount
        Trsf_From_Party_Ac
        Receipt_By_Cash
        Intrabranch
        Delayed
        LoanCreationByTransferTrn
        IWCL_CLgRtn
        INTEREST_SKIPING_AMOUNT
        INTEREST_PAID_AMOUNT
        BankLeadger
        CBSTransfer
        PurchaseOfDemandDraft
        TransferWithdraw
        OutwardClearing
        TransactionLoanScheduleChequeDeposit
        LoanRecoveryThroughTransfer
        TransferCr
        Int7Effect
        Withdrawal
        LockerTrn
    End Enum

    ''' <summary>
    ''' Thirteen batch kinds numbered 0 (All) to 12 (Chek_BG_FDR_INV).
    ''' </summary>
    Public Enum TransferBatchEnum
        All
        UnifiedTransfer
        TransferExpenditureReg
        TransferSection
        KattaChada
        KattaUdhar
        BajarChada
        BajarUdhar
        MojudaChada
        MojudaUdhar
        PayOrderNo
        SendiNikasi
        Chek_BG_FDR_INV
    End Enum

    ''' <summary>
    ''' Credit 0, Debit 1, All 2, Tallied 3.
    ''' </summary>
    Public Enum TransferBatchListEnum
        Credit
        Debit
        All
        Tallied
    End Enum

    Public Enum TransferScroll
        FDPayment
        Transfer
        Deposit
        Income
        Auto
    End Enum

    Public Enum TransFieldTypeEnum
        TrnTypeSICharges
        TrnTypeCharges
    End Enum

    Public Enum TransFunds
        CashierTransactions
    End Enum

    ''' <summary>
    ''' Ten limits numbered 0 (mCash) to 9 (OverDrawn).
    ''' </summary>
    Public Enum TransLevelLimitList
        mCash
        cCash
        CreditCash
        CreditClearing
        CreditTransfer
        DebitCash
        DebitClearing
        DebitTransfer
        AgainstClearing
        OverDrawn
    End Enum

    ''' <summary>
    ''' Printed 0 and NotPrinted 1, the reverse of PrintInstrumentEnum and ChqBookPrintStatus
    ''' (NotPrinted 0, Printed 1). A print flag has to be compared with the enum that wrote it.
    ''' </summary>
    Public Enum TransPrintAdviceEnum
        Printed
        NotPrinted
    End Enum

    ''' <summary>
    ''' ExceptionalTransfer 0 to CR_TRN 11 are numbered by position. Authorisation is pinned to 5
    ''' and SystemProcess to 13, leaving 12 unnamed. The run from SystemProcess reaches
    ''' Cash_DR_Payment_1 at 137; PassingOrRejecting resets the count to 139 and runs to Cheque at
    ''' 206, so 138 has no name.
    ''' </summary>
    Public Enum TransProcessEnum
        ExceptionalTransfer
        CASA
        TransferTransactionOpr
        InterestPostProcess
        ManualCash
        SystemGenEOD
        SavingTraslation
        EntryfromFront
        AccountClosing
        PouchedTransaction
        DuplicateCardIssueCharges
        CR_TRN
        ''' <summary>
        ''' Authorisation = 5 equals SystemGenEOD, so a test for Authorisation also matches
        ''' SystemGenEOD.
        ''' </summary>
        Authorisation = 5
        SystemProcess = 13
        UserProcess
        BCCTT_Transfer
        CashierMovement
        TransferCredit
        OtherScreen
        Cashier
        DEFERENCE
        BATCHSETTLEMENT
        CASHIER_DENO
        Operational
        tpVchTxn
        NotSet
        Supervisor
        SchedulerProcess
        AutoTransfer
        Correction
        Modification
        BooingCounter
        BookingCounterWrkFlow
        ClearingPostCredit
        ClgMultipleCreditInsert
        ClgNonCBS
        BatchProcessing
        CashBased
        prProcessOnly
        TPE_MANUAL
        Deletion
        Add
        ProcTransCash
        ProcTransPayment
        ProcTransVoucher
        DataEntry
        Verification
        UndoDelete
        AccountEntry
        VoucherEntry
        TransactionSequence
        vouchercancel
        Rejected
        ImmediateAuthorise
        Process
        Normal
        Cleared
        Verified
        CPCSPosted
        TP_MainTransaction
        tpProvision
        UnusualTransaction
        SystemGeneratedTransaction
        CBSGenerated
        Allotment
        Reallotment
        TrnAuthentication
        DEALING
        Cheque_Clearing
        Passing
        AcceptDeleteRequest
        Slave
        FrontDays
        AcceptNewTransaction
        PrintSettlements
        eInsertTransaction
        eUpdateTransaction
        BackDatedEntry
        BackDatedDeleted
        ClearingBatchDeletion
        CPCSPayment
        BackDated
        CorrectionEntry
        Remittance
        CBSPostings
        Loading
        AdhocTrn
        JournalForeign
        FromEOD
        FromBatch
        Entry
        Confirm
        None
        TrnWaitingAuth_FromBS
        AfterDayEndProcess
        TrnWaitingAuth_FromFS
        OtherBranchTransAuth
        Present_Trn
        OnDayTransaction
        OnDayPassing
        OnDayReversal
        AutomaticTransaction
        tpAutoCharges
        FinancialTransaction
        ExecutionThroughTrialBal
        InterestProcessing
        ProcessEOFY
        InterestProjection
        FDInterest
        OnlineProcess
        ForFDInterestProvision
        WaitingForCashAuthorisation
        WaitingForBackOfficeAuthorisation
        AutoJV
        DayBegin
        Posting
        InterBranch
        ReverseCreditAfterMaturity
        GuaranteeIssueApprop
        tpBatchWise
        NoValidationRequired
        TDForFIFO
        CBSClearing
        TDIntApplication
        TODLateInt
        iCBS
        BankProcess
        DeptNonDeptOtherSimpleChgs
        enmNonBatchTransaction
        Individual_Transaction
        Regular
        EntriesFromOtherDept
        BankTransfer
        INWARDS
        DayEndProcess
        NPAProvision
        enuNpaCalculation
        Cash_DR_Payment_1
        ''' <summary>
        ''' The trailing digit of Cash_DR_Payment_1 is not its value, which is 137. Transfer_Dr_5 is
        ''' pinned to 5 and shares it with SystemGenEOD and Authorisation.
        ''' </summary>
        Transfer_Dr_5 = 5
        ''' <summary>
        ''' Resets the count to 139; the members below count on to Cheque at 206 (Reversal 164,
        ''' Teller 194).
        ''' </summary>
        PassingOrRejecting = 139
        internalTransfer
        tpfForRepayment
        SI
        ProcessByAutoRun
        OtherTransactions
        Silent
        OptionCR
        RBI
        TransferVoucher
        IBC
        ClearingTransaction
        GeneralTransaction
        TransInserted
        TransGenVchNo
        TransChanged
        BackDatedAuthorisation
        RevokeAuthorisation
        FrontDesk
        RefNonAuthorisation
        TransThroughJournals
        TransInComplete
        TransUpdation
        GeneralTransReverse
        DayClosing
        Reversal
        ConfirmationAfterFinalPosting
        ConfirmationWithFinalPosting
        ConfirmationAfterFinalApproval
        Inward_OverDifferences
        GenTransferEntries
        PrimaryTransactions
        ControlledTransactions
        CBS_CashBookTrans
        LockerRent
        LockerSystemEntry
        CrossCurrency
        Transaction_Cancel
        ThroughVouchar
        EntryTransPassing
        SelfTransPassing
        AuthorisationTransPassing
        CoinTran
        Authorised_Transaction
        TransactionUnderEntry
        TransTypeBalancing
        byParameter
        prcInstruction
        RealTransaction
        Vouchers
        Simulator
        AutoBooking
        NotSatisfactory
        Inquiry
        Undo
        Teller
        Inter_Branch_Transfer
        MSS
        TransactionsCreatedByBatchProcess
        MakeClear
        InitTrans
        ReverseVch
        BackOffice
        ChargeCalculation
        Holiday
        tsCashAuthorisation
        tsRestore
        Cheque
    End Enum

    Public Enum TranStatusEnum
        PayOrder
        Cleared
        Pending
    End Enum

    Public Enum TransTypeEnum
        UnderTakings
        CashDepositToOtherCurrency
        effect
        Cleared
    End Enum

    ''' <summary>
    ''' Thirty-four options numbered 0 to 33: Null 11, Renewal 16, Conversion 18, Reissue 33. Null
    ''' is an ordinary member worth 11, not a missing value.
    ''' </summary>
    Public Enum TrnFDOptionEnum
        Maturity_Option_Transfer_Premature
        ChkTransaction
        AccountRenewed
        OpenWithoutReceiptPrint
        Oldest
        Renewed
        FDIntCalc
        FDPayment
        TDSTrn
        FDProvision
        AllOption
        Null
        TrnFD_Lien
        NoOption
        Distribution
        AcNoChange
        Renewal
        RDReversal
        Conversion
        DpstDtChange
        Extension
        FDSimulatedReversal
        RenewRenewalRqst
        DpstIRChangeRqst
        RenewalName
        Broken
        CumulativeNonCumulative
        RepayDepConverstion
        TempOverdraft
        New_Deposit
        matured
        All
        FDR
        Reissue
    End Enum

    Public Enum TrnFDPayRecModeEnum
        Cheque
    End Enum

    Public Enum TrnTypeCashEnum
        CashCredit
    End Enum

    Public Enum TrueFalseEnum
        Yes = 1
    End Enum

    Public Enum TypeCodeEnum
        HOBR_AC
    End Enum

    ''' <summary>
    ''' InsuranceAc 0, Current 1, Loan 2, Saving 3, TermDeposit 4.
    ''' </summary>
    Public Enum TypeOfProductEnum
        InsuranceAc
        Current
        Loan
        Saving
        TermDeposit
    End Enum

    Public Enum UserAuthoEnum
        Authorised = 1
    End Enum

    Public Enum UserIndicator
        Discarded = 9
    End Enum

    Public Enum VaultMasterStatusEnum
        VaultMasterStatus_Create
        VaultMasterStatus_Modify
    End Enum

    Public Enum VaultTrnOptionID
        Credit
        Debit
    End Enum

    ''' <summary>
    ''' CollectCharges 0 through NpaIntCollection 6, by position.
    ''' </summary>
    Public Enum VouchersEnum
        CollectCharges
        CollectInsurance
        Int7PenalIntColl
        Int7IntColl
        PenalIntCollection
        Int30IntColl
        NpaIntCollection
    End Enum

    Public Enum VoucherSequence
        First
    End Enum

    ''' <summary>
    ''' Twelve sources numbered 0 (Customer) to 11 (TransferAccountingEntry).
    ''' </summary>
    Public Enum VoucherTakenFromEnum
        Customer
        Vchr_Supp
        TTS
        ATM
        CardTrn
        CI
        AuthKey
        Bill
        CashIn
        Clearing
        Transfer
        TransferAccountingEntry
    End Enum

    Public Enum VoucherTakingModule
        LoanAccount
    End Enum

    ''' <summary>
    ''' Thirteen types numbered 0 to 12; Credit is 4 and Debit 5.
    ''' </summary>
    Public Enum VoucherTypeEnum
        DebitInterestApplied
        VOSHGDepositInt
        MailTrf
        TelTrf
        Credit
        Debit
        CVT
        Computerised
        Manual
        Corporate
        GVoucher
        RecordedInt
        InterestAccrued
    End Enum

    ''' <summary>
    ''' Pinned values split the list into runs. NotSet 0, DebitVoucher 1, CleaingTransferVoucherType
    ''' 25, InterestGeneration 32 and AutoTransferVoucher 38 are pinned. Then come
    ''' LooseChequeWithdrawal 1029 to CreditVoucher 1048, DemandDraft 2, BCCTT 1050 to 1103,
    ''' VchrDailyDeposit 91, DailyCommCredit 1105 to 1322, 1509,
    ''' Certificate_Of_Deposit_Premature_Withdrawal_with_tds 1324 to 1706, Maturity_A 1509 and
    ''' IntUpdationBatchSelCusVchr_A 1707 to 1725.
    ''' </summary>
    Public Enum VoucherTypesEnum
        NotSet = 0
        DebitVoucher = 1
        CleaingTransferVoucherType = 25
        InterestGeneration = 32
        AutoTransferVoucher = 38
        LooseChequeWithdrawal = 1029
        Loan
        ZeroBatchID
        CashVoucher
        ReceivedCheque
        ReceivedDraft
        Voucher
        IntRecFromSBMstVch
        VchLoanRebateAdjust
        VchTransferDeduction
        Loan_Interest_INC
        GeneralCredit
        LoanRepayment
        Loan_Interest_Party
        Penal_Interest
        PaymentVoucher
        BDAC
        BISP
        CardCharges
        CreditVoucher
        ''' <summary>
        ''' DemandDraft is pinned to 2 between two runs; BCCTT resets the count to 1050, which
        ''' leaves 1049 without a name.
        ''' </summary>
        DemandDraft = 2
        BCCTT = 1050
        OTHERSVOUCHER
        BIDDEPOSIT
        Pointer
        HCVault
        Cashier
        FRANKING_CHARGES
        MONEY_TRANSFER
        RECEIPTS_AND_PAYMENTS_VOUCHER
        TOKEN
        MATURED_DEPOSIT_COLLECTION
        COLLECTION_AGENT_COMMISSION
        PO
        NEFT
        RTGS
        CASH_INTEREST_CALC_CHARGES_VOUCHER
        CashReceiptVoucher
        InwardReturnClearingVoucher
        OutwardClearingVoucher
        BillPayable
        CustomerCreditVoucher
        BankCreditVoucher
        InwardReturnClearingVoucherKsCoop
        NonCBSCustomerAdvises_Cr
        VoucherForCancelledCheques
        SeniorCitizenWomenScheme_Cr
        SeniorCitizenWomenScheme_Dr
        RecoveryPayment
        Electricity
        SelfCheque
        CashWithdrawal
        InterBranchWithGLAccountEntry
        CashNoteClearing
        MetalsClearing
        CashNotePayment
        MetalsPayment
        TransferDebit
        LoanAdjustment
        PaymentOrder
        BCSN
        RecurringDeposit
        LoanDebit
        ClearingPosting
        Clg_Transfer
        ClgDisb
        LoanClgAchq
        BCC_CR
        LoanClgReversal
        RDInstlReversal
        Cash_Credit_Voucher
        CommemoriveDespatchReceipt
        vtCommemoCustIsuueHoLost
        ServiceLogVch
        VT_COMMEMORATIVE_ISSUE_RETURN_HO
        ''' <summary>
        ''' VchrDailyDeposit = 91; DailyCommCredit then resets the count to 1105, so 1104 has no
        ''' name.
        ''' </summary>
        VchrDailyDeposit = 91
        DailyCommCredit = 1105
        VchrDailyDepCommSecAcnoCr
        ReceiptVoucher
        UncalledTransaction
        InwardClearing
        BankersCheque
        PayOrder
        GiftCheque
        UtilityPayment
        IBITCredit
        IBITDebit
        LockerRent
        SecondCredit
        LoanPenalCredit
        LoanInterestCredit
        LoanChargesCredit
        LoanPenalDebit
        LoanInterestDebit
        LoanChargesDebit
        LoanClosureDebit
        PPFDeposit
        TppTransfer
        CashPensionPayment
        ClearingPensionPayment
        TransactionKAVACHpay
        SellInsurance
        InwardClgCredit
        InwardInwardClg
        ReturnOutwardClg
        Telegraphic
        DraftTelegraphicTransfer
        Government
        UtilityCharges
        ContraVoucher
        JournalVoucher
        FundTransferDr
        Reversal
        MTT
        MailTransfer
        Fxr
        ServiceBranchTransactions
        ReIssue
        IBITIssue
        IBITResponse
        trnoutwardreturn
        trnfccb
        trnlongterm
        trnlragdr
        trnfundtransferred
        trnfundreceived
        trninternalvch
        FixedDepositConversion
        FixedDepositRecurring
        FixedDepositDuringDay
        FixedDepositRenewal
        FixedDepositClosure
        R
        Re
        I
        Im
        JintTds
        CTds
        TDTDS
        BIWRUDep
        BIWLUDep
        SystemVoucher
        CloseDeposit
        MaturityWithdrawRenew
        ADepWithCombWDV
        PartWithIntWithdraw
        BulkDepWithCombine
        JVNOCR
        CashPayment
        CashRecInstallRec
        TransferRecInstallRec
        TDSServiceTaxDeduction
        PartWithdraw
        CashPreClosureAfterMaturity
        HOTrfVoucher
        vtPensionPayment
        NDCReject
        InterestReceived
        PenaltyReceived
        ChargeReceived
        RecoveryCancelAmtPaid
        DueInstalmentPaid
        PrincipleDisbursed
        RecoveryDisbCancel
        Loanac
        ODAc
        LoanReversalDebitVoucher
        MiscChrgsVoucher
        LoanReversalVoucher
        TransferCredit
        ROI_PRINCIPAL
        BAI_PRINCIPAL
        HP_PRINCIPAL
        PRINCIPAL_DISBURSEMENT
        DISBURSEMENT_CHARGES
        Inter_Branch_Clearning
        Account_DR_Charges
        Deposit_Voucher
        LoanRecovery
        RDOpening
        RDInstallment
        InterBranch
        TDOpening
        TDInterestTransfer
        RDClosure
        TDPrematureClosure
        TDRDClosing
        LoanInterestCollection
        CollectionOverDue
        OtherCreditForLoan
        LoanSubInterestCollection
        PPFInterestPayment
        PPFLoanRepayment
        PPFLoanDisbursment
        MTTT_TransferPayment
        MTTT_TransferReceipt
        PayCommission
        GovtPay
        ThirdPartyPayment
        EmpFamilyPension
        SuperannuationPrt
        PtrGold
        PtrOther
        TellCashPayment
        eTDInterestPayable
        GovtPNCollnCash
        GovtPNCollnTransfer
        EBTTrn
        ThirdPartyProdTrn
        Checkpoint
        NRETransaction
        PensionXferPayment
        PIS
        CPCSTransaction
        cpcsCashPayment
        CashTransaction
        NostroCharges
        PigmyTrans
        AccountClosing
        AccountInterestPayment
        AccountPremature
        AccountPartWithdrawal
        AccountTransferToDemandLoan
        AccountCurrentDeposit
        AccountNoticePayment
        AccountInstallment
        AccountFDRD
        AccountTax
        AccountPartPayment
        AdjWithdrawal
        AccountLoanAdjustment
        NRI
        CPCSCheque
        CPCSTransfer
        InternalPayment
        InternalReceipt
        Charges
        BackDatedVoucherType
        DailyDepositPurpose
        DailyDepositIntRevBackDated
        MOFJV
        ClosingTypeATM
        TDClosing
        ptBulkCash
        ptExcessCash
        RDAgentComm
        RDInstallmentPayment
        CashDeposit
        CashDeposit_Multiple
        CancelVoucher
        SavingsReceipt
        CurrentPayment
        DepositReceipt
        GeneralReceipt
        GeneralPayment
        CommissionAndExchangeReceipt
        DtahKharchPayment
        UnclaimedDeposittoGhatak
        TodInterestRecovery
        ComputerCharges
        PettyCashPayment
        PettyCashReceipt
        PettyJrnl
        PpfInterestCredit
        PpfInterestDebit
        PpfClosurePayment
        PpfClosureReceipt
        CollectionDelete
        CollectedPenalOd
        InterestPenalOd
        LoanAditionsDebit
        LoanAdditionsCredit
        LoanInterestRecovery
        LoanInterestWaved
        LoanOverDueAddition
        LoanInterestTransferToOverDue
        LoanOverDueDueRepayment
        LoanInsuranceOutstadingDebit
        OverdraftDisburseMent
        OverDraftNPATransfer
        ProcessingFeeDebit
        ProcessingFeeCredit
        DEPOSITRECOVERY
        ClearingDebit
        ClearingCredit
        ExchangeTransactions
        DepositUnclaimedVoucher
        Term_Deposit_RD
        Term_Deposit_Cash_Withdrawal
        Term_Deposit_Withdrawal_With_Int_Transfer_To_Sb
        Term_Deposit_Withdrawal_with_Interest_transfer_To_SB_TDS
        Cumulative_Deposits_Premature_Withdrawal_with_tds
        Term_Deposit_Interest_Payment_With_TDS
        Term_Deposit_Interest_Payment
        ''' <summary>
        ''' Pinned to 1509, beyond every run above; the next member resets the count to 1324, which
        ''' leaves 1323 unnamed.
        ''' </summary>
        Term_Deposit_Premature_Transfer_to_SB = 1509
        ''' <summary>
        ''' The run from 1324 reaches 1509 at PrematureWithdrawal, 185 members on, so
        ''' PrematureWithdrawal, Term_Deposit_Premature_Transfer_to_SB and Maturity_A all equal
        ''' 1509. A member inserted between here and PrematureWithdrawal moves that clash onto
        ''' another name.
        ''' </summary>
        Certificate_Of_Deposit_Premature_Withdrawal_with_tds = 1324
        Term_Deposit_Cash_Deposit
        Cumulative_DPT_Interest_Accrued
        Term_Deposit_Interest_Provision
        Term_Deposit_Transfer_Deposit
        Term_Deposit_Maturity_Transfer
        Cumulative_Deposite_Interest_Payment_with_tds
        Term_Deposit_Renewal
        MIS_Deposits_Premature_Withdrawal_with_tds
        HOPayment
        CUSTODIAN_COMM
        DebitConsolidated
        TotalAmount
        InterestPayment
        DraftPayment
        MTSOPurchase
        MTSOPayment
        Ecs_Lcp
        Loan_Credit
        GoldOrnamentDr
        GoldOrnamentCr
        YearlyPurchase
        MPBS_Reimbersement
        BKCCS_Udhaar
        BKCCS_NijMasodaVikri
        VKP_RECEIPT
        VKP_PMT
        FDR_CLOS_INT
        BankOverdraft
        Debit_Reversal
        RecPayId
        Auto
        NormalTJV
        BRICS
        ICBS
        CA
        Self
        HO
        InterestPayCreDisperseVoucher
        InterestPayableContraVoucher
        DDS
        PCWith2BrS
        AnyReport
        BalanceSheet
        Interest
        TDTransfer
        RDAQMTI
        BankCommisionVoucher
        DD_Commission
        IntApplInRecon
        IntPaid
        Smch
        CB
        CadVoucherType
        TransfertoAccount
        ReceiptalaccountofCash
        InterestPaidoninvestments
        CancelSqrOffBrGWC
        CancelNewCashFromHO
        TransactionVoucher
        Savings
        FixedDeposit
        BankGuarantee
        BankGuaranteeMarginChange
        VTIBCRealisation
        VTLetterOfCreditAcCancel
        GLTransfer
        LoanProcessingCharges
        enmVTTransferClearingVoucher
        LoanRebate
        LoanSubsidy
        Lot_Received
        Lot_Merged
        LotSend
        Int7Effect
        FDChequeInterestPayment
        Normal
        OBCCredit
        OCCCredit
        CashLedger
        TransferLedger
        CorrectnCtrlLdgr
        CashCreditRecovery
        ExForeignCurrencyReceiptPayment
        TransferVoucher
        ServiceChargesRemCancel
        ServiceChargesRemRevalidat
        ServiceChargesRemDuplicate
        bothVchAllowed
        Rec_Pay_ContraVch
        Rec_Pay_DebitVoucher
        PuklaVoucher
        IBCreditVoucher
        IBCreditWithdrawalVoucher
        IBDebitWithdrawalVoucher
        vtfDPositSubstitution
        vtfPAIDVoucher
        vtfRenewalVoucher
        DepositPayment
        PAYMENTTOACCOUNT
        PAYORDERISSUE
        PAYMENTTOLOCKER
        INTERBRANCCRED
        INTERBANKRTGSDRAFTISSUE
        StopPaymentCharges
        ReversalCharges
        TDSDiffVch
        TDSReversalVch
        BuyDrafts
        FdIntPaymentReversal
        FdIntPayment
        ReverseDepTransferDebit
        ReverseChequeDebit
        ReverseDepTransferCredit
        ReverseChequeCredit
        TransactionReversal
        JournalVoucherCredit
        ATMOutClearing
        SingleDebitPayOrder
        MiscVoucher
        VAT
        ReverseEntry
        TransferIn
        CommemorativeStockReceivedEntry
        Local_Shroff
        BankVoucher
        ClearingVoucher
        SpeedClearingReceipt
        SpeedClearingPayment
        ChequeReturnReceipt
        BookingReleaseReceipt
        ExpiryReceipt
        FundTransfer
        JV_InterestReceivableCompounding
        TP_OD_InterestPayable
        TP_InterestPayable_PM
        vbSystemIntFree
        vbChargesByTransfer
        vbSystemCharges
        vbPartyInterest
        vbChargesEffect
        GLCredit
        GLDebit
        CashCrAsBankOrCustUI
        LnAccountCr
        RDInstalmentCollection
        LN
        [IN]
        CO
        REBO
        SPCO
        vtSTDClosing
        vtSTDDisbursementInterest
        vtCreditAdvices
        vtOverdueFDClosing
        vtOverdueLoanRecovery
        vtCreditBILLSBOBC
        CRTransfer
        TransferChallan
        CreditReceiptVoucher
        OpenDD
        OpenTC
        MTReceipt
        MTPayment
        MTAdviceReversal
        InstrumentSales
        InstruClearingChrg
        DraftGenerationTrn
        DraftTrn
        TravellersCheque
        BCTCTrn
        IBTrn
        ibitcom
        RecoveryLoans
        GovtFAExpenses
        SBFAEmi
        CashPayment_Multiple_Dr
        ClearingPayment_Multiple
        Fixed_Dep_Cr
        Reinvestment
        Intt_Credit
        Reinvestment_Principal
        Fixed_Dep_Intt_Cr
        FDCumInttTransferInSB
        ExcessInterestReversal
        ''' <summary>
        ''' Implicit 1509: 1324 plus 185 from Certificate_Of_Deposit_Premature_Withdrawal_with_tds.
        ''' It equals Term_Deposit_Premature_Transfer_to_SB and Maturity_A.
        ''' </summary>
        PrematureWithdrawal
        MaturedDepositPayment
        DailyDepositPayment
        NARRATION
        RemittanceGeneration
        DailyDepositRenewal
        ChargesRecover
        BCPO
        LOCKER_RENEWAL
        Cash_Deposit_by_Drawee
        IR_Returned_Charges
        StandardVoucher
        LoanEIRealisationReversal
        LoanEIDueReversal
        LoanEIOSReversal
        LoanEISancReversal
        LoanOSPaymentReversal
        LoanDisbursementReversal
        ReceiptLoanRepay
        LoanByCashTransfer
        JournalForeclosure
        LoanDebitIntCancellation
        LoanDebitPenalCancellation
        LoanDebitChargesCancellation
        LoanPrincipleReversalVoucher
        LoanDisbursementVoucher
        InherentVoucherType
        LoanChargesVoucher
        GenDebit
        SystemFD
        CashOBLoanEntry
        ContraLoanRepayment
        DrMarginMoneLoanEntry
        LoanServiceChargesEntry
        LoanPenalChargesEntry
        CrMarginMoneyLoanEntry
        PostageChargesEntry
        PenalInterestChargesEntry
        RDInstalmentDelete
        SundryPayment
        FDRDInstallment
        TDSDeposit
        DividendWarrant
        InstrmntMatureCredit
        InterestWarrant
        MIS_Adj
        RD_Adj
        InstrMaturity
        auto_IntPayCr
        ServTaxVch
        SBCCessVch
        LooseChequeKhata
        TDReceipt
        VR_VoucherPayment
        cDebitAdvice
        cLoanReceipt
        SalaryDisbursalVoucher
        FDRInterestPayment
        LoanRepayConcession
        LoanRepayConcessionPenal
        LoanRepayConcessionCharges
        LoanRepayRev
        Basic
        TellerAccountVchr
        Accept_Demand_Draft
        Matured_Result_Sheet
        Matured_Result_Sheet_RfndCommPost
        vchPayOrderClaimPayment
        vchMaturityPayment
        vchTransferToOtherBranch
        vchDeathClaimAgainPayOrder
        vchPaySlip
        vchIntAdvice
        vchPartialMatured
        vchClosureDuePayment
        vchInstallmentPayment
        vchInterestTaxPayment
        vchPartialWithdrawal
        vchInterestApplicationWithdrawal
        vchAdhocWithdrawal
        ClosureCash
        ClosureTransfer
        ClosureAdjAmtToAdvAcc
        LoanCreationByTransfer
        BankersChequeIssue
        PPFDepositIssue
        PPFDDDepositIssue
        LoanDisbursementMortgage
        GeneralCharges
        Adjustment
        IncomeLeak
        CPCSPurchase
        CPCSRedemption
        Voucher_Daily_Deposit_Memo_Payment
        Voucher_Service_Charge
        CashDepositPost
        ContraCredit
        SelfDeposit
        PrimaryRepayment
        EstimatedRepayment
        NormalRepayment
        InstallRepayment
        ExceptionalRepayment
        EmergentRepayment
        ChequeRepayment
        ChradiRepayment
        LoanIssue
        vchFixedDepositPartWithdrawal
        vchFixedDepositInstalment
        vchFixedDepositInstalmentPartWithdrawal
        vchDepositMaturity
        vchFixedDepositPartWithdrawalC
        vchRecurringDepositPartWithdrawal
        vchCumulativeDepositWithdrawal
        vchCumulativeDeposit
        vchCashDepositMachineDeposits
        vchInterestPayable
        vchLnDepIntersetPayable
        vchInterestTDS
        vchMoneyBackPayment
        gVchIBITPayment
        gVchIBITReversal
        gVchBulkPayment
        gVchBLInterestServiced
        gVchBLInterestCharged
        gVchBLInterestReversal
        gVchBLPartialPayment
        gVchBLPrincipalReversal
        gVchBLServicingReversal
        gVchARBReleasePayment
        gVchFDIPayment
        gVchDailyFDIPayment
        gVchBLPrincipalRepayment
        PayOrderCancel
        PayOrderPayment
        DDCancel
        BreakDepositPenal
        Remittance
        LockerPenal
        Installment
        FixedDepositPaid
        RecurringDepositPaid
        DailyDepositpaid
        Installmentreceived
        TransferToRD
        DailyDepositcreated
        RecurringDepositCreated
        PPFDepositTransfer
        PPFLoanRecd
        PPFLoanIntRecd
        PPFLoanAdvance
        PPFLoanInterestPmt
        PPFDepositWithdrawal
        NonCustomer
        DepositTransferToVoucher
        WithdrawalTransferFromVoucher
        AdvicePayment
        PPCommuted
        PPCOMMUTEDCREDIT
        Locker
        Collection
        TellerGL
        SCHEMEInstallment
        FTSpecialFixedDeposite
        FTRecurringDepositePay
        FTDailyDepositPay
        JVDailyInstalReceived
        JVRecurringInstalReceived
        JVDepositeInt
        FTDailyDepositOpen
        JVFTBankToDeposit
        vLoanAdvRecoverD
        vLoanPreclosing
        vConsolidtFromCR
        vConsolidtFromDR
        vTDDepositScheme
        vCustPIS
        vDDIsuue
        vreversalDDissue
        CashDepositSlip
        NonCash
        LoanInstallment
        LnAddlSilentInt
        DrORCr
        PtrCommCash
        TellerClosingCashTfr
        VchType_ContraCash
        ServiceChargesRemIncomeVoucher
        TransactionRestrictedForNPAManualBatch
        Cheque
        ClgOutward_Outwd
        iVT_ReleaseVoucher
        InterBranchAccounting
        Paid_Loan
        BatchIntTran_A
        PartWithdrawal_A
        DepositCreation_A
        DepositLoanCreation_A
        ''' <summary>
        ''' Pinned to 1509, the value already held by Term_Deposit_Premature_Transfer_to_SB and
        ''' PrematureWithdrawal; the implicit run above ends at DepositLoanCreation_A, 1706.
        ''' </summary>
        Maturity_A = 1509
        ''' <summary>
        ''' Resets the count to 1707, one past the run above, and counts on to MOF_Debit_Voucher at
        ''' 1725.
        ''' </summary>
        IntUpdationBatchSelCusVchr_A = 1707
        SafiBatchTrnVchr_A
        Prefex_A
        ClearingInstrument
        ClearingInstChq
        ChequeDischarge
        ReverseCurrency
        CloseTransaction
        DepositComm
        TermDepositPremOrMaturing
        Withdrawal
        enuPL_ChargesVoucher
        Cash_Debit_Voucher
        Chest_Clearing_Deposit_Voucher
        Clg_Debit_Voucher_Return
        IDBI_ReferenceCode
        LoanPayment
        MOF_Clg_Debit_Voucher
        MOF_Debit_Voucher
    End Enum

    ''' <summary>
    ''' Disconnected 0, No 1, WANNotConnected 2, No_Wan_Connection 3.
    ''' </summary>
    Public Enum WanConnectionEnum
        Disconnected
        No
        WANNotConnected
        No_Wan_Connection
    End Enum

    Public Enum WithdrawalInterestCalcEnum
        WithInterest = 1
    End Enum

    ''' <summary>
    ''' No 0 and Yes 1 are pinned and match BooleanDataNullEnum, whereas Yes is 2 in
    ''' BranchStatusEnum and 3 in PostingStatusEnum.
    ''' </summary>
    Public Enum YesNoEnum
        No = 0
        Yes = 1
    End Enum

    ' More enums the data layer uses and no file held. Values are set only
    ' where the calling code shows them.

    Public Enum BankAudit
        Audit
    End Enum

    Public Enum BranchAcType
        ''' <summary>
        ''' HOAcct 0 and HOATMACct 1.
        ''' </summary>
        HOAcct
        HOATMACct
    End Enum

    ' D.CrDr codes the day-book selection filters on.
    Public Enum DailyType
        ''' <summary>
        ''' Debits 0, Credits 1, TDCash 2, TDTrans 3, numbered by position since none is pinned.
        ''' </summary>
        Debits
        Credits
        TDCash
        TDTrans
    End Enum

    ' Direction a suspicious-transaction search filters on (crdr 1-3 credit, 4-6 debit).
    Public Enum eTranType
        ''' <summary>
        ''' Credit 1 and Debit 2 are pinned; no member is 0.
        ''' </summary>
        Credit = 1
        Debit = 2
    End Enum

    ' Kind a suspicious-transaction search filters on (crdr 1/4 cash, 2/5 clearing, 3/6 transfer).
    Public Enum eTrnType
        ''' <summary>
        ''' Pinned in the credit order of the crdr codes, and the matching debit code is 3 higher.
        ''' For example, Clearing 2 searches crdr 2 for a credit and crdr 5 for a debit.
        ''' </summary>
        Cash = 1
        Clearing = 2
        Transfer = 3
    End Enum

    Public Enum EnumLoanBaseType
        AccountCash
    End Enum

    ' Selection of the CC/OD/loan interest-paid list: NPA keeps drinterestind 2, Standard the rest.
    Public Enum EnumNPA
        ''' <summary>
        ''' All 0, NPA 1, Standard 2, by position; All is also the value of an unset variable.
        ''' </summary>
        All
        NPA
        Standard
    End Enum

    Public Enum enumSTRepType
        BalanceSheet
        ProfitAndLoss
    End Enum

    Public Enum enuTableCodeForChangeHist
        AccountMaster
    End Enum

    ' VoucherTakenFrom codes of vouchers the scroll summaries leave out or pick.
    Public Enum FundsTakenFrom
        ''' <summary>
        ''' BatchTransfer 0, RemitPaid 1, DeptToDept 2.
        ''' </summary>
        BatchTransfer
        RemitPaid
        DeptToDept
    End Enum

    ' FundsTrf flag of a day-ledger row (nvl(fundstrf,0)=1 marks a funds transfer) and the
    ' voucher type of a department-to-department cash transfer.
    Public Enum FundsTransferType
        None = 0
        FunsTrf = 1
        ''' <summary>
        ''' Not pinned, so it follows FunsTrf as 2.
        ''' </summary>
        DepToDeptCashTrf
    End Enum

    Public Enum PrintAdvice
        no = 0
    End Enum

    Public Enum TRAN
        GuaranteeSanctionVerifyReject
    End Enum

    ' Debit crdr codes: 4 cash, 5 clearing, 6 transfer.
    Public Enum TransactionDrCr
        ''' <summary>
        ''' CashDR 4 and TransferDR 6 are pinned and equal TransactionNatureEnum.Debit and
        ''' TransferDebit; the clearing code 5 has no name here.
        ''' </summary>
        CashDR = 4
        TransferDR = 6
    End Enum

    ' Code of a day-end step (dayendprocessmst.code). No caller names a step; the codes are the
    ' table's, so only the empty value is named here.
    Public Enum DayEndProcessInd
        None = 0
    End Enum

    ' Process whose uploaded files are checked (ProcessType of FileCheckingParameter and
    ' ValidExtension). No caller names a process; only the empty value is named here.
    Public Enum UploadProcessType
        None = 0
    End Enum

    ' Enums the business layer uses and no file held.
    ' EnumDebitTo: the CreditTO codes of a standing instruction (siExecuteARS tests the same codes as numbers).
    Public Enum EnumDebitTo
        ''' <summary>
        ''' Account 1 to HeadOffice 6 are pinned in order; IIFTSB follows as 7, and no member is 0.
        ''' </summary>
        Account = 1
        MTTT = 2
        DemandDraft = 3
        PayOrder = 4
        RTGS = 5
        HeadOffice = 6
        IIFTSB
    End Enum

    ' FixedVariable of a standing instruction: 1 is a fixed amount (bStandingInstruction.IsValid).
    Public Enum eSIAmountInstructions
        ''' <summary>
        ''' eAmount is pinned to 1, so eBalanceMinimum is 2; no member is 0.
        ''' </summary>
        eAmount = 1
        eBalanceMinimum
    End Enum

    ' CreditTO of a standing instruction: 2 holds for clearance (locker), 3 pays a third party.
    Public Enum eSIAutoCreditDebit
        ''' <summary>
        ''' Both are pinned; this enum names neither 0 nor 1.
        ''' </summary>
        eLiabilitySuspense = 2
        eOtherAccountPayment = 3
    End Enum

    Public Enum AccountModuleCodeEnum
        Clearing
    End Enum

    ''' <summary>
    ''' Nested class holding a single enum, reached as EnumClass.BankConstantEnum.SBAnkConstants;
    ''' bnkSellanix 0 to bnkHealth 4.
    ''' </summary>
    Public Class BankConstantEnum
        Public Enum SBAnkConstants
            bnkSellanix
            bnkFields
            bnkZenvifen
            bnkTelvobex
            bnkHealth
        End Enum
    End Class

    ''' <summary>
    ''' Nested class; its RecordStatus has the single member Rejected at 0, so an unset RecordStatus
    ''' equals Rejected.
    ''' </summary>
    Public Class BusinessEnums
        Public Enum RecordStatus
            Rejected
        End Enum
    End Class

    Public Enum CustomerOpStatus
        CUSTSTATUSOPERATIVE
    End Enum

    Public Enum EnumICC
        RemitChq
    End Enum

    Public Enum EnumLienStatus
        LIEN_MARK
    End Enum

    Public Enum EnumOnOff
        [On]
    End Enum

    Public Enum EnumServicePremType
        CalculatedComm
        Exchange
    End Enum

    ''' <summary>
    ''' The two enums each have the single member Death at 0, yet they are distinct types, and
    ''' neither is the same type as an Integer.
    ''' </summary>
    Public Class GeneralEnum
        Public Enum OperationalOrNot
            Death
        End Enum
        Public Enum SuspendedOrNot
            Death
        End Enum
    End Class

    ''' <summary>
    ''' The single member is named IsVarFalse and is 0.
    ''' </summary>
    Public Enum IsVarTrue
        IsVarFalse
    End Enum

    Public Enum LimitLoanBase
        LimitCrLine
    End Enum

    Public Enum LimitSecurity
        UnSecurity
    End Enum

    ''' <summary>
    ''' ApplSanctioned 0 and ApplInactive 1.
    ''' </summary>
    Public Enum LoanAppSanctionStatus
        ApplSanctioned
        ApplInactive
    End Enum

    Public Enum LoanDetailsRecType
        ValueOf_ShadowLoan
    End Enum

    Public Enum PL_Level
        None
    End Enum

    Public Enum TDIntRepatMat
        heExternal
    End Enum

    Public Enum TimerMasterStatus
        SetThirdTimer
    End Enum

    Public Enum TrnParticular
        RDVoucher
        RDContraVoucher
    End Enum

    Public Enum TrnUtilityTypes
        None
    End Enum

    ''' <summary>
    ''' Nested class grouping LoanPaymentScheduleFlag and PassingLimitType; callers reach them as
    ''' EnumClass.basEnum.LoanPaymentScheduleFlag and EnumClass.basEnum.PassingLimitType.
    ''' </summary>
    Public Class basEnum
        ' ReceivedInd 9 marks salary-due rows whose transactions were withdrawn (uCleringTransactions).
        Public Enum LoanPaymentScheduleFlag
            ReceivedInd_TransactionsWithdrawn = 9
        End Enum
        Public Enum PassingLimitType
            ''' <summary>
            ''' CashLimit is 0 here; BillLimitType also has a CashLimit, at 3, in a separate type.
            ''' </summary>
            CashLimit
        End Enum
    End Class

    Public Enum eIBTransaction
        NonIB
    End Enum

    Public Enum eNodeType
        eGeneral
    End Enum

    Public Enum enumTransationModuleType
        OpenFD
    End Enum

    ''' <summary>
    ''' OwnBranch 1, OtherBranch 2 and OtherInstitute 3 are pinned; AgentBranch follows as 4, and no
    ''' member is 0.
    ''' </summary>
    Public Enum BillKind
        OwnBranch = 1
        OtherBranch = 2
        OtherInstitute = 3
        AgentBranch
    End Enum

    ''' <summary>
    ''' ExtensionOnly 0, DepDateChange 1, AcNoChange 2. TrnFDOptionEnum has AcNoChange at 15.
    ''' </summary>
    Public Enum eDepositOption
        ExtensionOnly
        DepDateChange
        AcNoChange
    End Enum

    ''' <summary>
    ''' IntReversal 0, RateChange 1, RenewalRequest 2.
    ''' </summary>
    Public Enum eFixedDepositOptionType
        IntReversal
        RateChange
        RenewalRequest
    End Enum

    Public Enum enumLineType
        enmLineType_SingleLine
        enmLineType_Total2
        enmLineType_Total3
    End Enum

    Public Enum EnumTransactionReasonCode
        CBS_TRANS_REASON_CODE_INOP_AC_ACTIVET
        CBS_TRANS_REASON_CODE_DORMANT_AC_ACTIVET
    End Enum

    ''' <summary>
    ''' Next_Line 0, Page_Break 1, Page_End 2.
    ''' </summary>
    Public Enum ern_Such_Line_Type
        Next_Line
        Page_Break
        Page_End
    End Enum

    Public Enum GLBalanceSheetType
        AssetOrExpense = 1
        LiabilityOrIncome = 2
    End Enum

    Public Enum PatternTypeEnum
        TDS
    End Enum

    Public Enum PrintVouEnum
        Printed = 1
    End Enum

    Public Enum RemitBrParameterEnum
        Printing
    End Enum

    Public Enum UserDeptWiseAuth
        EnableDeptWiseAuth = 1
    End Enum

    ' Report numbers and options named by the data layer's report classes.
    Public Enum EnumTrnScroll
        Transfer
        BranchWise
    End Enum

    Public Enum BorrorAdv
        ''' <summary>
        ''' AdvanceAccounts 1 and BorrowingAccounts 2, both pinned.
        ''' </summary>
        AdvanceAccounts = 1
        BorrowingAccounts = 2
    End Enum

    Public Enum CardRequestStatus
        Embossing
        ISOResponsed
    End Enum

    ''' <summary>
    ''' TrnPin 0, TrnPin2 1, MobBankPin 2, MobTrnPin1 3, MobTrnPin2 4; the digits in the names are
    ''' not the values.
    ''' </summary>
    Public Enum enumPinTypes
        TrnPin
        TrnPin2
        MobBankPin
        MobTrnPin1
        MobTrnPin2
    End Enum

    ''' <summary>
    ''' VchInterestCredit is pinned to 1010 first. VchTermAcDebitInterest is pinned to 1, and
    ''' VchInterestRealisation follows it as 2, not 1011.
    ''' </summary>
    Public Enum enuVoucherType
        VchInterestCredit = 1010
        VchTermAcDebitInterest = 1
        VchInterestRealisation
    End Enum

    ''' <summary>
    ''' Auth_Reversed 0, Auth_Modify 1, Auth_Authorised 2, UnAuthorised 3, by position. UnAuthorised
    ''' is 0 in AuthorisedEnum and TransactionAuthoriseEnum, so the same name has different values
    ''' in different enums.
    ''' </summary>
    Public Enum EnumAuthorisationStatus
        Auth_Reversed
        Auth_Modify
        Auth_Authorised
        UnAuthorised
    End Enum

    ''' <summary>
    ''' Paid 0, Cleared 1, Lost 2, Unpaid 3.
    ''' </summary>
    Public Enum ChequeStatus
        Paid
        Cleared
        Lost
        Unpaid
    End Enum

    ''' <summary>
    ''' LoanAccount 0, OperativeAccount 1, SBAccount 2, Receipts_Payments 3, TTAccount 4.
    ''' </summary>
    Public Enum TypeOfAccount
        LoanAccount
        OperativeAccount
        SBAccount
        Receipts_Payments
        TTAccount
    End Enum

    Public Enum OBCBaseType
        InwBaseType
        BaseType
        BuyerBaseType
        OBCParty
    End Enum

    Public Enum ProvisionBase
        Interest
        UnSecurity
        Principal
    End Enum

    Public Enum EnumProvisionType
        ProvisionOnInterest
        ProvisionOnSecured
        ProvisionOnUnsecured
    End Enum

    Public Enum EnOCCStatus
        Returned
        Closed
        Lost
    End Enum

    Public Enum OBCStatus
        ''' <summary>
        ''' Three codes pinned out of order: OBCStatusTranferred 8, OBCStatusRealised 6,
        ''' OBCStatusClosed 9; no member is 0.
        ''' </summary>
        OBCStatusTranferred = 8
        OBCStatusRealised = 6
        OBCStatusClosed = 9
    End Enum

    ''' <summary>
    ''' enuICC 0 and enuIBC 1. ModuleTypesEnum reuses the same names at 1255 and 1256.
    ''' </summary>
    Public Enum iBase
        enuICC
        enuIBC
    End Enum

    Public Enum GetTransType
        Transfer_to_Applied_Accounts = 1
    End Enum

    Public Enum AccountTrnTypeEnum
        Accumulated
        Interest
    End Enum

    Public Enum EnumAcInfo
        Open
        Allocated
    End Enum

    Public Enum NPAReason
        EffectiveDateOfAcquiNPAAcSoldOn
        DailyBasis
    End Enum

    Public Enum Boolean_Dr_Cr
        CR
        DR
    End Enum

    Public Enum DrInterestIndicator
        ComputeInterestOnPerfectAssets
        DoNotComputeInterest
    End Enum

    Public Enum NPANature
        NPAInterestProvision
        NPAPrincipalProvision
    End Enum

    ''' <summary>
    ''' NPA1 0 and NPA2 1; the digit in each name is one more than its value.
    ''' </summary>
    Public Enum EnumNPACode
        NPA1
        NPA2
    End Enum

    Public Enum eValidationMode
        WithKey
        ForDelete
    End Enum

    Public Enum enOBCAccounts
        OBCAccountsBillPurchase
        OBCAccountsBillDiscount
    End Enum

    Public Enum EnOBCDrCr
        DE
        CI
    End Enum

    Public Enum SpaceEnum
        OBC
        CHN
    End Enum

    ''' <summary>
    ''' Backed by Short (16-bit) rather than Integer. BasePOD 0 and bCurrent 3 are the only implicit
    ''' members (bCurrent follows bCashcertificate 2). Pinned values repeat: 2 is bCashcertificate
    ''' and bSBcd, and 1 is bPL and dorroVan.
    ''' </summary>
    Public Enum enumBaseType As Short
        BasePOD
        BaseTermDeposit = 4
        bCashcertificate = 2
        bCurrent
        bOtherdeposit = 6
        bPL = 1
        bSBcd = 2
        bSuraksha = 7
        bTermloan = 5
        dorroVan = 1
    End Enum

    Public Enum enumUserTypes
        IBBank
    End Enum

    Public Enum enumEBankAvailability
        Allowed
    End Enum

    Public Enum LimitProcessAgainst
        Securityline = 1
    End Enum

    Public Enum enumBaseRBI
        Clean
    End Enum

    Public Enum eAccountInspectionType
        PendingForInspection
    End Enum

    ''' <summary>
    ''' Ten types numbered 0 (Savings) to 9 (GLPL); BaseTypeEnum puts GLPL at 58.
    ''' </summary>
    Public Enum BaseTypes
        Savings
        Current
        Minor
        OverDraftCash
        CC
        BankGuarantee
        Loans
        DailyDeposits
        Customer
        GLPL
    End Enum

    Public Enum TableNames
        LoanRebate
    End Enum

    Public Enum VoucherNumbers
        LoanRebate
    End Enum

    Public Enum InterestCalcType
        FD
    End Enum

    Public Enum InterestPaymentRestFD
        Monthly
    End Enum

    Public Enum EnumInstrumentType
        DailyTransactions
    End Enum

    Public Enum EnumProcess
        Completed
    End Enum

    ''' <summary>
    ''' [True] is bracketed because True is a keyword. As the only member it is 0, which CBool turns
    ''' into False.
    ''' </summary>
    Public Enum Boolean_Int
        [True]
    End Enum

    Public Enum EnumIntIndicator
        DOTRENDATE_INTJV
    End Enum

    Public Enum TrnTypeGroup
        BillsType
    End Enum

    Public Enum PostingModule
        OCC
    End Enum

    Public Enum ACStatus
        gconAcStaDebitConditions
    End Enum

    Public Enum ACReports
        rptLoanAcLienCRAR
        rptMonthlyDemandCollection
        rptCompromiseLoanDetails
    End Enum

    Public Enum CReportIndex
        SqlQueryList
        NPA_Slab_Wise
        LoanOverDue
    End Enum

    Public Enum CallingProjectCode
        Rep9022
    End Enum

    Public Enum CommonReportCode
        PeriodWiseDeposit
        GetFreezeAccounts
        GetFreezeCustomerList
    End Enum

    Public Enum CtrlRepPlus
        ControlFormReg
        VELTAZOSalaryReport
        KGBSCSTFarmersReport
    End Enum

    ''' <summary>
    ''' DailyDepositCheckList 0 through BalanceConfirmation 8, by position.
    ''' </summary>
    Public Enum ERP
        DailyDepositCheckList
        DailyDepositGrScrolls
        DailyDepositColIndFullRegister
        DailyDepositActuals
        DailyDepositDefaulters
        AgentWiseCollection
        DailyDepositBalanceBook
        DailyDepositGrScrollsCollind
        BalanceConfirmation
    End Enum

    Public Enum RemitRegister
        ALL_Register
    End Enum

    Public Enum RemitTrntype
        DD_CANCEL
        DD_REVALIDATE
    End Enum

    ''' <summary>
    ''' GetMaxDebitBal 0 through GetControllingBranchData 6, by position.
    ''' </summary>
    Public Enum ReportCode
        GetMaxDebitBal
        GetPartyStatementDatewise
        TransactionCheckList
        GetBackUpDetails
        GetClgBankwiseTotalData
        GetClgBankwiseListingData
        GetControllingBranchData
    End Enum

    Public Enum ReportNos
        rpt_GetLoanSecurityRegister
        rpt_AdvanceLoanTurnOverReport
    End Enum

    Public Enum ReportOnScreenApproach
        AcssTransactionReport
        ChangeHistoryDayEndReport
    End Enum

    Public Enum ReportVchType
        ECSByDate
        ECSBranchWise
        ECSMonthlyNBranchwise
        ECSRejectionSummary
    End Enum

    Public Enum ReportsIC
        LoanDisbursed
        GoldPurchase
    End Enum

    Public Enum SBRegister
        CurrencyRate
        CPCSRReg
        CPCSRegDateWise
        CapitalIssue
        CalpitalBidderReport
    End Enum

    Public Enum ScheduleTypes
        ScheduleTypeWise
    End Enum

    Public Enum TypeOfAppCall
        Today_s_Call
        Old_Call
        Both_Call
    End Enum

    ''' <summary>
    ''' CustomerGrpWise 0 through mSupplierReg 6, by position.
    ''' </summary>
    Public Enum VSForReports
        CustomerGrpWise
        bTaxDeductedSummary
        bTDSPartySummary
        ChequeBkStockReg
        ChkBkDespatch
        NonBankingPayReg
        mSupplierReg
    End Enum

    Public Enum ePrintAndReportList
        LCTR
        LCTRSummery
        StatEmailDet
        EmailStatSummery
        BranchWiseClearingView
    End Enum

    ''' <summary>
    ''' RptFLDSIQPat 0 through RptHoCashPos 6, by position.
    ''' </summary>
    Public Enum enumRptName
        RptFLDSIQPat
        RptITRatePat
        RptTDRatePat
        RptCrREC
        RptTaxPatt
        VATPattern
        RptHoCashPos
    End Enum

    Public Enum rptFiles
        GetCustNoChangeHistoryReport
    End Enum

    Public Enum REFERENCE_MODULE_CODE
        CLUB_REPORT
        SecRegPrintSecAcTypeWiseClubSumm
        SecurityRegister17
        SecurityRegister17Sum
        SecurityRegister5
    End Enum

    Public Enum REPORT_HEADER
        InTroDucerWise
        OutWardClearingVoucher
    End Enum

    Public Enum CRPTID
        RD_PERIODWISEDEPOSIT
        RD_DCBCOMPONENTWISE
        RW_PRODUCT
    End Enum

    Public Enum DataTransferFromClass
        FromOtherClass
    End Enum

    Public Enum iPay
        ddOnPressrdPay
    End Enum

    Public Enum IncomeLekageCategory
        ChargesSaved
    End Enum

    Public Enum OBCAuthoType
        OBCAuthoType_Supervised
    End Enum

    Public Enum ChannelEnum
        Normal
    End Enum

    Public Enum VouEnum
        OBC_VCH_CLEAR
    End Enum

    Public Enum InstrumentType
        SystemGenerated
    End Enum

    Public Enum enumModId
        Occ
    End Enum

    Public Enum BillType
        OutStandingType
    End Enum


    ' More enums the business layer uses and no file held. Members in the order the code names them;
    ' no values were given by the code.

    Public Enum AccountOperationTypes
        ''' <summary>
        ''' JointAcType1Operate is 0 and JoinAcType2Operate is 1; the digits in the names are not
        ''' the values.
        ''' </summary>
        JointAcType1Operate
        JoinAcType2Operate
    End Enum

    Public Enum AppropriationStatus
        Revert
    End Enum

    ''' <summary>
    ''' NotLive 0, LivewithoutcashReg 1, LivewithCashReg 2.
    ''' </summary>
    Public Enum CashierWindowEnumClass
        NotLive
        LivewithoutcashReg
        LivewithCashReg
    End Enum

    Public Enum ClearingType
        ''' <summary>
        ''' None 0 and Transfer 3 are pinned; ReturnCheque follows as 4, so 1 and 2 have no name.
        ''' </summary>
        None = 0
        Transfer = 3
        ReturnCheque
    End Enum

    Public Enum CummPostType
        TypeBase
    End Enum

    Public Enum TransCummType
        TypeBase
    End Enum

    ''' <summary>
    ''' eInward 1 and eOutward 2, both pinned; no member is 0.
    ''' </summary>
    Public Enum EInwardOutwardInd
        eInward = 1
        eOutward = 2
    End Enum

    Public Enum EcsStatus
        ecsRejectedByApprover
    End Enum

    Public Enum ForwardBookingMergeStatus
        Merged
    End Enum

    Public Enum LoanRepayBreakUpType
        IntOnDemandType
    End Enum

    Public Enum MinBalAppOnDayBegBatchMode
        BalAppOnDayBegin
    End Enum

    Public Enum TaxCalcMethod
        TaxAboveItsAChargesAmt
    End Enum

    Public Enum ThirdPartyProductStatus
        TP_SENTTOCOMPANY
    End Enum

    Public Enum TranPendingType
        withdrawn
    End Enum

    Public Enum TrnContraEnum
        ConCashReceipt
    End Enum

    ''' <summary>
    ''' All pinned and out of order: eGovernmentType 0, eOtherType 1, eBonaFideCurrentType 3,
    ''' eLoanType 5. 2 and 4 have no name, and an unset value equals eGovernmentType.
    ''' </summary>
    Public Enum VTypes
        eOtherType = 1
        eGovernmentType = 0
        eLoanType = 5
        eBonaFideCurrentType = 3
    End Enum

    Public Enum eIntBasedExDay
        NewInterest
    End Enum

    ''' <summary>
    ''' Applied 1 and Provision 2, both pinned; no member is 0.
    ''' </summary>
    Public Enum enmIntApplyOrProv
        Applied = 1
        Provision = 2
    End Enum

    Public Enum eGuaranteeType
        DeferredPaymentGuarantee
    End Enum

    Public Enum ErrorHelps
        FDDayBegin
    End Enum

    Public Enum RAVoucherEnum
        rvAccountReceivable
    End Enum

    Public Enum eVaultReceiptPayment
        Cash_Debit_Reversal
    End Enum

    Public Enum CashDepoScrollIndicator
        None
    End Enum

    Public Enum OfflineLimitSanctionModeEnum
        None
    End Enum

    Public Enum TrnFDRenewalModeEnum
        None
    End Enum

    ''' <summary>
    ''' No 0 and Credit 2 are pinned; 1 has no name.
    ''' </summary>
    Public Enum trnalw
        No = 0
        Credit = 2
    End Enum

End Class

''' <summary>
''' The database a data class sends a statement to (IBB: the inter-bank club database of TrnNetClub).
''' </summary>
Public Enum Database
    ''' <summary>
    ''' The lone member and so 0. Database sits outside EnumClass, so callers write Database.IBB
    ''' without the EnumClass prefix.
    ''' </summary>
    IBB
End Enum
