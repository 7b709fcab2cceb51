-- TDS and income tax on deposit interest. Plain SQL Server DDL; columns and types as the data
-- classes (dTDSRatePattern, dITAXPattern, dTDSExemption, dTDSMaster) and the business classes name
-- them. Batches are split on lines holding just GO.

-- TDS rate patterns (bTDSRatePattern), one row a pattern and starting date.
CREATE TABLE TDSRatePattern (
  TDSNo smallint NOT NULL,
  TDSRate money,
  StartingDate datetime NOT NULL,
  EndingDate datetime,
  EffectiveDate datetime,
  MinRate money,
  MaxRate money,
  ClearDate datetime,
  CreateDate datetime,
  Operator int,
  Supervisor int,
  Remarks varchar(200),
  CorrectionOperator int,
  CorrectionSupervisor int,
  CorrectionDate datetime,
  CorrectionRemark varchar(200),
  Authorised smallint,
  PRIMARY KEY (TDSNo, StartingDate)
)
GO

-- Income tax patterns (bITaxPattern): the rate and the yearly interest limit above which TDS is due
-- (dITAXPattern.GetRateAndLimit for a customer's ITCode).
CREATE TABLE ITAXRatePattern (
  ITAXNo smallint NOT NULL,
  ITAXRate money,
  Limit money,
  Description varchar(100),
  StartingDate datetime NOT NULL,
  EndingDate datetime,
  EffectiveDate datetime,
  MinRate money,
  MaxRate money,
  ClearDate datetime,
  CreateDate datetime,
  Operator int,
  Supervisor int,
  Remarks varchar(200),
  CorrectionOperator int,
  CorrectionSupervisor int,
  CorrectionDate datetime,
  CorrectionRemark varchar(200),
  Authorised smallint,
  PRIMARY KEY (ITAXNo, StartingDate)
)
GO

-- Customers exempted from TDS (15G/15H; bTDSExemption, Auto numbered by dTDSExemption).
CREATE TABLE TDSExemption (
  Auto int NOT NULL,
  CustomerNumber int,
  AcNo numeric(18,0),
  DepositNo smallint,
  IsFifteenHRec smallint,
  FifteenHRecDate datetime,
  IsExmpted smallint,
  ExemptionReason varchar(200),
  Remarks varchar(200),
  Operator int,
  Supervisor int,
  Status int,
  IsAuthorised tinyint,
  PRIMARY KEY (Auto)
)
GO

-- TDS deducted on a deposit's interest (bTDSMaster; Auto numbered by dTDSMaster).
CREATE TABLE TDSMaster (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  TrnDate datetime,
  ProvisionDate datetime,
  DepositAmount money,
  DepositDate datetime,
  InterestRate money,
  InterestAmount money,
  ITCode smallint,
  TaxRate money,
  TDSAmount money,
  TDSMaturityAmount money,
  Operator int,
  Supervisor int,
  PaymentDate datetime,
  PaymentBank varchar(100),
  PaymentBranch varchar(100),
  PaymentRemark varchar(200),
  PaymentOperator int,
  PaymentSupervisor int,
  PaymentMode smallint,
  GovPayNode int,
  ReversalDate datetime,
  ReversalAcno numeric(18,0),
  ReversalRemark varchar(200),
  ReversalOperator int,
  ReversalSupervisor int,
  OldReversalInd smallint,
  ReversalInd smallint,
  ReversalTRNType smallint,
  CustNo int,
  Accounting smallint,
  Authorised smallint,
  DailyAuto int,
  CurrencyCode varchar(10),
  CurrencyAmount money,
  CurrencyRate float,
  PRIMARY KEY (Auto)
)
GO

-- A term deposit scheme on which TDS is calculated (no job enters account types): base type 6 is the
-- one bTDSExemption.IsValidForExemption looks for among a customer's accounts.
-- Its scheme nature is fixed deposit, as bFDProvision.ApplyIntForAc looks for before applying interest;
-- the interest run's branch totals go to its interest paid head 9999001002401 and TDS payable head
-- 9999001002402 (heads TdsJobTests opens).
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, CalculateTDS, SchemeNature, InterestPaidAccount, TDSPayableGLAccount) VALUES
  (24, 'INR', 6, 'TERM DEPOSIT (TDS)', 'TDT', 1, 'F', 9999001002401, 9999001002402)
GO

-- Income tax codes (bIncomeTax): a code's rate and yearly interest limit, read for a customer's ITCode.
-- The reports read a code's description per language (ClsReport1.GetSubQueryForLang, dStatistics.GetInComeTax:
-- the EN-US row, its text replaced by the row of the user's language); bIncomeTax writes no LangId and saves
-- by Code, so a row is the EN-US one.
IF OBJECT_ID('IncomeTax') IS NULL
CREATE TABLE IncomeTax (
  Code smallint NOT NULL,
  Descr varchar(100),
  Limit money,
  Rate money,
  Member smallint,
  FormType smallint,
  LangId varchar(10) NOT NULL DEFAULT 'EN-US',
  PRIMARY KEY (Code)
)
GO

-- Income-tax slabs for deposit TDS (bMHCFDTDS, by IncomeTax code).
CREATE TABLE MHCFDTDS (
  Code smallint NOT NULL,
  Rate decimal(9,4),
  Amount money,
  PRIMARY KEY (Code)
)
GO
-- A deposit's interest and TDS worked out ahead for a period (bTDSProjection in bInterestProjection.vb).
CREATE TABLE TDSProjection (
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  FromDate datetime,
  ToDate datetime,
  Interest money,
  TDSAmount money,
  WithoutTDS smallint
)
GO
-- TDS to recover on a customer's closed deposits (dTDSRatePattern inserts by position in this column order; bTDSMaster clears it).
CREATE TABLE TDSReceivable (
  CustomerNo int,
  Acno numeric(18,0),
  DepositNo smallint,
  TDSPaidDate datetime,
  IntAmt money,
  TDSAmt money,
  TDSPaid money,
  PayAcNo numeric(18,0),
  PayDepNo smallint
)
GO
-- TDS corrections waiting to be posted (bTDSCorrectionQueue), numbered by Auto.
CREATE TABLE TDSCorrectionQueue (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  TrnDate datetime,
  ProvisionDate datetime,
  DepositAmount money,
  DepositDate datetime,
  InterestRate decimal(9,4),
  InterestAmount money,
  ITCode smallint,
  TaxRate decimal(9,4),
  TDSAmount money,
  TDSMaturityAmount money,
  Operator int,
  Supervisor int,
  PaymentDate datetime,
  PaymentBank varchar(100),
  PaymentBranch varchar(100),
  PaymentRemark varchar(255),
  PaymentOperator int,
  PaymentSupervisor int,
  ReversalDate datetime,
  ReversalAcno numeric(18,0),
  ReversalRemark varchar(255),
  ReversalOperator int,
  ReversalSupervisor int,
  ReversalInd smallint,
  ReversalTRNType smallint,
  CustNo int,
  Accounting smallint,
  Authorised smallint,
  DailyAuto int,
  GovPayNode int,
  PaymentMode smallint,
  OldReversalInd smallint,
  TDSOrgAutoNo int,
  PRIMARY KEY (Auto)
)
GO
-- TDS exemptions of earlier years (dTDSExemption copies every TDSExemption row, all its columns, in TDSExemption's order).
CREATE TABLE TDSExemptionHistory (
  Auto int,
  CustomerNumber int,
  AcNo numeric(18,0),
  DepositNo smallint,
  IsFifteenHRec smallint,
  FifteenHRecDate datetime,
  IsExmpted smallint,
  ExemptionReason varchar(200),
  Remarks varchar(200),
  Operator int,
  Supervisor int,
  Status int,
  IsAuthorised tinyint
)
GO
