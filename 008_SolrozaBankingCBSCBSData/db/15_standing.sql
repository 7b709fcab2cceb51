-- Stand-in for SQL Server (not the real server): standing instructions and funds sweeping, T-SQL as
-- SQL Server would hold them. Columns as bStandingInstruction/bFundsSweeping FillRs name them.
-- The day end (26_dayend.sql) reads a few columns of StandingInstruction; both create it guarded.
IF OBJECT_ID('StandingInstruction') IS NULL
CREATE TABLE StandingInstruction (
  Code int NOT NULL,
  BranchCode int,
  SIdate datetime,
  ExpiryDate datetime,
  CreditTO smallint,
  CreditAcno numeric(18,0),
  NextMaturityDate datetime,
  LockerAlpha varchar(10),
  LockerNumber int,
  DebitAcno numeric(18,0),
  FixedVariable smallint,
  GracePeriod smallint,
  Period int,
  TrnType smallint,
  Amount money,
  MinBalance money,
  MultipleOf money,
  Commission money,
  TTcharges money,
  Exchange money,
  Postage money,
  SIcharges money,
  CreditParticulars varchar(100),
  DebitParticulars varchar(100),
  Remarks varchar(255),
  Indicator smallint,
  RemBranchCode int,
  Favouring varchar(100),
  LastExecutedOn datetime,
  DDCommPattern smallint,
  DDCommSubPattern smallint,
  DDExchPattern smallint,
  DDExchSubPattern smallint,
  SIChargesCode int,
  SICHGSubPatt int,
  SIPostageCode int,
  SIPostSubPatt int,
  Operator int,
  Supervisor int,
  SysCalcCommission money,
  SysCalcExchange money,
  SysCalcPostage money,
  SysCalcSICharges money,
  Authorised tinyint,
  DepositNumber smallint,
  SIPriority smallint,
  STCommissionVoucherInfo varchar(500),
  STExchangeVoucherInfo varchar(500),
  STPostageVoucherInfo varchar(500),
  STSIChargesVoucherInfo varchar(500),
  CrossMarking smallint,
  IsForConstituentBank smallint,
  RemConstituentBankCode int,
  RemConstituentBranchCode int,
  CreationCharges money,
  CreationChgCode int,
  STCreatChgVoucherInfo varchar(500),
  UnExecutionChg money,
  unExecChgCode int,
  ECSRefAuto int,
  STUnExecChgVoucherInfo varchar(500),
  OverdueOnly int,
  IsFromIB smallint,
  PRIMARY KEY (Code)
)
GO
-- Sweep instructions: a source account feeding a destination up to an amount (Auto numbered by dFundsSweeping);
-- the limits (20_limits.sql) read them too, so both create it guarded.
IF OBJECT_ID('FundsSweeping') IS NULL
CREATE TABLE FundsSweeping (
  Auto int NOT NULL,
  BranchCode int,
  SourceAcno numeric(18,0),
  DestinationAcno numeric(18,0),
  DestMinBal money,
  MaxAmtForTrf money,
  InMultipleOf money,
  EffectiveFrom datetime,
  ValidUpto datetime,
  Operator int,
  Supervisor int,
  Status smallint,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Alert settings per account type and currency, and per account (dCustomerAlerts reads them when an
-- instruction is not executed; dAccountType saves the type's rows); the alerts area may need them too.
IF OBJECT_ID('AcTypeAlertParameters') IS NULL
CREATE TABLE AcTypeAlertParameters (
  AcType int NOT NULL,
  CurrencyCode varchar(3) NOT NULL,
  AlertCode smallint NOT NULL,
  IsLive smallint,
  TrnAmount money,
  MarginDays int,
  LastExecutedUpto datetime,
  VIPOnly smallint,
  MinBalance money,
  EmailAlert smallint,
  PRIMARY KEY (AcType, CurrencyCode, AlertCode)
)
GO
IF OBJECT_ID('AccountAlertParameters') IS NULL
CREATE TABLE AccountAlertParameters (
  AcNo numeric(18,0) NOT NULL,
  AlertCode smallint NOT NULL,
  IsLive smallint,
  TrnAmount money,
  MarginDays int,
  LastExecutedUpto datetime,
  VIPOnly smallint,
  MinBalance money,
  EmailAlert smallint,
  PRIMARY KEY (AcNo, AlertCode)
)
GO

-- Day-end sweeps from one account to another (dDayEndSweepMst).
CREATE TABLE DayEndSweepMst (
  Auto int NOT NULL, BranchCode int, FromAcNo numeric(18,0), ToAcNo numeric(18,0), Opr smallint, EntryTime datetime,
  Status smallint, PRIMARY KEY (Auto)
)
GO
