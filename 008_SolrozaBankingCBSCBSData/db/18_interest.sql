-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Interest (J18): the rates of an account as bRateMaster (007) enters them and dRateMaster saves them;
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
CREATE TABLE SimpleInterestMaster (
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
  Npastatus int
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
