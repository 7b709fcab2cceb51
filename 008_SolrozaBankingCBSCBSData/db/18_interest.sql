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
