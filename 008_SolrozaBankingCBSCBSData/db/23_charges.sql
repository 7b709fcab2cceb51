-- Charges, service tax, waivers and reversals. Plain SQL Server DDL; columns and types as the
-- data classes (dChargesMaster, dSTaxMaster, dSTaxPatterns, dSTaxAddOns, dChargesSubPatternSTaxMst,
-- dChargesSubPatternSlab, dWaiveCharges, dChargesReversal) and the business classes name them.
-- Batches are split on lines holding just GO.

-- Charge heads (bChargesMaster; the data layer keys them on ChargesNo).
CREATE TABLE ChargesMaster (
  ChargesNo smallint NOT NULL,
  Description varchar(100),
  IsPeriodical varchar(5),
  GroupCode smallint,
  Supervisor int,
  Operator int,
  IsAuthorised tinyint,
  AuthorisationDate datetime,
  Status tinyint,
  IsApplicable tinyint,
  FreeMonthsForChg smallint,
  CorrectionNotAllowed smallint,
  PRIMARY KEY (ChargesNo)
)
GO

-- Charges patterns (bChargesPatternMaster; dChargesPatternMaster reads and updates them by Code).
CREATE TABLE ChargesPatternMaster (
  Code int NOT NULL,
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO

-- Charge base types (bChargesBaseType; dChargesBaseType reads and saves them by BaseTypeId).
CREATE TABLE ChargesBaseType (
  BaseTypeId smallint NOT NULL,
  BaseTypeDesc varchar(100),
  PRIMARY KEY (BaseTypeId)
)
GO

-- Service tax heads (bsTaxMaster; Code numbered by dSTaxMaster).
CREATE TABLE STaxMaster (
  Code smallint NOT NULL,
  Descr varchar(100),
  HeadingItem smallint,
  GLAcNo numeric(18,0),
  RecGlAcNo numeric(18,0),
  PRIMARY KEY (Code)
)
GO

-- Service tax slabs of a tax head's pattern (STaxPatterns; Auto, PatternCode and Slab numbered by
-- dSTaxPatterns).
CREATE TABLE STaxPatterns (
  Auto int NOT NULL,
  TaxCode smallint,
  PatternCode smallint,
  PatternName varchar(100),
  ValidFrom datetime,
  ValidTo datetime,
  Slab smallint,
  FromRS money,
  ToRS money,
  Flat money,
  Base money,
  Minimum money,
  PartOf money,
  Charge money,
  Percentage money,
  Round money,
  Maximum money,
  Exemption money,
  PRIMARY KEY (Auto)
)
GO

-- Add-on taxes of a tax pattern (TaxAddOns / dSTaxAddOns).
CREATE TABLE STaxAddOns (
  TaxCode smallint NOT NULL,
  PatternCode smallint NOT NULL,
  TaxAddOnItemCode smallint NOT NULL,
  Rate money,
  Exemption money,
  PRIMARY KEY (TaxCode, PatternCode, TaxAddOnItemCode)
)
GO

-- The service tax pattern of a charge sub-pattern (bChargesSubPatternSTaxMst).
CREATE TABLE ChargesSubPatternSTaxMst (
  ChargesPatNo varchar(20) NOT NULL,
  ChargesSubPatNo varchar(20) NOT NULL,
  STaxCode smallint,
  STaxPatCode smallint,
  TaxCalcInd smallint,
  Status smallint,
  PRIMARY KEY (ChargesPatNo, ChargesSubPatNo)
)
GO

-- Slabs of a charge sub-pattern (bChargesSubPatternSlab; auto numbered by the business class).
CREATE TABLE ChargesSubPatternSlab (
  Auto int NOT NULL,
  PatternNo varchar(20),
  SubPatternNo varchar(20),
  EffFrom datetime,
  EffTo datetime,
  SlabNo smallint,
  SlabFrom money,
  SlabTo money,
  Fixed money,
  Flat money,
  Free int,
  PerUnitCharge money,
  BlockNo smallint,
  BlockCharge money,
  Charge money,
  Percentage money,
  Minimum money,
  Maximum money,
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  AuthorisationDate datetime,
  Status tinyint,
  PRIMARY KEY (Auto)
)
GO

-- Charges waived on an account, against the charge voucher (bWaiveCharges; Auto from dWaiveCharges).
CREATE TABLE WaiveCharges (
  Auto int NOT NULL,
  Branchcode int,
  Acno numeric(18,0),
  Trndate datetime,
  DailyAuto int,
  DailyTrnDate datetime,
  Amount money,
  RevChgAmt money,
  Remarks varchar(200),
  Opr smallint,
  EntryNode int,
  Spr smallint,
  AuthoNode int,
  Status smallint,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO

-- Charges reversed on an account (bChargesReversal; Auto from dChargesReversal).
CREATE TABLE ChargesReversal (
  Auto int NOT NULL,
  Branchcode int,
  Batchid int,
  Acno numeric(18,0),
  Trndate datetime,
  InspAuto int,
  ChgApplyDate datetime,
  ChargesAmt money,
  ReversalAmt money,
  Opr smallint,
  EntryNode int,
  Spr smallint,
  AuthoNode int,
  Status smallint,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO

-- Cross-currency details of a voucher (bTrnCrossCurrency): a voucher read back for passing looks here
-- when its amount differs from its currency amount, as the charge vouchers (no currency amount) do.
IF OBJECT_ID('TrnCrossCurrency') IS NULL
CREATE TABLE TrnCrossCurrency (
  DailyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  AcNo numeric(18,0),
  AcNoCurrencyCode varchar(10),
  CurrencyCode varchar(10),
  CrDr smallint,
  Amount money,
  CurrencyAmount money,
  BuyingRate float,
  SellingRate float,
  OrigBuyingRate float,
  OrigSellingRate float,
  OrigAmount money,
  AdjAmount money,
  AdjInd smallint,
  AdjRate float,
  AdjSelPurInd smallint,
  Particulars varchar(200),
  ScrollID int,
  TDBatchNumber int,
  TransactionCode varchar(20),
  Status smallint,
  PRIMARY KEY (DailyAuto, TrnDate, BranchCode)
)
GO

-- Service tax logged against a charge (bSTaxApplyLog; Auto numbered per branch by dSTaxApplyLog): the
-- day's service tax vouchers (bFriTrans) move the logged tax from the P&L head to the tax head.
IF OBJECT_ID('STaxApplyLog') IS NULL
CREATE TABLE STaxApplyLog (
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  RefDate datetime,
  RefNo int,
  ModuleID smallint,
  Rate money,
  ExemptionRate money,
  LedgerCode numeric(18,0),
  SubLedgerCode varchar(20),
  DetailTaxFlag smallint,
  Amount money,
  VoucherNo int,
  IBITNo varchar(20),
  ChargesType smallint,
  Charges money,
  PatternNo varchar(10),
  BillAmount money,
  ExemptionAmt money,
  PLAcno numeric(18,0),
  TerminalID smallint,
  AuthoInd smallint,
  SupUserID int,
  SupRunDate datetime,
  OprUserId int,
  OprRunDate datetime,
  TaxCode smallint,
  PartyAcno numeric(18,0),
  Status smallint,
  RefTable smallint,
  PLRefNo int,
  PRIMARY KEY (BranchCode, Auto)
)
GO

-- Action codes of direct charges (bActioncode) and their sub-codes (bActionSubcode, numbered max + 1
-- within an action code).
IF OBJECT_ID('ActionCode') IS NULL
CREATE TABLE ActionCode (
  Code smallint NOT NULL,
  Descr varchar(100),
  ShortDescr varchar(20),
  PRIMARY KEY (Code)
)
GO
IF OBJECT_ID('ActionSubcode') IS NULL
CREATE TABLE ActionSubcode (
  ActionCode smallint NOT NULL,
  SubCode smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (ActionCode, SubCode)
)
GO
-- Banking cash transaction tax: the rates per branch, account type and customer base type
-- (bBCTTParameters; Auto numbered by the server) and the tax taken on each cash withdrawal
-- (bBCTTTransactions, one row per branch, date and Auto).
IF OBJECT_ID('BCTTParameters') IS NULL
CREATE TABLE BCTTParameters (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  AccountType smallint,
  CustomerBaseType smallint,
  Limit money,
  Tax money,
  PayableAcno numeric(18,0),
  MinTaxAmt money,
  MaxTaxAmt money,
  GLAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('BCTTTransactions') IS NULL
CREATE TABLE BCTTTransactions (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  Amount money,
  TaxPercent real,
  TaxAmount money,
  Particulars varchar(255),
  Status smallint,
  GLAcno numeric(18,0),
  VoucherGen smallint,
  VoucherGenForNodal smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- Commission and charge slabs of a charge pattern (bCommission).
CREATE TABLE Commission (
  Auto int NOT NULL, ChargesID smallint, ChgType varchar(10), PaternCode smallint, PaternName varchar(100),
  Slab smallint, FromRS money, ToRS money, Flat money, Base money, Minimum money, PartOf money, Charge money,
  Percentage money, Round smallint, Maximum money, PRIMARY KEY (Auto)
)
GO
-- Commitment charges worked out on limits (dChargeCalc inserts its values by position, in this order;
-- Status 1 for a projection, 2 otherwise).
CREATE TABLE CommitmentChg (
  BranchCode int, Acno numeric(18,0), TrnDate datetime, Limit money, dp money, MinAmtOfInt money,
  IntRate decimal(9,4), Actualint money, ReceivedInt money, Status smallint
)
GO
-- Direct charges and their PL heads (dTrnDirectChargesMst).
CREATE TABLE DirectChargesMst (
  Auto int NOT NULL, ChargesNo smallint, Charges varchar(100), PLAcNo numeric(18,0), Opr smallint, EntryTime datetime,
  Status smallint, PRIMARY KEY (Auto)
)
GO

-- Turnover-based other charges per account type (bOtherChgPattern).
CREATE TABLE OtherChgPattern (
  AcType smallint NOT NULL,
  ChargesType smallint NOT NULL,
  NoofTimesTO smallint,
  ChargesPer decimal(9,4),
  PLAcNo numeric(18,0),
  LimitDP smallint,
  PRIMARY KEY (AcType, ChargesType)
)
GO
-- Service tax raised on charges (bSTaxReceiveLog), keyed by branch and Auto.
CREATE TABLE STaxReceiveLog (
  Auto int NOT NULL,
  BranchCode int NOT NULL,
  RefDate datetime,
  RefNo int,
  ModuleID smallint,
  Rate decimal(9,4),
  ExemptionRate decimal(9,4),
  LedgerCode numeric(18,0),
  SubLedgerCode varchar(50),
  DetailTaxFlag smallint,
  Amount money,
  VoucherNo int,
  IBITNo varchar(50),
  ChargesType smallint,
  Charges money,
  PatternNo varchar(20),
  BillAmount money,
  ExemptionAmt money,
  PLAcno numeric(18,0),
  TerminalID smallint,
  AuthoInd smallint,
  SupUserID int,
  SupRunDate datetime,
  OprUserId int,
  OprRunDate datetime,
  TaxCode smallint,
  PartyAcno numeric(18,0),
  Status smallint,
  RefTable smallint,
  PLRefNo int,
  PRIMARY KEY (BranchCode, Auto)
)
GO
-- Charges recovered directly from an account (bTrnDirectChargesEntry), numbered by Auto.
CREATE TABLE TrnDirectChargesEntry (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  DailyAuto int,
  Amount money,
  ChargesType int,
  BranchCode int,
  Status smallint,
  TrnDate datetime,
  RefChargesNo int,
  staxPattern smallint,
  staxType smallint,
  StaxAmt money,
  ActionCode smallint,
  SubCode smallint,
  PRIMARY KEY (Auto)
)
GO
-- VAT paid to the government (bTrnVATPayment), one row a voucher (date, voucher number, branch).
CREATE TABLE TrnVATPayment (
  BranchCode int NOT NULL,
  DailyTrnNo int NOT NULL,
  TrnDate datetime NOT NULL,
  fromdate datetime,
  todate datetime,
  PartyName varchar(100),
  SectionNo varchar(20),
  Particulars varchar(255),
  PaymentDate datetime,
  PaymentBank varchar(100),
  PaymentBranch varchar(100),
  PaymentOpr int,
  PaymentSup int,
  PaymentRemarks varchar(255),
  VATAmount money,
  VATonAmount money,
  PaymentMode smallint,
  DailyAuto int,
  VATPatternNo smallint,
  Status int,
  PRIMARY KEY (BranchCode, DailyTrnNo, TrnDate)
)
GO
-- GL/PL heads that VAT applies to, with their pattern and the head VAT is credited to (bVATGLPLMaster).
CREATE TABLE VATGLPLMaster (
  GlPlAcNo numeric(18,0) NOT NULL,
  IsTaxApplicable smallint,
  vatPatternNo varchar(20),
  Clause varchar(100),
  AcNoForCredit numeric(18,0),
  Operator int,
  EntryNode int,
  IsAuthorised smallint,
  Supervisor int,
  AuthoriseNode int,
  Status int,
  VATAppliedOnAmount money,
  DRVatAmount money,
  VATFromDate datetime,
  VATToDate datetime,
  TaxPatternNo varchar(20),
  CertificateNo varchar(50),
  ReturnFormNo varchar(50),
  PRIMARY KEY (GlPlAcNo)
)
GO
-- VAT rate patterns (bVATPattern), numbered by Auto.
CREATE TABLE VATPattern (
  Auto int NOT NULL,
  PatternNo varchar(20),
  EffectiveFrom datetime,
  EffectiveTo datetime,
  PatternDesc varchar(100),
  Limit money,
  Rate decimal(9,4),
  Operator int,
  Supervisor int,
  Status smallint,
  IsAuthorised smallint,
  EntryNode int,
  AuthoriseNode int,
  PRIMARY KEY (Auto)
)
GO
-- Charges an account is spared (bSkipcharges), one row an account.
CREATE TABLE SkipCharges (
  Acno numeric(18,0) NOT NULL,
  MobCharges money,
  chg1 smallint,
  chg2 smallint,
  chg3 smallint,
  opr int,
  Entrynode int,
  CorrEntrynode int,
  status smallint,
  EntryTime datetime,
  Corropr int,
  CorrTime datetime,
  PRIMARY KEY (Acno)
)
GO
-- Charges waived for an account on a day (bChargesWaiver: a percentage or flat amount of a charge type; Auto from
-- GetNextAutoNo, the key it saves by; read by account, date and charge type where a charge is raised).
CREATE TABLE ChargesWaiver (
  Auto int NOT NULL, Acno numeric(18,0), BranchCode int, TrnDate datetime, ChargesType smallint, Percentage money,
  FlatAmount money, Status smallint, Operator int, PRIMARY KEY (Auto)
)
GO
-- VAT patterns by period (dVATPattern reads them by pattern number and date).
CREATE TABLE VATTaxPattern (
  PatternNo varchar(20),
  PatternDesc varchar(100),
  EffectiveFrom datetime,
  EffectiveTo datetime
)
GO
