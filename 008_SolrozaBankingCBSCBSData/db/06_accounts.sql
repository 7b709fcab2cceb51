-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Accounts and account master maintenance: accounts, account master, balances, joint holders,
-- nominees, signatories, introducers, freezing, liens, stop payments, statistical codes, TD links,
-- and the limit/deposit/risk tables that loading and passing an account reads on the way.
-- Columns and types as the business classes (007 b*.vb FillRs/FillProperties) and the data classes
-- (008 d*.vb) name them. Batches are split on lines holding just GO.
-- Auto columns are numbered by the code (DataCommon.GetNextAutoNo = MAX(Auto)+1), not IDENTITY.

-- One row per account (dAccounts, SELECT * ... WHERE AcNo = n; saved through UpdateDataTable).
-- Status: 0 active, 9 deleted; Authorised 1 = waiting to be passed, 0 = passed.
CREATE TABLE Accounts (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  Actype smallint,
  BaseType smallint,
  CustomerNumber int,
  Name varchar(100),
  OpeningDate datetime,
  Ledger smallint,
  Status smallint,
  OperationMode smallint,
  OpeningBalance money,
  StatementFrequency smallint,
  StatementDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  ClosingDate datetime,
  StatementInd smallint,
  IsInActive smallint,
  InActiveDate datetime,
  InActiveUptoDate datetime,
  AutoReActive smallint,
  ReActiveDate datetime,
  GeneralDetProccess smallint,
  JointProcess smallint,
  NomineesProcess smallint,
  SignatoriesProcess smallint,
  RemarksProcess smallint,
  PowerofAttProcess smallint,
  StatCodesProcess smallint,
  LimitSecProcess smallint,
  SuretyProcess smallint,
  LoanDetailsProcess smallint,
  DisbProcess smallint,
  RepaySchProcess smallint,
  TDLinkProcess smallint,
  ChargesProcess smallint,
  DrIntProcess smallint,
  CrIntProcess smallint,
  PenalIntProcess smallint,
  PenalIntCalcProcess smallint,
  AgClgIntProcess smallint,
  DailyDepositProcess smallint,
  ProcessOver smallint,
  LastProcess smallint,
  NextStmtDate datetime,
  LastCorrectionOpr int,
  ClosingAmount money,
  ClosingCrDr smallint,
  ClosingChequeNo int,
  ClosingChequeDate datetime,
  ClosingTrsfAcNo numeric(18,0),
  ClosingOperator smallint,
  ClosingSupervisor smallint,
  IsClosingAuthorised smallint,
  OldStatus smallint,
  ClosingBranch int,
  DailyTrnNo int,
  AllowAccessFromOtherBranch smallint,
  CurrencyCode varchar(10),
  IsForexAppl smallint,
  EefcaCurr varchar(10),
  EefcaPer decimal(9,4),
  CombinedLimitFlag smallint,
  NetBankingAllow smallint,
  NetBankingTransAllow smallint,
  AcnoCardNo varchar(30),
  EntryNode int,
  AuthoNode int,
  OpeningTime datetime,
  AuthoDateTime datetime,
  IMFCode int,
  SocietyAcNo numeric(18,0),
  SocietyMember smallint,
  NRBCode int,
  IsMOF smallint,
  IsMultiCurrency smallint,
  BalanceVisibleLevel smallint,
  SignAtAccount tinyint,
  isacssmof smallint,
  BalanceHideForOtherBranch smallint,
  CapitalAmount money,
  BankShare money,
  closingReason int,
  StmtMode smallint,
  DefContact smallint,
  IsKYC smallint,
  PRIMARY KEY (Acno)
)
GO

-- Balances, interest and running figures per account (dAccountMaster, where Acno = n).
-- ClearBalance is the account balance; PendingClg/DraftClg the uncleared amounts.
CREATE TABLE AccountMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  InterestIndCr smallint,
  InterestIndDr smallint,
  InterestIndPenal smallint,
  CrInterest money,
  CrInterestApplDate datetime,
  DrInterest money,
  DrInterestApplDate datetime,
  PenalInterest money,
  PenalAccumulatedInt money,
  AgClgInterest money,
  AgClgInterestApplDate datetime,
  AccumulatedInt money,
  InterestInd7 money,
  NPAInterest money,
  PendingClg money,
  DraftClg money,
  ClearBalance money,
  LastOperationDate datetime,
  MonthMinBal money,
  FreezingAmount money,
  FiscalAmount money,
  PenalForcible smallint,
  PenalOnNPA smallint,
  PenalApply smallint,
  ClosingCharges varchar(50),
  ChequeBookIssueCharges varchar(50),
  StopPaymentCharges varchar(50),
  StatementCharges varchar(50),
  ClgReturnCharges varchar(50),
  DDIssueCharges varchar(50),
  BCIssueCharges varchar(50),
  OCCCharges varchar(50),
  OBCCharges varchar(50),
  FolioCharges varchar(50),
  CrTurnOver money,
  DrTurnOver money,
  MaxCr money,
  MaxDr money,
  MinCr money,
  MinDr money,
  Average money,
  WithBalLimit money,
  Premium money,
  PLR smallint,
  NPAAmount money,
  NPACode smallint,
  NPADate datetime,
  Charges money,
  Joint smallint,
  UnrecoverCharg money,
  SilentInterest money,
  SignatoriesMemo varchar(100),
  IntGracePrd smallint,
  DrServiceChgAcno numeric(18,0),
  IntCalcStDate datetime,
  IntCrToOwnAc smallint,
  IntDrToOwnAc smallint,
  TrnThruABB smallint,
  TrnThruNet smallint,
  IntroducerAcno numeric(18,0),
  IntroducerName varchar(100),
  IntCrToOtherAc smallint,
  IntDrToOtherAc smallint,
  Death smallint,
  Insolvent smallint,
  CrPattern smallint,
  LimitPenalPattern smallint,
  DocPenalPattern smallint,
  StockPenalPattern smallint,
  InsPenalPattern smallint,
  QISPenalPattern smallint,
  PenalOnLimitRen smallint,
  PenalOnDocRen smallint,
  PenalOnStockRen smallint,
  PenalOnQISRen smallint,
  PenalOnInsuranceRen smallint,
  QISApplicable smallint,
  QISFrequency smallint,
  FLDSIQAccumulatedInt money,
  InterestIndFLDSIQ smallint,
  FLDSIQInterest money,
  TaxOnCrInt money,
  TaxOnDrInt money,
  IntFromDate datetime,
  IntToDate datetime,
  IsOverDrawnAfterIntAppl tinyint,
  IsOverDrawnBeforeIntAppl tinyint,
  PLRPattern smallint,
  PLRRate decimal(9,4),
  PLRMarginRate decimal(9,4),
  minSpreadRate decimal(9,4),
  maxSpreadRate decimal(9,4),
  MonthForFixedRate decimal(9,4),
  ratetype tinyint,
  loantenure int,
  FixedFlaotPatterncode int,
  ClosingPeriodChg money,
  CallBackStatus smallint,
  LastChgApplDate datetime,
  NPA smallint,
  LastNPACalDate datetime,
  TODDate datetime,
  LastNPAProvRevDate datetime,
  NoOfUnitsEarned int,
  PPFAgentCode int,
  CrCashTurnOver money,
  DrCashTurnOver money,
  AgainstClgLimit money,
  DailyWithLimit money,
  WeeklyWithLimit money,
  WeeklyDrTurnOver money,
  PenalInterestInd7 money,
  PenalOnPrn money,
  PenalOnInt money,
  InsuranceChg money,
  NPAProjectedCode smallint,
  SourceOfFund smallint,
  OtherSource varchar(50),
  PurposeOfAc varchar(50),
  Riskcategory smallint,
  openby varchar(50),
  LetterReceived smallint,
  NPASubCode smallint,
  DrQtrCashTurnOver money,
  CrQtrCashTurnOver money,
  RiskcategoryType smallint,
  RiskCategoryTypeTran smallint,
  RiskCategoryTran smallint,
  AgainstClgLmtRenewDate datetime,
  revInterestInd7 money,
  CrMonthlyTurnOver money,
  DrMonthlyTurnOver money,
  RiskCategoryCr smallint,
  RiskLastReviewDate datetime,
  RiskNextReviewDate datetime,
  PendingCharges money,
  MoratoriumDrIntRate decimal(9,4),
  LogNumber int,
  ApplicationNumber varchar(50),
  PRIMARY KEY (Acno)
)
GO


-- Joint holders (dJointNames: where branchcode = b and auto = n; Auto = max(Auto)+1 per branch).
CREATE TABLE JointNames (
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  depositnumber smallint,
  Name varchar(100),
  BirthDate datetime,
  CustNo int,
  Status smallint,
  Auto int NOT NULL,
  PRIMARY KEY (BranchCode, Auto)
)
GO

-- Nominees (dNominees: where branchcode = b and auto = n; Auto = max(Auto)+1 per branch).
CREATE TABLE Nominees (
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  Name varchar(100),
  Relation varchar(100),
  RelationCode smallint,
  BirthDate datetime,
  NomineeNo smallint,
  Status smallint,
  Percentage decimal(9,4),
  NomineeCustNo int,
  Address1 varchar(100),
  PhoneNo varchar(30),
  AuthoPerson varchar(50),
  AuthoPersonRelation smallint,
  CreatedOn datetime,
  Auto int NOT NULL,
  PRIMARY KEY (BranchCode, Auto)
)
GO

-- Authorised signatories (dSignatories: where branchcode = b and Auto = n).
CREATE TABLE Signatories (
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  depositnumber smallint,
  Name varchar(100),
  Designation varchar(50),
  Limit money,
  EffectiveDate datetime,
  ExpiryDate datetime,
  Status smallint,
  CustNo int,
  Auto int NOT NULL,
  PRIMARY KEY (BranchCode, Auto)
)
GO

-- Signature and photo of a signatory, a customer, a user or another bank's employee on an account
-- (bSignatures FillRs/FillProperties; dSignatures: where Auto = n, Auto = max(Auto)+1; Status 1 current,
-- 9 replaced or rejected; Authorised 1 passed).
CREATE TABLE Signatures (
  BranchCode int,
  Auto int NOT NULL,
  CustNo int,
  Acno numeric(18,0),
  SignatoriesNo int,
  UserID int,
  Name varchar(100),
  Sign image,
  Photo image,
  Operator int,
  Supervisor int,
  Authorised smallint,
  NodeID smallint,
  AuthorisedDateTime datetime,
  Status smallint,
  EntryTime datetime,
  AuthoNode int,
  PrevAuto int,
  EmpCode varchar(20),
  PRIMARY KEY (Auto)
)
GO

-- Introducer of an account (dIntroducer: where acno = n).
CREATE TABLE Introducer (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  Name varchar(100),
  IntroducedByBranchCode int,
  IntroducedByAcno numeric(18,0),
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  CustNo int,
  Status smallint,
  PRIMARY KEY (Acno)
)
GO

-- Freeze/unfreeze marks (dAccountFreez: where Auto = n; latest per AcNo with status <> 9).
CREATE TABLE AccountFreez (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  FreezingInd smallint,
  FreezingAmount money,
  FreezDate datetime,
  FreezReason varchar(100),
  FreezOperator int,
  FreezEntryNode int,
  FreezEntrytime datetime,
  Status smallint,
  FreezAuthorised smallint,
  FreezSupervisor int,
  FreezAuthoNode int,
  FreezAuthorisetime datetime,
  UnFreezDate datetime,
  UnFreezReason varchar(100),
  UnFreezOperator int,
  UnFreezEntryNode int,
  UnFreezEntrytime datetime,
  UnFreezAuthorised smallint,
  UnFreezSupervisor int,
  UnFreezAuthoNode int,
  UnFreezAuthorisetime datetime,
  Freezbranchcode int,
  UnFreezbranchcode int,
  PRIMARY KEY (Auto)
)
GO

-- Account status change log (dAccountFreez.GetAcStatusChangeHistoryRecord / AddInAcStatusChangeHistory,
-- AutoNo left to the server).
CREATE TABLE AccountStatusChangeHistory (
  AutoNo int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  OldStatus smallint,
  NewStatus smallint,
  EntryDate datetime,
  EntryTime datetime,
  EntryOpr int,
  EntryNode int,
  ChangeType smallint,
  Supervisor int,
  PRIMARY KEY (AutoNo)
)
GO

-- Liens marked on accounts/deposits (dLien: where Auto = n, or acno and depositnumber).
CREATE TABLE Lien (
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  notingdate datetime,
  effectivedate datetime,
  amount money,
  remark varchar(255),
  Indicator smallint,
  Lienforaccount numeric(18,0),
  Notingopr int,
  Notingspr int,
  Canceldate datetime,
  Cancelremark varchar(255),
  Cancelopr int,
  Cancelspr int,
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  Authorised smallint,
  CorrectionOpr int,
  CorrectionSpr int,
  NotingPattern varchar(20),
  NotingSubPattern varchar(20),
  NotingCharges money,
  crIntAcNo1 numeric(18,0),
  crIntAcNo2 numeric(18,0),
  crIntAcNo3 numeric(18,0),
  crIntAcNo4 numeric(18,0),
  crIntAcNo5 numeric(18,0),
  Per1 decimal(9,4),
  Per2 decimal(9,4),
  Per3 decimal(9,4),
  Per4 decimal(9,4),
  Per5 decimal(9,4),
  IntFromLien smallint,
  Auto int NOT NULL,
  Referancenumber smallint,
  PRIMARY KEY (Auto)
)
GO

-- Stop-payment instructions on cheques (dStopPayment: where auto = n).
CREATE TABLE StopPayment (
  BranchCode int,
  Acno numeric(18,0),
  ChequeAlpha varchar(10),
  ChequeNumber int,
  Pages smallint,
  InstructionDate datetime,
  StoppayDate datetime,
  StoppayTime datetime,
  Amount money,
  Favouring varchar(100),
  PaidInd varchar(10),
  Status smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  ReversalDate datetime,
  ReversalTime datetime,
  ReversalOperator int,
  ReversalSupervisor int,
  StopCharges money,
  StopWaiveCharges money,
  RevCharges money,
  RevWaiveCharges money,
  StopPattern varchar(20),
  StopSubPattern varchar(20),
  RevPattern varchar(20),
  RevSubPattern varchar(20),
  StopPayRemarks varchar(255),
  SysCalcStopCharges money,
  SysCalcRevCharges money,
  ReversalReason varchar(255),
  Auto int NOT NULL,
  PRIMARY KEY (Auto)
)
GO


-- Sweep link to a term deposit (dTDLink: where Acno = n); read by GetRecord and GetFlexiDetails.
CREATE TABLE TDLink (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  TDLinkAccount numeric(18,0),
  BalanceOver money,
  MinimunPeriod money,
  Autorenewal smallint,
  FDOn smallint,
  PeriodDaysForFD smallint,
  PeriodMonthsForFD smallint,
  AmountForFD money,
  FlexiOperator smallint,
  FlexiSupervisor smallint,
  FlexiStatus smallint,
  IsFlexiAuthorised smallint,
  FDRatePattern smallint,
  IsNewFDAcOnActive tinyint,
  MinBalForWithdrawal money,
  TdLinkDate datetime,
  TdDeactivateDate datetime,
  PRIMARY KEY (Acno)
)
GO

-- Modes of operation (dOperationMode: where code = n; Accounts.OperationMode); IsPassing reads the Minor flag.
CREATE TABLE OperationMode (
  code smallint NOT NULL,
  descr varchar(50),
  LowerAge smallint,
  HigherAge smallint,
  Joint smallint,
  Minor smallint,
  PRIMARY KEY (code)
)
GO

-- Limits. Loading any account reads them: bAccountMaster.GetRecord -> bLimitAccount.GetLimitDetailsList
-- (sum of amount, drawingpower, stockvalue and the renewal dates of live limits). Key as dLimitAccount.GetRecord.
CREATE TABLE LimitAccount (
  Branchcode int,
  AcNo numeric(18,0) NOT NULL,
  SecurityBaseCode smallint,
  LimitNature smallint,
  SecurityCode smallint,
  CustCrLineNo int,
  PurposeId smallint,
  SchemeId smallint,
  IndustryId smallint,
  Amount money,
  SanctionDate datetime,
  EffectiveDate datetime,
  RenewalDate datetime,
  Margin money,
  DrawingPower money,
  DPEffectiveDate datetime,
  StockValue money,
  FileCode int,
  DocumentType smallint,
  DocumentValue money,
  DocumentDate datetime,
  DocEffectiveDate datetime,
  DocRenewalDate datetime,
  StampAmount money,
  DocDetails varchar(255),
  StockFreq smallint,
  StockEffectiveDate datetime,
  StockRenewalDate datetime,
  InspFreq smallint,
  InspBy varchar(100),
  InspDate datetime,
  InspRenewalDate datetime,
  IsChargesReg smallint,
  RegistrationDate datetime,
  ReceiptRef varchar(50),
  AuthorityNature varchar(100),
  Status smallint,
  Authorised smallint,
  Operator int,
  Supervisor int,
  CorrOpr int,
  CorrSpr int,
  EntryNode int,
  AuthorisationNode int,
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  TodAtInt smallint,
  ResolutionNo varchar(50),
  ResolutionDate datetime,
  ApexBankToCFALetterNo varchar(50),
  ApexBankToCFALetterDate datetime,
  CFAToNabardLetterNo varchar(50),
  CFAToNabardLetterDate datetime,
  ReviewFreq smallint,
  ReviewDate datetime,
  NextReviewDate datetime,
  CorrectionID int,
  countrycode int,
  ProcessingChgPer decimal(9,4),
  ProcessingChgAmt money,
  ProcessingChgAcNo numeric(18,0),
  LimitNumber smallint NOT NULL,
  PRIMARY KEY (AcNo, LimitNumber)
)
GO

-- Deposits. Loading any account reads them: dAccountMaster.GetFlexiDetails sums the deposits of the
-- linked TD account. Key as dDepositmaster (where Acno = n and DepositNumber = d).
CREATE TABLE DepositMaster (
  BranchCode int,
  Status smallint,
  Acno numeric(18,0) NOT NULL,
  DepositNumber smallint NOT NULL,
  Scheme smallint,
  ReceiptNumber varchar(50),
  DepositAmount money,
  DepositDate datetime,
  DepositSource smallint,
  PeriodMonth smallint,
  PeriodDays smallint,
  Dicgcfees smallint,
  ITCode smallint,
  Country smallint,
  FEAmount money,
  FERate decimal(9,4),
  FECurrency smallint,
  PartWithdrawalTotal smallint,
  PartWithdrawal money,
  PartWithdrawalDue money,
  PartWithdrawalPaid money,
  PartWithdrawalTax money,
  PartWithdrawalDate datetime,
  PartWithrawalMaturity money,
  InterestIndicator smallint,
  InterestPattern smallint,
  InterestRate decimal(9,4),
  InterestFrequency smallint,
  InterestAmount money,
  InterestProvision money,
  InterestPaid money,
  ProvisionDate datetime,
  ProvisionDueDate datetime,
  InterestPaidDate datetime,
  InterestReference smallint,
  MaturityAmount money,
  MaturityDate datetime,
  InstallmentFrequency smallint,
  InstallmentAmount money,
  DueInstallament smallint,
  PaidInstallment smallint,
  InstallmentPaidDate datetime,
  InstallmentDueDate datetime,
  PenalPattern smallint,
  PenalAmount money,
  OverDueDate datetime,
  ClosingAmount money,
  ClosingDate datetime,
  ClosingSource smallint,
  FERateClosing decimal(9,4),
  PaymentMode smallint,
  Agent int,
  TDS smallint,
  CummulativeTax money,
  YearlyTax money,
  FiscalAmount money,
  ExcessInterest money,
  MaturityProvision money,
  Product money,
  AccumulateInterest money,
  TdsMaturity money,
  MaturityProvDate datetime,
  OriginalDepoDate datetime,
  OriginalReceiptNo varchar(50),
  DateOfDeposit datetime,
  RenewalDate datetime,
  NoOfRenewal smallint,
  TotalRenewal smallint,
  SBLinkBranchCode int,
  SBLinkAccount numeric(18,0),
  FirstDeposit money,
  RDtoFDLinkBranchCode int,
  RDtoFDLinkAccount numeric(18,0),
  ByOldRate decimal(9,4),
  IntFrequency smallint,
  FDRprinted smallint,
  FDRinCostody smallint,
  Lien smallint,
  LienReference smallint,
  InterestPayment smallint,
  ReceiptPrintCnt smallint,
  LastPrintDate datetime,
  IsFwdChqIssued tinyint,
  InterestCreditToAccount numeric(18,0),
  MaturityCrAcNo numeric(18,0),
  TDSFromAcNo numeric(18,0),
  RenewInstruction smallint,
  RenewalPeriodDays smallint,
  RenewalPeriodMonth smallint,
  RenewWithInterest smallint,
  EnticipatedInterest money,
  EnticipatedTDS money,
  ReceiptInCustody tinyint,
  CustodyDate datetime,
  CustodyRemarks varchar(100),
  CustodyOperator smallint,
  CustodySupervisor smallint,
  IsCustodyAuthorised tinyint,
  CustodyRevokeDate datetime,
  CustodyRevokeOperator smallint,
  CustodyRevokeSupervisor smallint,
  IsCustodyRevokeAuthorised tinyint,
  RevokeNode int,
  CustodyNode int,
  OldAcNo numeric(18,0),
  OldDepositNumber smallint,
  ExtConvRenInd tinyint,
  TDSReceived money,
  PrematureRate decimal(9,4),
  PrematureAmount money,
  IntThroughECS smallint,
  ECSRefAuto int,
  FDODActivated smallint,
  TDSRecoverable money,
  RepoRateReq smallint,
  RepoPattern smallint,
  RepoRate decimal(9,4),
  ToSpreadRate decimal(9,4),
  Margin money,
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  TenderDepositName varchar(100),
  PRIMARY KEY (Acno, DepositNumber)
)
GO

-- Frozen parts of a limit, subtracted from drawing power in GetLimitDetailsList (dFrozenLimit: where auto = n).
CREATE TABLE FrozenLimit (
  BranchCode int,
  Acno numeric(18,0),
  LimitNo smallint,
  FrozenFrom datetime,
  FrozenUpto datetime,
  FrozenAmount money,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  AuthoDate datetime,
  Authorised smallint,
  Status smallint,
  Auto int NOT NULL,
  PRIMARY KEY (Auto)
)
GO

-- Insurance on securities, summed in GetLimitDetailsList (dInsuranceMaster: acno, limitno, securitysrno).
CREATE TABLE InsuranceMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  LimitNo smallint NOT NULL,
  SecurityCode smallint NOT NULL,
  SecuritySrNo smallint NOT NULL,
  PolicyNo varchar(50),
  InsCompCode smallint,
  AgentCode varchar(20),
  InsuranceDate datetime,
  RenewalDate datetime,
  InsuranceAmount money,
  CreatedOn datetime,
  ModifiedOn datetime,
  Status smallint,
  Operator int,
  Supervisor int,
  Flag smallint,
  DummyNode smallint,
  CustNo int,
  CustSecLineNo int,
  PRIMARY KEY (Acno, LimitNo, SecurityCode, SecuritySrNo)
)
GO

-- Risk review parameters per currency and base type, read when an account is passed
-- (bAccounts.Pass -> InsertIntoRiskCategoryHistory; no row means no risk history). AutoNo is left to the server.
CREATE TABLE RiskCategoryParameters (
  AutoNo int IDENTITY(1,1) NOT NULL,
  CurrencyCode varchar(10),
  BaseType int,
  DrLowRiskAmount money,
  DrMediumRiskAmount money,
  DrHighRiskAmount money,
  CrLowRiskAmount money,
  CrMediumRiskAmount money,
  CrHighRiskAmount money,
  LowReviewMonths int,
  MediumReviewMonths int,
  HighReviewMonths int,
  Operator int,
  PRIMARY KEY (AutoNo)
)
GO

-- Outward RTGS/NEFT, as far as loading an account reads it: unauthorised outward amounts
-- count in the shadow debit (dAccountMaster.GetShadowBalances).
CREATE TABLE RTGSOutTransactions (
  Auto int NOT NULL,
  BranchCode int,
  DrAcNo numeric(18,0),
  TransAmount money,
  Status smallint,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO

-- Read with the bank's drawing-power settings (dBankParameters.GetDPChekingDetails).
ALTER TABLE BankParameters ADD DPChkStockRenewal tinyint
GO

-- Charges per branch grade and account type (bBrGradeAcTypeCharges; read when an account is passed,
-- dChargeCalc.GetAcNoBrGradeAcTypeChg, for its opening charge).
CREATE TABLE BrGradeAcTypeCharges (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchGrade varchar(10),
  AcType smallint,
  ChargesNo smallint,
  CurrencyCode varchar(10),
  PatternNo int,
  DefPatternNo int,
  Frequency smallint,
  LastApplDate datetime,
  AppliedUpToDt datetime,
  PLAcNo numeric(18,0),
  Operator int,
  Supervisor int,
  IsAuthorised smallint,
  AuthorisationDate datetime,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO

-- Charge sub-patterns (bChargesSubPattern; dChargeCalc.GetPatSubPatTypeRule reads one for the
-- stop-payment charge when a stop is entered).
CREATE TABLE ChargesSubPattern (
  Auto smallint,
  PatternNo varchar(20) NOT NULL,
  SubPatternNo varchar(20) NOT NULL,
  Description varchar(100),
  Period smallint,
  RoundOff money,
  ApplyAmtType smallint,
  BaseType smallint,
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  AuthorisationDate datetime,
  Status tinyint,
  Exempted tinyint,
  PRIMARY KEY (PatternNo, SubPatternNo)
)
GO


-- Insurance of a limit's securities (bInsuranceDetails; dInsuranceDetails: where Acno, LimitNumber,
-- SecurityCode and SecuritySrNo). Loading an account master reads its earliest renewal date.
CREATE TABLE InsuranceDetails (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  LimitNumber smallint NOT NULL,
  SecurityCode smallint NOT NULL,
  SecuritySrNo smallint NOT NULL,
  PolicyNo varchar(50),
  InsCompCode smallint,
  AgentCode varchar(20),
  InsuranceDate datetime,
  RenewalDate datetime,
  InsuranceAmount money,
  InsPremiumAmount money,
  InsuranceBy smallint,
  OldSrNo smallint,
  OldPolicyNo varchar(50),
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  Status smallint,
  Operator int,
  Supervisor int,
  PRIMARY KEY (Acno, LimitNumber, SecurityCode, SecuritySrNo)
)
GO
-- Starting rows.
-- Field catalogue of AccountMaster under its tableList code 3 (09_startdata.sql), FieldNumber = column
-- position as dChangeHistory.GenerateTableFieldsList numbers it: bChangeHistory.AddChanges looks up
-- TableNumber/FieldNumber here when bAccountMaster logs a change of the account master.
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (3, 0, 'BranchCode', 0, 'BranchCode', 'AccountMaster', 1),
  (3, 1, 'Acno', 0, 'Acno', 'AccountMaster', 1),
  (3, 2, 'InterestIndCr', 0, 'InterestIndCr', 'AccountMaster', 1),
  (3, 3, 'InterestIndDr', 0, 'InterestIndDr', 'AccountMaster', 1),
  (3, 4, 'InterestIndPenal', 0, 'InterestIndPenal', 'AccountMaster', 1),
  (3, 5, 'CrInterest', 0, 'CrInterest', 'AccountMaster', 1),
  (3, 6, 'CrInterestApplDate', 0, 'CrInterestApplDate', 'AccountMaster', 1),
  (3, 7, 'DrInterest', 0, 'DrInterest', 'AccountMaster', 1),
  (3, 8, 'DrInterestApplDate', 0, 'DrInterestApplDate', 'AccountMaster', 1),
  (3, 9, 'PenalInterest', 0, 'PenalInterest', 'AccountMaster', 1),
  (3, 10, 'PenalAccumulatedInt', 0, 'PenalAccumulatedInt', 'AccountMaster', 1),
  (3, 11, 'AgClgInterest', 0, 'AgClgInterest', 'AccountMaster', 1),
  (3, 12, 'AgClgInterestApplDate', 0, 'AgClgInterestApplDate', 'AccountMaster', 1),
  (3, 13, 'AccumulatedInt', 0, 'AccumulatedInt', 'AccountMaster', 1),
  (3, 14, 'InterestInd7', 0, 'InterestInd7', 'AccountMaster', 1),
  (3, 15, 'NPAInterest', 0, 'NPAInterest', 'AccountMaster', 1),
  (3, 16, 'PendingClg', 0, 'PendingClg', 'AccountMaster', 1),
  (3, 17, 'DraftClg', 0, 'DraftClg', 'AccountMaster', 1),
  (3, 18, 'ClearBalance', 0, 'ClearBalance', 'AccountMaster', 1),
  (3, 19, 'LastOperationDate', 0, 'LastOperationDate', 'AccountMaster', 1),
  (3, 20, 'MonthMinBal', 0, 'MonthMinBal', 'AccountMaster', 1),
  (3, 21, 'FreezingAmount', 0, 'FreezingAmount', 'AccountMaster', 1),
  (3, 22, 'FiscalAmount', 0, 'FiscalAmount', 'AccountMaster', 1),
  (3, 23, 'PenalForcible', 0, 'PenalForcible', 'AccountMaster', 1),
  (3, 24, 'PenalOnNPA', 0, 'PenalOnNPA', 'AccountMaster', 1),
  (3, 25, 'PenalApply', 0, 'PenalApply', 'AccountMaster', 1),
  (3, 26, 'ClosingCharges', 0, 'ClosingCharges', 'AccountMaster', 1),
  (3, 27, 'ChequeBookIssueCharges', 0, 'ChequeBookIssueCharges', 'AccountMaster', 1),
  (3, 28, 'StopPaymentCharges', 0, 'StopPaymentCharges', 'AccountMaster', 1),
  (3, 29, 'StatementCharges', 0, 'StatementCharges', 'AccountMaster', 1),
  (3, 30, 'ClgReturnCharges', 0, 'ClgReturnCharges', 'AccountMaster', 1),
  (3, 31, 'DDIssueCharges', 0, 'DDIssueCharges', 'AccountMaster', 1),
  (3, 32, 'BCIssueCharges', 0, 'BCIssueCharges', 'AccountMaster', 1),
  (3, 33, 'OCCCharges', 0, 'OCCCharges', 'AccountMaster', 1),
  (3, 34, 'OBCCharges', 0, 'OBCCharges', 'AccountMaster', 1),
  (3, 35, 'FolioCharges', 0, 'FolioCharges', 'AccountMaster', 1),
  (3, 36, 'CrTurnOver', 0, 'CrTurnOver', 'AccountMaster', 1),
  (3, 37, 'DrTurnOver', 0, 'DrTurnOver', 'AccountMaster', 1),
  (3, 38, 'MaxCr', 0, 'MaxCr', 'AccountMaster', 1),
  (3, 39, 'MaxDr', 0, 'MaxDr', 'AccountMaster', 1),
  (3, 40, 'MinCr', 0, 'MinCr', 'AccountMaster', 1),
  (3, 41, 'MinDr', 0, 'MinDr', 'AccountMaster', 1),
  (3, 42, 'Average', 0, 'Average', 'AccountMaster', 1),
  (3, 43, 'WithBalLimit', 0, 'WithBalLimit', 'AccountMaster', 1),
  (3, 44, 'Premium', 0, 'Premium', 'AccountMaster', 1),
  (3, 45, 'PLR', 0, 'PLR', 'AccountMaster', 1),
  (3, 46, 'NPAAmount', 0, 'NPAAmount', 'AccountMaster', 1),
  (3, 47, 'NPACode', 0, 'NPACode', 'AccountMaster', 1),
  (3, 48, 'NPADate', 0, 'NPADate', 'AccountMaster', 1),
  (3, 49, 'Charges', 0, 'Charges', 'AccountMaster', 1),
  (3, 50, 'Joint', 0, 'Joint', 'AccountMaster', 1),
  (3, 51, 'UnrecoverCharg', 0, 'UnrecoverCharg', 'AccountMaster', 1),
  (3, 52, 'SilentInterest', 0, 'SilentInterest', 'AccountMaster', 1),
  (3, 53, 'SignatoriesMemo', 0, 'SignatoriesMemo', 'AccountMaster', 1),
  (3, 54, 'IntGracePrd', 0, 'IntGracePrd', 'AccountMaster', 1),
  (3, 55, 'DrServiceChgAcno', 0, 'DrServiceChgAcno', 'AccountMaster', 1),
  (3, 56, 'IntCalcStDate', 0, 'IntCalcStDate', 'AccountMaster', 1),
  (3, 57, 'IntCrToOwnAc', 0, 'IntCrToOwnAc', 'AccountMaster', 1),
  (3, 58, 'IntDrToOwnAc', 0, 'IntDrToOwnAc', 'AccountMaster', 1),
  (3, 59, 'TrnThruABB', 0, 'TrnThruABB', 'AccountMaster', 1),
  (3, 60, 'TrnThruNet', 0, 'TrnThruNet', 'AccountMaster', 1),
  (3, 61, 'IntroducerAcno', 0, 'IntroducerAcno', 'AccountMaster', 1),
  (3, 62, 'IntroducerName', 0, 'IntroducerName', 'AccountMaster', 1),
  (3, 63, 'IntCrToOtherAc', 0, 'IntCrToOtherAc', 'AccountMaster', 1),
  (3, 64, 'IntDrToOtherAc', 0, 'IntDrToOtherAc', 'AccountMaster', 1),
  (3, 65, 'Death', 0, 'Death', 'AccountMaster', 1),
  (3, 66, 'Insolvent', 0, 'Insolvent', 'AccountMaster', 1),
  (3, 67, 'CrPattern', 0, 'CrPattern', 'AccountMaster', 1),
  (3, 68, 'LimitPenalPattern', 0, 'LimitPenalPattern', 'AccountMaster', 1),
  (3, 69, 'DocPenalPattern', 0, 'DocPenalPattern', 'AccountMaster', 1),
  (3, 70, 'StockPenalPattern', 0, 'StockPenalPattern', 'AccountMaster', 1),
  (3, 71, 'InsPenalPattern', 0, 'InsPenalPattern', 'AccountMaster', 1),
  (3, 72, 'QISPenalPattern', 0, 'QISPenalPattern', 'AccountMaster', 1),
  (3, 73, 'PenalOnLimitRen', 0, 'PenalOnLimitRen', 'AccountMaster', 1),
  (3, 74, 'PenalOnDocRen', 0, 'PenalOnDocRen', 'AccountMaster', 1),
  (3, 75, 'PenalOnStockRen', 0, 'PenalOnStockRen', 'AccountMaster', 1),
  (3, 76, 'PenalOnQISRen', 0, 'PenalOnQISRen', 'AccountMaster', 1),
  (3, 77, 'PenalOnInsuranceRen', 0, 'PenalOnInsuranceRen', 'AccountMaster', 1),
  (3, 78, 'QISApplicable', 0, 'QISApplicable', 'AccountMaster', 1),
  (3, 79, 'QISFrequency', 0, 'QISFrequency', 'AccountMaster', 1),
  (3, 80, 'FLDSIQAccumulatedInt', 0, 'FLDSIQAccumulatedInt', 'AccountMaster', 1),
  (3, 81, 'InterestIndFLDSIQ', 0, 'InterestIndFLDSIQ', 'AccountMaster', 1),
  (3, 82, 'FLDSIQInterest', 0, 'FLDSIQInterest', 'AccountMaster', 1),
  (3, 83, 'TaxOnCrInt', 0, 'TaxOnCrInt', 'AccountMaster', 1),
  (3, 84, 'TaxOnDrInt', 0, 'TaxOnDrInt', 'AccountMaster', 1),
  (3, 85, 'IntFromDate', 0, 'IntFromDate', 'AccountMaster', 1),
  (3, 86, 'IntToDate', 0, 'IntToDate', 'AccountMaster', 1),
  (3, 87, 'IsOverDrawnAfterIntAppl', 0, 'IsOverDrawnAfterIntAppl', 'AccountMaster', 1),
  (3, 88, 'IsOverDrawnBeforeIntAppl', 0, 'IsOverDrawnBeforeIntAppl', 'AccountMaster', 1),
  (3, 89, 'PLRPattern', 0, 'PLRPattern', 'AccountMaster', 1),
  (3, 90, 'PLRRate', 0, 'PLRRate', 'AccountMaster', 1),
  (3, 91, 'PLRMarginRate', 0, 'PLRMarginRate', 'AccountMaster', 1),
  (3, 92, 'minSpreadRate', 0, 'minSpreadRate', 'AccountMaster', 1),
  (3, 93, 'maxSpreadRate', 0, 'maxSpreadRate', 'AccountMaster', 1),
  (3, 94, 'MonthForFixedRate', 0, 'MonthForFixedRate', 'AccountMaster', 1),
  (3, 95, 'ratetype', 0, 'ratetype', 'AccountMaster', 1),
  (3, 96, 'loantenure', 0, 'loantenure', 'AccountMaster', 1),
  (3, 97, 'FixedFlaotPatterncode', 0, 'FixedFlaotPatterncode', 'AccountMaster', 1),
  (3, 98, 'ClosingPeriodChg', 0, 'ClosingPeriodChg', 'AccountMaster', 1),
  (3, 99, 'CallBackStatus', 0, 'CallBackStatus', 'AccountMaster', 1),
  (3, 100, 'LastChgApplDate', 0, 'LastChgApplDate', 'AccountMaster', 1),
  (3, 101, 'NPA', 0, 'NPA', 'AccountMaster', 1),
  (3, 102, 'LastNPACalDate', 0, 'LastNPACalDate', 'AccountMaster', 1),
  (3, 103, 'TODDate', 0, 'TODDate', 'AccountMaster', 1),
  (3, 104, 'LastNPAProvRevDate', 0, 'LastNPAProvRevDate', 'AccountMaster', 1),
  (3, 105, 'NoOfUnitsEarned', 0, 'NoOfUnitsEarned', 'AccountMaster', 1),
  (3, 106, 'PPFAgentCode', 0, 'PPFAgentCode', 'AccountMaster', 1),
  (3, 107, 'CrCashTurnOver', 0, 'CrCashTurnOver', 'AccountMaster', 1),
  (3, 108, 'DrCashTurnOver', 0, 'DrCashTurnOver', 'AccountMaster', 1),
  (3, 109, 'AgainstClgLimit', 0, 'AgainstClgLimit', 'AccountMaster', 1),
  (3, 110, 'DailyWithLimit', 0, 'DailyWithLimit', 'AccountMaster', 1),
  (3, 111, 'WeeklyWithLimit', 0, 'WeeklyWithLimit', 'AccountMaster', 1),
  (3, 112, 'WeeklyDrTurnOver', 0, 'WeeklyDrTurnOver', 'AccountMaster', 1),
  (3, 113, 'PenalInterestInd7', 0, 'PenalInterestInd7', 'AccountMaster', 1),
  (3, 114, 'PenalOnPrn', 0, 'PenalOnPrn', 'AccountMaster', 1),
  (3, 115, 'PenalOnInt', 0, 'PenalOnInt', 'AccountMaster', 1),
  (3, 116, 'InsuranceChg', 0, 'InsuranceChg', 'AccountMaster', 1),
  (3, 117, 'NPAProjectedCode', 0, 'NPAProjectedCode', 'AccountMaster', 1),
  (3, 118, 'SourceOfFund', 0, 'SourceOfFund', 'AccountMaster', 1),
  (3, 119, 'OtherSource', 0, 'OtherSource', 'AccountMaster', 1),
  (3, 120, 'PurposeOfAc', 0, 'PurposeOfAc', 'AccountMaster', 1),
  (3, 121, 'Riskcategory', 0, 'Riskcategory', 'AccountMaster', 1),
  (3, 122, 'openby', 0, 'openby', 'AccountMaster', 1),
  (3, 123, 'LetterReceived', 0, 'LetterReceived', 'AccountMaster', 1),
  (3, 124, 'NPASubCode', 0, 'NPASubCode', 'AccountMaster', 1),
  (3, 125, 'DrQtrCashTurnOver', 0, 'DrQtrCashTurnOver', 'AccountMaster', 1),
  (3, 126, 'CrQtrCashTurnOver', 0, 'CrQtrCashTurnOver', 'AccountMaster', 1),
  (3, 127, 'RiskcategoryType', 0, 'RiskcategoryType', 'AccountMaster', 1),
  (3, 128, 'RiskCategoryTypeTran', 0, 'RiskCategoryTypeTran', 'AccountMaster', 1),
  (3, 129, 'RiskCategoryTran', 0, 'RiskCategoryTran', 'AccountMaster', 1),
  (3, 130, 'AgainstClgLmtRenewDate', 0, 'AgainstClgLmtRenewDate', 'AccountMaster', 1),
  (3, 131, 'revInterestInd7', 0, 'revInterestInd7', 'AccountMaster', 1),
  (3, 132, 'CrMonthlyTurnOver', 0, 'CrMonthlyTurnOver', 'AccountMaster', 1),
  (3, 133, 'DrMonthlyTurnOver', 0, 'DrMonthlyTurnOver', 'AccountMaster', 1),
  (3, 134, 'RiskCategoryCr', 0, 'RiskCategoryCr', 'AccountMaster', 1),
  (3, 135, 'RiskLastReviewDate', 0, 'RiskLastReviewDate', 'AccountMaster', 1),
  (3, 136, 'RiskNextReviewDate', 0, 'RiskNextReviewDate', 'AccountMaster', 1),
  (3, 137, 'PendingCharges', 0, 'PendingCharges', 'AccountMaster', 1),
  (3, 138, 'MoratoriumDrIntRate', 0, 'MoratoriumDrIntRate', 'AccountMaster', 1),
  (3, 139, 'LogNumber', 0, 'LogNumber', 'AccountMaster', 1),
  (3, 140, 'ApplicationNumber', 0, 'ApplicationNumber', 'AccountMaster', 1)
GO

-- Account status names per language, read by the reports and account look-ups beside Accounts.Status
-- (Code, Descr, LangId 'EN-US' or the UI culture); no class keeps them.
IF OBJECT_ID('AccountStatus') IS NULL
CREATE TABLE AccountStatus (
  Code smallint NOT NULL,
  Descr varchar(50),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO

-- An account's number in the books it was migrated from (OldAcno "TYPE-serial"), looked up by the
-- reports, interest and deposit look-ups.
IF OBJECT_ID('AccountMapping') IS NULL
CREATE TABLE AccountMapping (
  Acno numeric(18,0) NOT NULL,
  OldAcno varchar(50),
  PRIMARY KEY (Acno)
)
GO
-- Accounts the statement runs leave out (dAccounts: "acno not in (select acno from accountstmtview)").
IF OBJECT_ID('AccountStmtView') IS NULL
CREATE TABLE AccountStmtView (
  Acno numeric(18,0) NOT NULL,
  PRIMARY KEY (Acno)
)
GO
-- Accounts closed to all users but those listed for them (dAccounts.12 checks both; dUsers saves the
-- allowed users).
IF OBJECT_ID('AccountAccessNotAllowed') IS NULL
CREATE TABLE AccountAccessNotAllowed (
  AcNo numeric(18,0) NOT NULL,
  PRIMARY KEY (AcNo)
)
GO
IF OBJECT_ID('AccountAccessForUsers') IS NULL
CREATE TABLE AccountAccessForUsers (
  AcNo numeric(18,0) NOT NULL,
  UserId int NOT NULL,
  PRIMARY KEY (AcNo, UserId)
)
GO
-- The account directory the look-ups list by account type.
IF OBJECT_ID('AccountDirectory') IS NULL
CREATE TABLE AccountDirectory (
  Acno numeric(18,0) NOT NULL,
  Name varchar(100),
  AcType smallint,
  Status smallint,
  Balance money,
  LinkAccount numeric(18,0),
  PRIMARY KEY (Acno)
)
GO
-- Accounts opened from the mobile channel (dAccounts inserts AcNo with Status 0).
IF OBJECT_ID('AccountOpenFromMobile') IS NULL
CREATE TABLE AccountOpenFromMobile (
  AcNo numeric(18,0) NOT NULL,
  Status smallint,
  PRIMARY KEY (AcNo)
)
GO
-- Why a new account was rejected (dAccounts; Auto numbered by the server).
IF OBJECT_ID('AccountRejectReasons') IS NULL
CREATE TABLE AccountRejectReasons (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  Reason varchar(255),
  Opr int,
  Spr int,
  EntryTime datetime,
  RejectDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Account cards printed (bAccountCardPrintDtl); CardStatus A/R/E = active, reprinted, expired.
IF OBJECT_ID('AccountCardPrintDtl') IS NULL
CREATE TABLE AccountCardPrintDtl (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  CustNo int,
  PrintDateTime datetime,
  Operator int,
  CardStatus varchar(1),
  IssueDate datetime,
  ExpiryDate datetime,
  CorrOpr int,
  CorrTime datetime,
  Remarks varchar(255),
  NewAuto int,
  PRIMARY KEY (Auto)
)
GO
-- Signatories and documents of an account-opening application (bAccountOpeningSignatories,
-- bAccountOpeningDocument: RefAuto = the application).
IF OBJECT_ID('AccountOpeningSignatories') IS NULL
CREATE TABLE AccountOpeningSignatories (
  Auto int NOT NULL,
  RefAuto int,
  Title varchar(10),
  FirstName varchar(100),
  MiddleName varchar(100),
  Surname varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  DateOfBirth datetime,
  CountryCode int,
  StateCode int,
  CityCode int,
  PinCode int,
  EmailAddress varchar(100),
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AccountOpeningDocument') IS NULL
CREATE TABLE AccountOpeningDocument (
  Auto int NOT NULL,
  RefAuto int,
  FileName varchar(255),
  Description varchar(255),
  DocumentType varchar(50),
  Document varbinary(max),
  PRIMARY KEY (Auto)
)
GO
-- The account type an application opens per base type and currency (dAccountOpening).
IF OBJECT_ID('AccountOpeningMapping') IS NULL
CREATE TABLE AccountOpeningMapping (
  BaseType smallint NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  AcType smallint,
  PRIMARY KEY (BaseType, CurrencyCode)
)
GO
-- Accounts opened in bulk per batch (bAcOpenBulkDetails; dAcOpenBulkDetails numbers Auto).
IF OBJECT_ID('AcOpenBulkDetails') IS NULL
CREATE TABLE AcOpenBulkDetails (
  Auto int NOT NULL,
  BatchId int,
  BranchCode int,
  AcNo numeric(18,0),
  CustomerNumber int,
  CustomerName varchar(100),
  OpeningDate datetime,
  SaveStatus varchar(100),
  PRIMARY KEY (Auto)
)
GO

-- Account-opening applications of businesses (bAccountOpening; Auto given by the client), reviewed and
-- authorised before the customer and accounts are opened (CustNo, AcNoList).
IF OBJECT_ID('AccountOpening') IS NULL
CREATE TABLE AccountOpening (
  Auto int NOT NULL,
  Name varchar(255),
  TaxID varchar(255),
  TradeName varchar(255),
  OwnershipType varchar(255),
  Address1 varchar(255),
  Address2 varchar(255),
  Address3 varchar(255),
  CountryCode int,
  StateCode int,
  CityCode int,
  PinCode bigint,
  BusinessPhone varchar(255),
  FAX varchar(255),
  Website varchar(255),
  PrimaryBusinessContact varchar(255),
  PrimaryContactPhone varchar(255),
  PrimaryContactPhoneExt varchar(255),
  PrimaryContactEmail varchar(255),
  PrimaryContactDateOfBirth datetime,
  TypeOfBusiness varchar(255),
  NumberOfEmployees bigint,
  EstimatedAnnualRevenue money,
  Principle1 varchar(255),
  Principle1PassportNo varchar(255),
  Principle2 varchar(255),
  Principle2PassportNo varchar(255),
  BusinessTreasury smallint,
  InstitutionalTreasury smallint,
  EFunds smallint,
  TotalCashManager smallint,
  BusinessMoneyMarket smallint,
  BusinessTimeDeposit smallint,
  LetterOfCreditGuarantee smallint,
  TotalBanking smallint,
  TotalCard smallint,
  TotalInsurance smallint,
  TotalWealth smallint,
  BlueCard smallint,
  BlueCardPinNo varchar(255),
  CardIssueToMembers smallint,
  NoOfCardsIssueToMembers int,
  OrderOfChecks smallint,
  MarketingCode varchar(255),
  BrokerCode varchar(255),
  NumberOfSigners smallint,
  RegisteredAddress1 varchar(255),
  RegisteredAddress2 varchar(255),
  RegisteredAddress3 varchar(255),
  RegisteredCountryCode int,
  RegisteredStateCode int,
  RegisteredCityCode int,
  RegisteredPinCode bigint,
  Solicitors varchar(255),
  Accountants varchar(255),
  NatureOfBusiness varchar(255),
  TreasuryAccount varchar(255),
  TreasuryAccountOther varchar(255),
  CurrentAccount varchar(255),
  CurrentAccountOther varchar(255),
  SavingsAccount varchar(255),
  SavingsAccountOther varchar(255),
  BullionAccount varchar(255),
  BullionAccountOther varchar(255),
  MerchantAccount varchar(255),
  MerchantAccountOther varchar(255),
  NumberOfPartners smallint,
  AnnualTurnover money,
  MonthPayintoyourAccount money,
  NextFinancialYearEnd datetime,
  FuturePaymentMode varchar(255),
  SourceOfFund varchar(255),
  SourceOfFundOther varchar(255),
  AccessCode varchar(255),
  EntryTime datetime,
  ClientIP varchar(255),
  MacAuto int,
  AppServerName varchar(255),
  ReviewStatus smallint,
  ReviewRemarks varchar(255),
  ReviewOpr int,
  ReviewDate datetime,
  ReviewTime datetime,
  ReviewNode int,
  BranchCode int,
  AuthoriseRemarks varchar(255),
  AuthoriseOpr int,
  AuthoriseDate datetime,
  AuthoriseTime datetime,
  AuthoriseNode int,
  CustNo int,
  AcNoList varchar(255),
  RegionCode smallint,
  PRIMARY KEY (Auto)
)
GO

-- Credits waiting for authorisation on an account, added to its funds with ShadowDr taken off (DTalDd).
ALTER TABLE AccountMaster ADD ShadowCr money
GO

-- Charges applied on accounts with a zero balance (dChgAppAcWithZeroBal).
CREATE TABLE CHGAPPACWITHZEROBAL (
  Auto int NOT NULL, Acno numeric(18,0), ChargesAmount money, ChargesNo smallint, ChargesPattern int,
  ChargesApplyDate datetime, Opr smallint, EntryNode int, EntryDate datetime, PRIMARY KEY (Auto)
)
GO

-- Photo and signature of a power-of-attorney holder (bPowerOfAttorneyPhotoSign).
CREATE TABLE PowerOfAttorneyPhotoSign (
  Auto int NOT NULL,
  Branchcode int,
  PowerOfAttorneyAuto int,
  Photo image,
  Sign image,
  OldPhoto image,
  OldSign image,
  Opr int,
  Spr int,
  EntryDate datetime,
  EntryNode int,
  AuthoDate datetime,
  AuthoNode int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Witnesses to a nomination (dNomineeWitness numbers Auto per branch).
CREATE TABLE NomineeWitness (
  Auto int NOT NULL,
  BranchCode int NOT NULL,
  AcNo numeric(18,0),
  Name varchar(100),
  Address1 varchar(100),
  PhoneNo varchar(20),
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  Status smallint,
  PRIMARY KEY (BranchCode, Auto)
)
GO
-- Modes of operation are a statistics master too: the reports and bStatistics take them per language.
ALTER TABLE OperationMode ADD LangId varchar(10)
GO
-- TD link rows of an account taken off (dTDLink copies the TDLink row, all its columns, in TDLink's order).
CREATE TABLE TDLinkDeActivate (
  BranchCode int,
  Acno numeric(18,0),
  TDLinkAccount numeric(18,0),
  BalanceOver money,
  MinimunPeriod money,
  Autorenewal smallint,
  FDOn smallint,
  PeriodDaysForFD smallint,
  PeriodMonthsForFD smallint,
  AmountForFD money,
  FlexiOperator smallint,
  FlexiSupervisor smallint,
  FlexiStatus smallint,
  IsFlexiAuthorised smallint,
  FDRatePattern smallint,
  IsNewFDAcOnActive tinyint,
  MinBalForWithdrawal money,
  TdLinkDate datetime,
  TdDeactivateDate datetime
)
GO

-- Balances brought over from the bank's former system, checked against the opened accounts
-- (dLegacyBalance).
CREATE TABLE LegacyBalance (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  AcNo numeric(18,0),
  BalanceDate datetime,
  Balance money,
  SystemBalance money,
  LastTrnDate datetime,
  Name smallint,
  JointGuardian smallint,
  Photo smallint,
  Signature smallint,
  PhotoSign smallint,
  Freez smallint,
  AcClose smallint,
  Particulars varchar(200),
  Particulars1 varchar(200),
  EntryDate datetime,
  EntryTime datetime,
  EntryNode int,
  Opr int,
  Spr int,
  AuthoDateTime datetime,
  AuthoNode int,
  Authorised int,
  PRIMARY KEY (Auto)
)
GO
-- Guardians named on an account or on one of its deposits (bGuardian through dGuardian, saved through
-- UpdateDataTable, GetRecord selects by branch and Auto; ClsReport1.getGuardian). Loads before 25_closure.sql's
-- one-column stand-in of it.
IF OBJECT_ID('Guardian') IS NULL
CREATE TABLE Guardian (
  Auto int NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  Name varchar(100),
  DepositNumber smallint,
  PRIMARY KEY (BranchCode, Auto)
)
GO
