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
