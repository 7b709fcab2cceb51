-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Limits, credit lines and securities (J20): the security captions, the security data of a limit and
-- the security master, as bLimitAccount, bSecurityMaster and bSecurityData (007) fill and read them and
-- dSecurityData / dSecurityMaster (008) select them. LimitAccount stands in 06_accounts.sql.
-- Batches are split on lines holding just GO.

-- The fields of a security base type (FieldNumber 99 carries the security's value).
IF OBJECT_ID('SecurityCaption') IS NULL
CREATE TABLE SecurityCaption (
  SecurityBaseCode smallint NOT NULL,
  FieldNumber smallint NOT NULL,
  Caption varchar(100),
  TabIndex smallint,
  PRIMARY KEY (SecurityBaseCode, FieldNumber)
)
GO

-- The values of each security field of a limit (one row per serial number and field).
IF OBJECT_ID('SecurityData') IS NULL
CREATE TABLE SecurityData (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  LimitNumber smallint NOT NULL,
  SecurityBaseCode smallint,
  SecurityCode smallint,
  SecurityId int,
  SecurityType smallint,
  SerialNumber smallint NOT NULL,
  FieldNumber smallint NOT NULL,
  Caption varchar(100),
  ValueN money,
  ValueV varchar(255),
  ValueD datetime,
  TotalSec money,
  Status smallint,
  PRIMARY KEY (Acno, LimitNumber, SerialNumber, FieldNumber)
)
GO

-- A customer's security (bSecurityMaster): its amount and what limits use of it.
IF OBJECT_ID('SecurityMaster') IS NULL
CREATE TABLE SecurityMaster (
  BranchCode int,
  CustomerNo int,
  SecurityBaseCode smallint,
  SecurityId int NOT NULL PRIMARY KEY,
  FieldCode smallint,
  MortgageNo varchar(50),
  Amount money,
  SecurityAmount money,
  UsedAmount money,
  OldValue money,
  EntryOpr int,
  EntrySpr int,
  EntryNode int,
  EntryTime datetime,
  AllotmentOpr int,
  AllotmentNode int,
  Authorised smallint,
  Status smallint
)
GO

-- Natures of security (a statistics list: bStatistics with spStatictics.SecurityNature, where Code = n
-- and LangID); BaseCode tells a clean security, InsuranceReqd whether it must be insured.
IF OBJECT_ID('SecurityNature') IS NULL
CREATE TABLE SecurityNature (
  Code smallint NOT NULL,
  Descr varchar(100),
  BaseCode smallint,
  InsuranceReqd smallint,
  Margin decimal(9,4),
  Amount money,
  UsedAmount money,
  MaxAmountPerAc money,
  LangID varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangID)
)
GO

-- Rules the bank has switched on (DataCommon.IsRuleEnable: select RuleNo from rulemaster where
-- isenable=1); none are on to start with.
IF OBJECT_ID('RuleMaster') IS NULL
CREATE TABLE RuleMaster (
  RuleNo int NOT NULL PRIMARY KEY,
  Descr varchar(200),
  IsEnable smallint
)
GO

-- The field values of a customer's security in the security master (dSecurityMastDet: where securityId = n).
IF OBJECT_ID('SecurityMastDet') IS NULL
CREATE TABLE SecurityMastDet (
  SecurityId int NOT NULL,
  SecurityBaseCode smallint,
  SerialNumber smallint NOT NULL,
  FieldNumber smallint NOT NULL,
  Caption varchar(100),
  ValueN money,
  ValueV varchar(255),
  ValueD datetime,
  Status smallint,
  PRIMARY KEY (SecurityId, SerialNumber, FieldNumber)
)
GO

-- Sweeps from a source account into a destination (bFundsSweeping); a debit beyond the balance and
-- drawing power looks here for funds to cover it before it is refused.
IF OBJECT_ID('FundsSweeping') IS NULL
CREATE TABLE FundsSweeping (
  Auto int NOT NULL PRIMARY KEY,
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
  Authorised smallint,
  Status smallint
)
GO

-- Debits waiting for authorisation on an account, read with a sweep's source balance (dFundsSweeping.GetValidListForTrf).
ALTER TABLE AccountMaster ADD ShadowDr money
GO

-- The bank's credit lines (bBankCreditLine; Auto is the next number) and a customer's share of one
-- (bCustomerCreditLine; numbered from 1 per customer by dCustomerCreditLine.GetNextCrLineNo, so keyed by
-- customer and number), as their classes fill them. 26_dayend.sql creates thinner ones when these are absent.
IF OBJECT_ID('BankCreditLine') IS NULL
CREATE TABLE BankCreditLine (
  Auto int NOT NULL PRIMARY KEY,
  CurrencyCode varchar(10),
  Title varchar(100), Amount money, NonFundAmount money, UsedAmount money, UsedNonFundAmt money,
  ShadowUsedAmt money, Margin decimal(9,4), SanctionDate datetime, StartDate datetime, EndDate datetime, CreateDate datetime,
  LastModifiedDate datetime, Purpose1From smallint, Purpose1To smallint, Purpose2From smallint, Purpose2To smallint,
  Purpose3From smallint, Purpose3To smallint, Scheme1From smallint, Scheme1To smallint, Scheme2From smallint, Scheme2To smallint,
  Scheme3From smallint, Scheme3To smallint, Industry1From smallint, Industry1To smallint, Industry2From smallint, Industry2To smallint,
  Industry3From smallint, Industry3To smallint, Remarks varchar(255), Operator int, Supervisor int, CorrectionOpr int,
  CorrectionSpr int, Authorised smallint, Status smallint
)
GO
IF OBJECT_ID('CustomerCreditLine') IS NULL
CREATE TABLE CustomerCreditLine (
  CrLineNo int NOT NULL,
  CustNo int NOT NULL,
  BankCrLineNo int,
  BranchCode int,
  Amount money, NonFundAmount money, UsedAmount money, UsedNonFundAmt money, ShadowUsedAmt money,
  StartDate datetime, EndDate datetime, CreateDate datetime, LastModifiedDate datetime,
  GuaranteeMode tinyint, Direct smallint, FundedCapital money, NonFundedCapital money, Minimum money, Percentage decimal(9,4),
  Purpose1From smallint, Purpose1To smallint, Purpose2From smallint, Purpose2To smallint, Purpose3From smallint, Purpose3To smallint,
  Scheme1From smallint, Scheme1To smallint, Scheme2From smallint, Scheme2To smallint, Scheme3From smallint, Scheme3To smallint,
  Industry1From smallint, Industry1To smallint, Industry2From smallint, Industry2To smallint, Industry3From smallint, Industry3To smallint,
  Remarks varchar(255), Operator int, Supervisor int, Status tinyint, Authorised tinyint,
  PRIMARY KEY (CustNo, CrLineNo)
)
GO

-- Starting row: a cash-credit account type (BaseType 4, the code's CC/overdraft base type), which no
-- job enters itself; its accounts draw on their limit's drawing power.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode) VALUES
  (40, 'INR', 4, 'CASH CREDIT', 'CC')
GO

-- The gold rate of a day (bGoldRate / dGoldRate: where EffectiveDate = the date).
IF OBJECT_ID('GoldRate') IS NULL
CREATE TABLE GoldRate (
  EffectiveDate datetime NOT NULL PRIMARY KEY,
  Rate money
)
GO

-- A revision of a security's value waiting for a supervisor (bSecurityValueUpdation / dSecurityValueUpdation:
-- BatchId is the next number; PassReject authorises it and moves the limit and the security data).
IF OBJECT_ID('SecurityValueUpdate') IS NULL
CREATE TABLE SecurityValueUpdate (
  BatchId int NOT NULL PRIMARY KEY,
  Acno numeric(18,0), BranchCode int, LimitNo smallint, SecurityType smallint, SecuritySrNo smallint,
  OldValue varchar(30), NewValue varchar(30), Authorised smallint, AuthorisedDate datetime, Status smallint,
  TerminalId int, Operator int, Supervisor int, ValutionCharge money, ValuerName varchar(100), Remarks varchar(255),
  ValuationDate datetime, ValutionAmount money
)
GO

-- The securities held against a limit or a customer's security line (bSecurityDetails; the revaluation sets
-- their StockValue by account and limit; a pass authorises them), and those being entered (the Entry table,
-- per DummyNode, cleared by dLimit.InitialisePool / DeleteFromDummyTables).
IF OBJECT_ID('SecurityDetails') IS NULL
CREATE TABLE SecurityDetails (
  Acno numeric(18,0), LimitNo smallint, SerialNo smallint, BranchCode int, CustNo int, Code smallint, CustSecLineNo int,
  SecurityType smallint, Weight money, TotalValue money, StockValue money, MarginPercentage decimal(9,4),
  Operator int, Supervisor int, Authorised smallint, Status smallint
)
GO
IF OBJECT_ID('SecurityDetailsEntry') IS NULL
CREATE TABLE SecurityDetailsEntry (
  Acno numeric(18,0), LimitNo smallint, SerialNo smallint, BranchCode int, CustNo int, Code smallint, CustSecLineNo int,
  SecurityType smallint, TotalValue money, Status smallint, DummyNode smallint
)
GO

-- A limit's insurance being entered, cleared with the entry table above by account and DummyNode.
IF OBJECT_ID('InsuranceMasterEntry') IS NULL CREATE TABLE InsuranceMasterEntry (Acno numeric(18,0), LimitNo smallint, DummyNode smallint)
GO
IF OBJECT_ID('InsuranceSlabDtlEntry') IS NULL CREATE TABLE InsuranceSlabDtlEntry (Acno numeric(18,0), LimitNo smallint, DummyNode smallint)
GO

-- A customer's security line (bCustomerSecurityLine: numbered per customer; a limit against it draws on its
-- drawing power less used amount, dCustomerSecurityLine.GetAvailableDrawingPower).
IF OBJECT_ID('CustomerSecurityLine') IS NULL
CREATE TABLE CustomerSecurityLine (
  CustNo int NOT NULL, SecurityCrLineNo int NOT NULL, BranchCode int, SecurityCode smallint, SecurityValue money,
  EffectiveDate datetime, RenewalDate datetime, Margin decimal(9,4), DrawingPower money, UsedAmount money,
  Remarks varchar(255), Status smallint, Authorised smallint, Operator int, Supervisor int, StockFreq smallint,
  InspFreq smallint, InspBy varchar(50), InspDate datetime, InspRenewalDate datetime, IsChargesReg smallint,
  RegistrationDate datetime, ReceiptRef varchar(50), AuthorityNature varchar(50),
  PRIMARY KEY (CustNo, SecurityCrLineNo)
)
GO

-- A limit of an account (bLimit / dLimit: numbered per account by GetNextLimitNo; Authorised 1 until passed).
IF OBJECT_ID('Limit') IS NULL
CREATE TABLE Limit (
  BranchCode int, Acno numeric(18,0) NOT NULL, LimitNumber smallint NOT NULL, FileCode varchar(50), Nature smallint,
  SecurityCode smallint, Amount money, SanctionDate datetime, EffectiveDate datetime, RenewalDate datetime,
  Margin decimal(9,4), StockValue money, DrawingPower money, DPEffectiveDate datetime, DocumentType smallint,
  DocumentValue money, StampAmount money, DocumentDate datetime, DocEffectiveDate datetime, DocRenewalDate datetime,
  DocDetails varchar(255), Status smallint, Operator int, Supervisor int, Authorised smallint, CreatedOn datetime,
  ModifiedOn datetime, Flag smallint, StockEffectiveDate datetime, StockRenewalDate datetime, StockFreq smallint,
  InspFreq smallint, InspBy varchar(50), InspDate datetime, InspRenewalDate datetime, CustCreditLineNo int,
  PurposeId smallint, SchemeId smallint, IndustryId smallint, AgainstSecurityLine smallint, IsChargesReg smallint,
  RegistrationDate datetime, ReceiptRef varchar(50), AuthorityNature varchar(50),
  PRIMARY KEY (Acno, LimitNumber)
)
GO

-- The gold weighed against a limit (bGoldSecurity / dGoldSecurity: where Acno and LimitNo).
IF OBJECT_ID('GoldSecurity') IS NULL
CREATE TABLE GoldSecurity (
  Acno numeric(18,0) NOT NULL, LimitNo smallint NOT NULL, BranchCode int, GrossWeight decimal(12,3), NetWeight decimal(12,3),
  Rate money, TotalValue money, Category varchar(50), TotalItems smallint, Remarks varchar(255), Operator int,
  Supervisor int, Authorised smallint, Status smallint,
  PRIMARY KEY (Acno, LimitNo)
)
GO

-- Starting row: gold ornaments, a security nature of base 1 (the revaluation updates only the security
-- data whose code is a security nature).
INSERT INTO SecurityNature (Code, Descr, BaseCode, InsuranceReqd, LangID) VALUES (1, 'GOLD ORNAMENTS', 1, 0, 'EN-US')
GO

-- Reviews of a limit falling due (bLimitReviewTrn / dLimitReviewTrn).
CREATE TABLE LimitReviewTrn (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  LimitNo int,
  DueDate datetime,
  ReveiewDate datetime,
  ReveiewBy int,
  ScrutinyReq smallint,
  ScrutinyDetails varchar(500),
  DocumentDetails varchar(500),
  Remarks varchar(200),
  EntryDate datetime,
  Operator int,
  Supervisor int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Documents scanned against a lien, entered and passed (dLien).
CREATE TABLE LienDocuments (
  DocId int IDENTITY(1,1) NOT NULL,
  LienAuto int,
  FileName varchar(200),
  Document image,
  IsForCancel smallint,
  EntryDate datetime,
  EntryOpr int,
  AuthoDate datetime,
  AuthoTime datetime,
  AuthoNode int,
  AuthoOpr int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (DocId)
)
GO
-- The gold of a loan's security packed in bags, item by item (dInsuranceDetails; written by position).
CREATE TABLE GoldBagMaster (
  BranchCode int,
  AcNo numeric(18,0) NOT NULL,
  SecurityNo int NOT NULL,
  BagNo int NOT NULL,
  SrNo int NOT NULL,
  ItemCode int,
  Qty int,
  Weight decimal(18,3),
  Operator int,
  EntryTime datetime,
  Status smallint,
  GrossWeight decimal(18,3),
  PRIMARY KEY (AcNo, SecurityNo, BagNo, SrNo)
)
GO
-- Temporary overdraft limits asked for an account, waiting to be approved (dTODEntryParameter).
CREATE TABLE LimitApproval (
  AcNo numeric(18,0),
  LimitNumber int,
  Amount money,
  CurrencyCode varchar(5),
  EntryOpr int,
  EntryNode int,
  EntryDatetime datetime,
  Status smallint
)
GO
