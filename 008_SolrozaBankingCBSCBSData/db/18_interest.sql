-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Interest: the rates of an account as bRateMaster (007) enters them and dRateMaster saves them;
-- the interest calculators (bSBCAintCal, bLoanIntCal through dIntCalc) read the rate in force on each day.
-- Batches are split on lines holding just GO.

-- One row per account and date a rate set takes effect (zero rates are stored as NULL).
IF OBJECT_ID('RateMaster') IS NULL
CREATE TABLE RateMaster (
  Auto int,
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  AdditionDate datetime,
  EffectiveDate datetime NOT NULL,
  ExpiredDate datetime,
  CreditRate decimal(9,4),
  PenalRate decimal(9,4),
  AgainstClearingRate decimal(9,4),
  MultipleRate smallint,
  DebitAmount1 money, DebitRate1 decimal(9,4),
  DebitAmount2 money, DebitRate2 decimal(9,4),
  DebitAmount3 money, DebitRate3 decimal(9,4),
  DebitAmount4 money, DebitRate4 decimal(9,4),
  DebitAmount5 money, DebitRate5 decimal(9,4),
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Acno, EffectiveDate)
)
GO

-- The day's balance products and interest of the accounts whose type calculates daily products
-- (dDayBegin inserts the columns in this order and works out rates and interest on them).
IF OBJECT_ID('AccountDailyProduct') IS NULL
CREATE TABLE AccountDailyProduct (
  Acno numeric(18,0),
  ProductDate datetime,
  ClearBalance money,
  PendingClg money,
  DebitProduct money,
  CreditProduct money,
  AgClgProduct money,
  PenalProduct money,
  DrIntRate money,
  CrIntRate money,
  AgClgIntRate money,
  PenalIntRate money,
  DebitInterest money,
  CreditInterest money,
  AgClgInterest money,
  PenalInterest money,
  PenalOnPrn money,
  PenalOnInt money,
  InterestInd7 money,
  PenalInterestInd7 money,
  AccumulatedInt money,
  PenalAccumulatedInt money
)
GO

-- Savings credit interest rate patterns by period and amount slab (bCreditRatePattern; the interest and day-begin product runs read them).
CREATE TABLE CreditRatePattern (
  Code smallint NOT NULL, StartingDate datetime NOT NULL, Description varchar(100), EndingDate datetime,
  Amount1 money, Rate1 decimal(9,4), Amount2 money, Rate2 decimal(9,4), Amount3 money, Rate3 decimal(9,4),
  Amount4 money, Rate4 decimal(9,4), Amount5 money, Rate5 decimal(9,4), Amount6 money, Rate6 decimal(9,4),
  Amount7 money, Rate7 decimal(9,4), Amount8 money, Rate8 decimal(9,4), Amount9 money, Rate9 decimal(9,4),
  Amount10 money, Rate10 decimal(9,4), Saving smallint, Currentt smallint, Staff smallint,
  SeniorCitizen smallint, IslamicBanking smallint, PRIMARY KEY (Code, StartingDate)
)
GO

-- Quarterly receivable products of flexi loan accounts (dDayBegin inserts them by position, the day end
-- adds each day's product, dIntCalc reads them).
CREATE TABLE ReceivableProduct (
  Acno numeric(18,0),
  QuarterNumber smallint,
  QuarterStDate datetime,
  QuarterEndDate datetime,
  IntYear int,
  InterestInd7 money,
  InterestInd7Penal money,
  UnrecoverCharg money,
  InsuranceChg money,
  NPAInterest money,
  DailyRecProduct money,
  LastUpdateDate datetime,
  LastProdCalcDate datetime
)
GO
-- Prime lending rates per pattern and period (bPLRRate; saved through UpdateDataTable by pattern and start).
CREATE TABLE PLRRate (
  PLRNo smallint NOT NULL,
  PLRRate decimal(9,4),
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  MarginRate decimal(9,4),
  StartingDate datetime NOT NULL,
  EndingDate datetime,
  EffectiveDate datetime,
  ClearDate datetime,
  CreateDate datetime,
  Remarks varchar(255),
  Operator int,
  Supervisor int,
  CorrectionOperator int,
  CorrectionSupervisor int,
  CorrectionDate datetime,
  CorrectionRemark varchar(255),
  Authorised smallint,
  PRIMARY KEY (PLRNo, StartingDate)
)
GO
-- Repo rates, laid out as PLRRate (bRepoRate / dREPORate).
CREATE TABLE RepoRate (
  PLRNo smallint NOT NULL,
  PLRRate decimal(9,4),
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  MarginRate decimal(9,4),
  StartingDate datetime NOT NULL,
  EndingDate datetime,
  EffectiveDate datetime,
  ClearDate datetime,
  CreateDate datetime,
  Remarks varchar(255),
  Operator int,
  Supervisor int,
  CorrectionOperator int,
  CorrectionSupervisor int,
  CorrectionDate datetime,
  CorrectionRemark varchar(255),
  Authorised smallint,
  PRIMARY KEY (PLRNo, StartingDate)
)
GO
-- Debit and penal interest applied to an account to be recovered (bIntApply inserts, bSimpleInterestMaster in clsSimpleInterestMaster.vb reads and saves).
-- dSimpleInterestMaster looks an entry up by its code, which neither writer gives: the server numbers it.
CREATE TABLE SimpleInterestMaster (
  Code int IDENTITY(1,1) NOT NULL,
  Auto int,
  Acno numeric(18,0),
  IntApplyDate datetime,
  IntNature smallint,
  Amount money,
  EffDate datetime,
  AmountRec money,
  LastDtRec datetime,
  ReveseAmount money,
  ReveseDate datetime,
  WaiveAmount money,
  WaiveDate datetime,
  NetAmount money,
  Particular varchar(255),
  Status smallint,
  NpaDate datetime,
  Npastatus int,
  PRIMARY KEY (Code)
)
GO
-- Temporary overdraft rules per account type (bTODEntryParameter).
CREATE TABLE TODEntryParameter (
  AutoNo int NOT NULL,
  TODAllowedUpToTotLimit money,
  TotalLimitPer decimal(9,4),
  MaxTodAllowedInMonth int,
  ACBASETYPE smallint,
  ACTYPE smallint,
  MidDays int,
  MaxDays int,
  PeriodBtwTwoTOD int,
  TODNotallowedFromMth int,
  TODNotAllowedToMth int,
  PeriodAfterAcOpen int,
  ToddaysUpto smallint,
  TODrateUPto decimal(9,4),
  TodDaysAbove smallint,
  TODRateAbove decimal(9,4),
  PRIMARY KEY (AutoNo)
)
GO

-- Day-by-day interest worked out for an account (dIntCalc copies the calculation's rows here;
-- the interest advices and certificates read them back).
CREATE TABLE InterestCalcHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  Acno numeric(18,0),
  UserInputStDate datetime,
  UserInputEndDate datetime,
  IntFromDate datetime,
  IntToDate datetime,
  CrPattern smallint,
  ProductDate datetime,
  MonthID smallint,
  DrawingPower money,
  CrProduct money,
  CrRate decimal(9,4),
  CrInterestAmt money,
  DrProduct money,
  DrRate decimal(9,4),
  DrInterestAmt money,
  AgClgProduct money,
  AgClgRate decimal(9,4),
  AgClgInterestAmt money,
  PnlProduct money,
  PnlRate decimal(9,4),
  PnlInterestAmt money,
  IntCalcDate datetime,
  IntApplyDate datetime,
  ReportDesc varchar(100),
  InterestIndCr smallint,
  InterestIndDr smallint,
  InterestIndPenal smallint,
  DrProdDays int,
  AgClgProdDays int,
  PenalProdDays int,
  DrBalance money,
  TaxOnCrInt money,
  PerquisiteIntRate decimal(9,4),
  PerquisiteInterest money,
  MinDebitInt money,
  PRIMARY KEY (Auto)
)
GO

-- An account's interest rate locked and unlocked (bLockUnLockInterestRate / dLockUnLockInterestRate).
CREATE TABLE LockUnLockInterestRate (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  LockDate datetime,
  LockOperator int,
  LockSupervisor int,
  UnLockDate datetime,
  UnLockOperator int,
  UnLockSupervisor int,
  Remarks varchar(200),
  Authorised int,
  Status int,
  PRIMARY KEY (Auto)
)
GO

-- Late-payment interest worked out on an account (bLateIntLog / dLateIntLog).
CREATE TABLE LateIntLog (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  TrnDate datetime,
  InstallmentNo int,
  InstDate datetime,
  PrincipleDue money,
  InterestDue money,
  LateDays int,
  IntRate decimal(9,4),
  LateInt money,
  PenalInt money,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- An account's default rate and the rate set over it (dIntRateMasterDefault).
CREATE TABLE IntRateMasterDefault (
  Acno numeric(18,0) NOT NULL,
  RateType smallint NOT NULL,
  DefRate decimal(9,4),
  NewRate decimal(9,4),
  PRIMARY KEY (Acno, RateType)
)
GO
-- Rate pick-up by customer category and by limit slab (dIntRatePickCategory, dIntRatePickLmtSlab;
-- dIntRatePickSlab joins them).
CREATE TABLE IntRatePickCategory (
  PKCategory varchar(20) NOT NULL,
  FKCode varchar(20),
  Age varchar(20),
  Sex varchar(10),
  Staff varchar(10),
  Grade varchar(20),
  EffFromDate datetime,
  EffToDate datetime,
  PRIMARY KEY (PKCategory)
)
GO
CREATE TABLE IntRatePickLmtSlab (
  PKLmtSlab varchar(20) NOT NULL,
  FKSlab varchar(20),
  Auto int,
  SlabFrom money,
  SlabTo money,
  DefaultPLRPattern smallint,
  PRIMARY KEY (PKLmtSlab)
)
GO
-- The debit-interest calculation frequency of an account type (dInterestCalFreqPara).
CREATE TABLE InterestCalcFreqPara (
  AcType smallint NOT NULL,
  CurrencyCode varchar(5) NOT NULL,
  CrFreq smallint,
  DrFreq smallint,
  PRIMARY KEY (AcType, CurrencyCode)
)
GO
-- Interest due on an advance but taken up after the application date (bIntApply.sPostDataForFwdInt).
CREATE TABLE ForwardInt (
  Acno numeric(18,0),
  IntApplyDate datetime,
  IntNature smallint,
  Amount money,
  EffDate datetime
)
GO
-- The day-by-day interest rows moved out of InterestCalcHistory once applied (dIntCalc, by position).
CREATE TABLE InterestCalcHistoryLog (
  Auto int IDENTITY(1,1) NOT NULL,
  Acno numeric(18,0),
  UserInputStDate datetime,
  UserInputEndDate datetime,
  IntFromDate datetime,
  IntToDate datetime,
  CrPattern smallint,
  ProductDate datetime,
  MonthID smallint,
  DrawingPower money,
  CrProduct money,
  CrRate decimal(9,4),
  CrInterestAmt money,
  DrProduct money,
  DrRate decimal(9,4),
  DrInterestAmt money,
  AgClgProduct money,
  AgClgRate decimal(9,4),
  AgClgInterestAmt money,
  PnlProduct money,
  PnlRate decimal(9,4),
  PnlInterestAmt money,
  IntCalcDate datetime,
  IntApplyDate datetime,
  ReportDesc varchar(100),
  InterestIndCr smallint,
  InterestIndDr smallint,
  InterestIndPenal smallint,
  DrProdDays int,
  AgClgProdDays int,
  PenalProdDays int,
  DrBalance money,
  TaxOnCrInt money,
  PerquisiteIntRate decimal(9,4),
  PerquisiteInterest money,
  MinDebitInt money,
  PRIMARY KEY (Auto)
)
GO
-- What an interest application applied, per branch, account type and currency (dIntCalc).
CREATE TABLE IntApplyAcknowledgement (
  AutoNo int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  AcType int,
  CurrencyCode varchar(10),
  ApplyDate datetime,
  IsCrInt smallint,
  IsDrInt smallint,
  IsAgClgInt smallint,
  IsPenalInt smallint,
  IsIntInd7 smallint,
  IsAccumtInt smallint,
  NoOfAc int,
  NormalDrInt money,
  NormalCrInt money,
  NormalAgClgInt money,
  NormalPenalInt money,
  TaxOnCrInt money,
  IntInd7 money,
  PenalIntInd7 money,
  NPAIntInd7 money,
  AccumDrIntProv money,
  TaxOnDrInt money,
  AccumCrIntProv money,
  TDBatchNo int,
  EntryOpr int,
  EntryDate datetime,
  EntryNode int,
  EntryTime datetime,
  IntAppFrom smallint,
  SingleIntAppBranch int,
  AcNo numeric(18,0),
  PRIMARY KEY (AutoNo)
)
GO

-- The amortisation pattern an account follows (bAmortiseAcNoPattern, dAmortiseAcNoPattern; Status 9
-- marks a pattern no longer active).
IF OBJECT_ID('AmortiseAcNoPattern') IS NULL
CREATE TABLE AmortiseAcNoPattern (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  Operator int,
  Supervisor int,
  NodeId int,
  AuthoNodeId int,
  Status smallint,
  IsAuthorised smallint,
  PatternNo smallint,
  PRIMARY KEY (Auto)
)
GO
