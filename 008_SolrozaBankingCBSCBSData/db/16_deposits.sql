-- Stand-in for SQL Server (not the real server): term deposit tables, T-SQL as SQL Server would hold them.
-- FD interest rate patterns. GetInterestRate reads the slabs by column position: 7 + 5*(n-1) = Dayn, then
-- Monthn, operatorn, RegularRaten, PrematureRaten, so the column order below is the code's.
CREATE TABLE FDInterestRate (
  Auto int NOT NULL,
  PatternNumber smallint,
  RatePenalPattern smallint,
  EffectiveDate datetime,
  ExpiryDate datetime,
  UpToLimit money,
  Operator varchar(5),
  Day1 smallint,
  Month1 smallint,
  operator1 varchar(5),
  RegularRate1 decimal(9,4),
  PrematureRate1 decimal(9,4),
  Day2 smallint,
  Month2 smallint,
  operator2 varchar(5),
  RegularRate2 decimal(9,4),
  PrematureRate2 decimal(9,4),
  Day3 smallint,
  Month3 smallint,
  operator3 varchar(5),
  RegularRate3 decimal(9,4),
  PrematureRate3 decimal(9,4),
  Day4 smallint,
  Month4 smallint,
  operator4 varchar(5),
  RegularRate4 decimal(9,4),
  PrematureRate4 decimal(9,4),
  Day5 smallint,
  Month5 smallint,
  operator5 varchar(5),
  RegularRate5 decimal(9,4),
  PrematureRate5 decimal(9,4),
  Day6 smallint,
  Month6 smallint,
  operator6 varchar(5),
  RegularRate6 decimal(9,4),
  PrematureRate6 decimal(9,4),
  Day7 smallint,
  Month7 smallint,
  operator7 varchar(5),
  RegularRate7 decimal(9,4),
  PrematureRate7 decimal(9,4),
  Day8 smallint,
  Month8 smallint,
  operator8 varchar(5),
  RegularRate8 decimal(9,4),
  PrematureRate8 decimal(9,4),
  Day9 smallint,
  Month9 smallint,
  operator9 varchar(5),
  RegularRate9 decimal(9,4),
  PrematureRate9 decimal(9,4),
  Day10 smallint,
  Month10 smallint,
  operator10 varchar(5),
  RegularRate10 decimal(9,4),
  PrematureRate10 decimal(9,4),
  Day11 smallint,
  Month11 smallint,
  operator11 varchar(5),
  RegularRate11 decimal(9,4),
  PrematureRate11 decimal(9,4),
  Day12 smallint,
  Month12 smallint,
  operator12 varchar(5),
  RegularRate12 decimal(9,4),
  PrematureRate12 decimal(9,4),
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag int,
  PRIMARY KEY (Auto)
)
GO

-- Starting row: the FD account type the code only reads (no class inserts an AccountType row): type 20,
-- BaseType 6 (term deposit, as the code compares it), scheme nature F (fixed: the interest run reads it), 1 to 120 months, amounts in
-- multiples of 100; non-cumulative (2: the interest run provisions it), its provision credited to the interest
-- payable head 9999001001602 against the interest paid head 9999001001603 (heads of 09_startdata.sql).
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, SchemeNature, DepositPeriodUnit, MinimumPeriod, MaximumPeriod,
  MinimumAmount, MaximumAmount, MultipleOfAmount, CalculateMaturityAmount, CummulativeNoncummulative, InterestPayableAccount, InterestPaidAccount) VALUES
  (20, 'INR', 6, 'FIXED DEPOSIT', 'FD', 'F', 'M', 1, 120, 1000, 10000000, 100, 1, 2, 9999001001602, 9999001001603)
GO

-- FD receipt stock: one row a series of receipt numbers (Auto numbered by dFDStock.InsertUpdateRecord).
CREATE TABLE FDStock (
  Auto int NOT NULL,
  SchemeAlpha varchar(10),
  Series varchar(10),
  StartingNo int,
  EndingNo int,
  Authorised tinyint,
  Status smallint,
  Operator int,
  Supervisor int,
  EntryDate datetime,
  AuthoDate datetime,
  SeriesOver tinyint,
  SchemeCode smallint,
  PRIMARY KEY (Auto)
)
GO

-- Starting row: the recurring deposit account type 25 (deposits, base type 6 as the code compares deposit
-- accounts with it; scheme nature R: standing instructions and instalments read it), 6 to 120 instalments.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, SchemeNature, DepositPeriodUnit, MinimumPeriod, MaximumPeriod,
  MinimumAmount, MaximumAmount, MultipleOfAmount) VALUES
  (25, 'INR', 6, 'RECURRING DEPOSIT', 'RD', 'R', 'M', 6, 120, 100, 10000000, 10)
GO

-- Fixed/floating deposit rate patterns (bDepositRatePatternFixedFloat).
CREATE TABLE DepositRatePatternFixedFloat (
  Auto int NOT NULL, Code int, Description varchar(100), Month int, Upto1 int, Rate1 decimal(9,4), Upto2 int,
  Rate2 decimal(9,4), Upto3 int, Rate3 decimal(9,4), Upto4 int, Rate4 decimal(9,4), Upto5 int,
  Rate5 decimal(9,4), Upto6 int, Rate6 decimal(9,4), Upto7 int, Rate7 decimal(9,4), Upto8 int,
  Rate8 decimal(9,4), Upto9 int, Rate9 decimal(9,4), Upto10 int, Rate10 decimal(9,4), Month1 smallint,
  month2 smallint, month3 smallint, month4 smallint, month5 smallint, month6 smallint, month7 smallint,
  month8 smallint, month9 smallint, month10 smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
-- Deposits of an account that may be renewed (dDepositmaster.GetDepositRenewableList).
CREATE TABLE DepositRenewList (
  Acno numeric(18,0), DepositNumber smallint, Scheme smallint, Name varchar(100), DepositDate datetime,
  DepositAmount money, MaturityDate datetime, MaturityAmount money, Status smallint, InterestAmount money,
  InterestPaid money, ReceiptNumber varchar(50)
)
GO

-- Monthly contributions of a pension-linked deposit (bFdInterest reads bonus rate and withdrawals per month).
CREATE TABLE PELContribution (
  Acno numeric(18,0),
  PeriodYear int,
  PeriodMonth smallint,
  InstDate datetime,
  BonusRate decimal(9,4),
  NoofWith int
)
GO
-- Minor JPS deposits turned to PEL on majority or excess withdrawal (dDayBegin.ConvertJPSToPEL inserts by
-- position after the server-numbered Auto; authorised through dAuthorisation).
CREATE TABLE MHCJPSToPEL (
  Auto int IDENTITY(1,1) NOT NULL,
  TrnDate datetime,
  JPSAcNo numeric(18,0),
  PELAcNo numeric(18,0),
  JPSBalance money,
  Reason smallint,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Non-resident deposit details reported with a voucher (bTrnNRD), one row a voucher.
CREATE TABLE TrnNRD (
  Auto int,
  DailyAuto int NOT NULL,
  Acno numeric(18,0),
  TrnDate datetime NOT NULL,
  SchemeCode varchar(20),
  NRDACtype varchar(20),
  Category varchar(20),
  MaturityCode varchar(20),
  CountrySwiftCode varchar(10),
  AcCurrencySwiftCode varchar(10),
  RecordType varchar(10),
  Amount money,
  CurrencyCode varchar(10),
  CurrencyAmount money,
  CurrencyRate decimal(9,4),
  Opr int,
  Spr int,
  Authorised tinyint,
  Status tinyint,
  PRIMARY KEY (TrnDate, DailyAuto)
)
GO
-- Renewals, extensions, conversions and closures of a term deposit (bTrnFixedDeposit), numbered by Auto
-- (dTrnFixedDeposit.GetNextAutoNo): every column its FillRs/FillProperties name; 26_dayend.sql's smaller
-- copy is made only where this one is not.
CREATE TABLE TrnFixedDeposit (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  AcNo numeric(18,0),
  DepositNumber smallint,
  OptionType smallint,
  NewPeriodDays int,
  NewPeriodMonths int,
  RenewalAmount money,
  TrnAmount money,
  ExtMaturityAmount money,
  ExtMaturityDate datetime,
  RatePattern int,
  InterestRate decimal(9,4),
  Scheme smallint,
  MaturityAcNo numeric(18,0),
  TDSAcNo numeric(18,0),
  CrIntAcNo numeric(18,0),
  Operator int,
  ExtensionOperator int,
  ExtensionAuthorised tinyint,
  Authorised tinyint,
  ExcessPeriodMonths smallint,
  ExcessPeriodDays smallint,
  TDSAmount money,
  NetPayable money,
  RemainingAmountPayReceive smallint,
  RemainingAmountMode smallint,
  RemainingAmount money,
  TokenID varchar(20),
  RemainingAmountAcno numeric(18,0),
  ChequeNumber int,
  Particulars varchar(255),
  Supervisor int,
  ExtFDRate decimal(9,4),
  ExtensionSupervisor int,
  ExtensionNode smallint,
  ConvSupervisor int,
  ConvOperator int,
  ConvAuthorised smallint,
  ConvNode smallint,
  ConvMaturityAmount money,
  AutoRenewal smallint,
  IntPaymentAcNo numeric(18,0),
  ConvToAcNo numeric(18,0),
  NoOfRenewal smallint,
  TotalRenewal smallint,
  ToDepositNo smallint,
  EffDate datetime,
  RejectCode smallint,
  NewInterestFrequency smallint,
  NewReceiptNumber varchar(30),
  IsFwdChqIssued tinyint,
  RenewalMode smallint,
  AuthorisationNode int,
  RenewToOtherScheme bit,
  RenewAcNo numeric(18,0),
  RenewDepNo int,
  NewAcGenerate bit,
  DailyAuto int,
  DepDtChangeReason varchar(1000),
  ApplyToAllDeposits smallint,
  DiffRate decimal(9,4),
  CashierAuto int,
  InsterstSlabs varchar(1000),
  PRIMARY KEY (Auto)
)
GO


-- Flexi (FLDSIQ) deposit rate patterns per type and period (bFLDSIQPattern through dFLDSIQRatePattern).
CREATE TABLE FLDSIQRatePattern (
  FLDSIQType smallint NOT NULL,
  FLDSIQBaseType smallint,
  StartingDate datetime NOT NULL,
  EndingDate datetime,
  FLDSIQRate decimal(9,4),
  Operator int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (FLDSIQType, StartingDate)
)
GO
-- Deposit rate patterns (a statistics code table: dStatistics, the deposit screens pick a pattern
-- by Applicable, SeniorCitizen and Staff).
CREATE TABLE FDRatePattern (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  Applicable smallint,
  SeniorCitizen smallint,
  Staff smallint,
  PRIMARY KEY (Code, LangId)
)
GO
-- Deposit receipt series sent to a branch and received there (bFDBranchStock / dFDBranchStock).
CREATE TABLE FDBranchStock (
  Auto int NOT NULL,
  FDAuto int,
  BranchCode int,
  SchemeCode int,
  SchemeAlpha varchar(20),
  Series varchar(20),
  StartingNo int,
  EndingNo int,
  LastReceiptNumber bigint,
  SeriesOver smallint,
  DispatchEntryDate datetime,
  DispatchAuthoDate datetime,
  DispatchOpr int,
  DispatchSpr int,
  DispatchAuthorised smallint,
  ReceivedEntryDate datetime,
  ReceivedAuthoDate datetime,
  ReceivedOpr int,
  ReceivedSpr int,
  ReceivedAuthorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Deposit receipts to be printed again (bFDReprint / dFDReprint).
CREATE TABLE FDReprint (
  Auto int IDENTITY(1,1) NOT NULL,
  Acno numeric(18,0),
  DepositNo smallint,
  OldReceiptAlpha varchar(20),
  OldReceiptNo varchar(20),
  NewReceiptAlpha varchar(20),
  NewReceiptNo varchar(20),
  PrintDate datetime,
  ReprintCode smallint,
  Remark varchar(200),
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  Status smallint,
  ReprintFromModule smallint,
  PrintFromNode int,
  DupReceiptChgPattern int,
  DupReceiptCharges money,
  DupReceiptChgMode smallint,
  DupReceiptChgAcNo numeric(18,0),
  CashierAuto int,
  TransactionCode int,
  PRIMARY KEY (Auto)
)
GO
-- Reasons a deposit receipt is printed again (dFDReprintReason).
CREATE TABLE FDReprintReason (
  FDPrintCode smallint NOT NULL,
  FDPrintReason varchar(100),
  Auto int,
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  Status smallint,
  PRIMARY KEY (FDPrintCode)
)
GO
-- Overdraft against deposits: the terms per account type (bTDODCControl / dTDODCCOntrol).
CREATE TABLE FDODControl (
  AcType int NOT NULL,
  CurrencyCode varchar(5),
  BaseType smallint,
  Margin decimal(9,4),
  MinMargin decimal(9,4),
  MaxMargin decimal(9,4),
  BaseIntRate decimal(9,4),
  MinIntRate decimal(9,4),
  MaxIntRate decimal(9,4),
  PrematureIntRate smallint,
  InstType int,
  NoOfInstallments int,
  NextInstAfterMonths int,
  InstDateAsMatDate smallint,
  FinalAdjustment int,
  ODOnOtherFD smallint,
  ODOnGovtSecurity smallint,
  PRIMARY KEY (AcType)
)
GO
-- Interest projected over a deposit's periods with the TDS on it (dTDSRatePattern, bFDInterest).
CREATE TABLE InterestProjection (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  DepositNumber smallint NOT NULL,
  FromDate datetime NOT NULL,
  ToDate datetime,
  StartingDate datetime,
  EndingDate datetime,
  EffectiveDate datetime,
  CreateDate datetime,
  ClearDate datetime,
  InterestRate decimal(9,4),
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  Interest money,
  DueInterest money,
  TDSNo smallint,
  TDSRate decimal(9,4),
  TDSAmount money,
  Remarks varchar(200),
  CorrectionDate datetime,
  CorrectionOperator int,
  CorrectionSupervisor int,
  CorrectionRemark varchar(200),
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Acno, DepositNumber, FromDate)
)
GO
-- Deposit interest the day begin did not apply, with the reason (bFDInterest, by position; clsReport4 prints it).
CREATE TABLE IntNotApplyRec (
  IntApplyDate datetime,
  Acno numeric(18,0),
  DepositNumber smallint,
  Amount money,
  Rate decimal(9,4),
  Reason smallint,
  ReasonDescr varchar(200),
  IntFromDate datetime,
  IntToDate datetime,
  IntAmount money
)
GO
-- A deposit's interest payments laid out by date (bDepositMaster / dFDIntPaySchedule).
CREATE TABLE FDIntPaySchedule (
  Acno numeric(18,0) NOT NULL,
  DepositNumber smallint NOT NULL,
  SerialNo int NOT NULL,
  IntPaymentDate datetime,
  InterestAmount money,
  PRIMARY KEY (Acno, DepositNumber, SerialNo)
)
GO
-- Gifts due on a deposit scheme's deposits and when given (clsReport4 lists them).
CREATE TABLE JPSGiftDetails (
  Acno numeric(18,0),
  DepositNo smallint,
  GiftCalcDate datetime,
  GiftGivenDate datetime,
  Status smallint
)
GO
-- Overdraft limits activated against term deposits, in batches (bFDODActivation through dFDODActivationTable,
-- numbered BatchID/SerialNo and saved through UpdateDataTable; clsReport4.GetFDODActivation, clsReport5,
-- clsReport1). Loads before 25_closure.sql's one-column stand-in of it.
IF OBJECT_ID('FDODActivation') IS NULL
CREATE TABLE FDODActivation (
  BatchID int NOT NULL,
  SerialNo int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  CustNo int,
  BankCrLineNo int,
  LimitNo smallint,
  DepAcno numeric(18,0),
  DepositNo smallint,
  DepAmount money,
  Amount money,
  ActivateAmt money,
  ActivationDate datetime,
  LimitEffectiveDate datetime,
  IntRate decimal(9,4),
  FDODIntRate decimal(9,4),
  IntTypeInd smallint,
  FDODInd smallint,
  LimitNature smallint,
  LienFreezeCode smallint,
  SecurityCode int,
  Remarks varchar(200),
  Margin decimal(9,4),
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (BatchID, SerialNo)
)
GO
-- Where a deposit's interest or maturity value is paid (bInterestPaymentDetail through dInterestPaymentDetail,
-- saved through UpdateDataTable, GetRecord selects by Auto; the FD interest registers join it on account and
-- deposit number). Loads before 25_closure.sql's one-column stand-in of it.
IF OBJECT_ID('InterestPaymentDetail') IS NULL
CREATE TABLE InterestPaymentDetail (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  PayToAcno numeric(18,0),
  PayToName varchar(100),
  SubBank smallint,
  RemitBranchCode varchar(20),
  SubTrnCode varchar(10),
  ScheduleType varchar(10),
  CommissionType smallint,
  ExchangeType smallint,
  AuthoSign1 varchar(50),
  AuthoSign2 varchar(50),
  CrDrInd smallint,
  Percentage decimal(9,4),
  IntMat smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Interest cheques issued ahead for a deposit (bForwardIntChq through dForwardIntChq, numbered on Auto and saved
-- through UpdateDataTable; clsReport4.GetAdvanceInterestChequeQuery). Loads before 25_closure.sql's one-column
-- stand-in of it.
IF OBJECT_ID('ForwardIntChq') IS NULL
CREATE TABLE ForwardIntChq (
  Auto int NOT NULL,
  Acno numeric(18,0),
  DepositNo smallint,
  ChqGLAcNo numeric(18,0),
  ChequeNo int,
  ChequeDate datetime,
  ChequeAmount money,
  PrintDate datetime,
  IssueOperator int,
  IssueSupervisor int,
  IsIssueAuthorised smallint,
  PaidDate datetime,
  PaidOperator int,
  PaidSupervisor int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Snapshots of a deposit's master row before a credit or payment changes it (dDailytransactions.
-- StoreDepositDetailsBeforeUpdate copies DepositMaster's columns in by name; bDepositTransactions reads them back
-- by branch, date and TD batch to restore the master when the entry is deleted). Types as DepositMaster's.
CREATE TABLE DepositTransactions (
  BranchCode int,
  TrnDate datetime,
  TDBatchNumber int,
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
  OldAcNo numeric(18,0),
  OldDepositNumber smallint,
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
  Status smallint,
  ReceiptPrintCnt smallint,
  LastPrintDate datetime,
  IsFwdChqIssued tinyint,
  MaturityCrAcNo numeric(18,0),
  TDSFromAcNo numeric(18,0),
  EnticipatedInterest money,
  EnticipatedTDS money,
  RenewInstruction smallint,
  RenewalPeriodDays smallint,
  RenewalPeriodMonth smallint,
  RenewWithInterest smallint,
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
  ExtConvRenInd tinyint,
  InterestCreditToAccount numeric(18,0),
  TDSReceived money,
  PrematureRate decimal(9,4),
  PrematureAmount money,
  TDSRecoverable money,
  RepoRateReq smallint,
  RepoPattern smallint,
  RepoRate decimal(9,4),
  ToSpreadRate decimal(9,4),
  Margin money,
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  TenderDepositName varchar(100)
)
GO
