-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Limits, credit lines and securities: the security captions, the security data of a limit and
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

-- Premium slabs of a limit's insurance (bInsuranceSlabDetails; SerialNo numbered per account, limit, security code
-- and serial by dInsuranceSlabDetails, which selects a row by the five).
CREATE TABLE InsuranceSlabDetails (
  BranchCode int, Acno numeric(18,0) NOT NULL, LimitNumber smallint NOT NULL, SecurityCode smallint NOT NULL,
  SecuritySrNo smallint NOT NULL, SerialNo smallint NOT NULL, RiskFactor smallint, SlabAmount money, Add1 varchar(100),
  Add2 varchar(100), City varchar(50), Remarks varchar(200), CreatedOn datetime, ModifiedOn datetime, Flag smallint,
  Status smallint, Operator int, Supervisor int,
  PRIMARY KEY (Acno, LimitNumber, SecurityCode, SecuritySrNo, SerialNo)
)
GO
-- The slabs of an insurance master (bInsuranceSlabDtl through bInsuranceMaster's collection; SerialNo numbered per
-- account, limit and security serial by dInsuranceSlabDtl, which selects a row by the four, as InsuranceMaster is
-- keyed by the account's limit).
CREATE TABLE InsuranceSlabDtl (
  BranchCode int, Acno numeric(18,0) NOT NULL, LimitNo smallint NOT NULL, SecurityCode smallint, SecuritySrNo smallint NOT NULL,
  SerialNo smallint NOT NULL, RiskFactor smallint, SlabAmount money, Add1 varchar(100), Add2 varchar(100), City varchar(50),
  Remarks varchar(200), Flag int, DummyNode smallint, CustNo int, CustSecLineNo int,
  PRIMARY KEY (Acno, LimitNo, SecuritySrNo, SerialNo)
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

-- Securities of agricultural and other advances, one row per security of a limit (Acno, LimitNumber),
-- read by the society and security-register reports (clsSociety, clsVELTAZOReport, dDCBTdStatement).
IF OBJECT_ID('AgrLiveStockSecurity') IS NULL
CREATE TABLE AgrLiveStockSecurity (
  Acno numeric(18,0),
  LimitNumber int,
  SecName smallint,
  Name varchar(100),
  Class varchar(50),
  Breed varchar(50),
  Qty int,
  LiveStkValue money
)
GO
IF OBJECT_ID('AgrLandSecurity') IS NULL
CREATE TABLE AgrLandSecurity (
  Acno numeric(18,0),
  LimitNumber int,
  LandClass smallint,
  OwnerName varchar(100),
  Address varchar(255),
  RevNo varchar(50),
  Area numeric(18,2),
  LandValue money
)
GO
IF OBJECT_ID('AgrCropSecurity') IS NULL
CREATE TABLE AgrCropSecurity (
  Acno numeric(18,0),
  LimitNumber int,
  Season varchar(50),
  CropName varchar(100),
  CultivatedArea numeric(18,2),
  ProducedAcer numeric(18,2),
  Unit varchar(20),
  CropValue money
)
GO
IF OBJECT_ID('AgrFarmMachSecurity') IS NULL
CREATE TABLE AgrFarmMachSecurity (
  Acno numeric(18,0),
  LimitNumber int,
  MachName varchar(100)
)
GO
IF OBJECT_ID('AgrFisheriesSecurity') IS NULL
CREATE TABLE AgrFisheriesSecurity (
  Acno numeric(18,0),
  LimitNumber int,
  ItemName varchar(100)
)
GO
-- Farm machinery and fisheries details of an account as the advance statement prints them.
IF OBJECT_ID('AgrFarmMachSec') IS NULL
CREATE TABLE AgrFarmMachSec (
  Acno numeric(18,0),
  MachName varchar(100),
  Description varchar(255),
  EsitCost money,
  LandArea numeric(18,2),
  AnnualUsage varchar(50),
  MachValue money
)
GO
IF OBJECT_ID('AgrFisheriesSec') IS NULL
CREATE TABLE AgrFisheriesSec (
  Acno numeric(18,0),
  Item varchar(100),
  Description varchar(255),
  Area numeric(18,2),
  Qty int,
  ItemValue money
)
GO
-- Bonds pledged against an advance (CompanyCode = ScriptMaster.Code).
IF OBJECT_ID('BondSecurity') IS NULL
CREATE TABLE BondSecurity (
  Acno numeric(18,0),
  CompanyCode int,
  CertificateNo varchar(50),
  NoOfBonds int,
  BondDate datetime,
  BondAmount money,
  MaturityDate datetime,
  MaturityAmount money
)
GO
-- Property securities of an advance as the PRT and security reports read them.
IF OBJECT_ID('AdvanceSecurity') IS NULL
CREATE TABLE AdvanceSecurity (
  SecurityId int NOT NULL,
  Acno numeric(18,0),
  LimitNumber int,
  BranchCode int,
  SecurityCode int,
  SerialNumber int,
  Name varchar(100),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  RevenueSurveyNo varchar(50),
  CitySurveyNo varchar(50),
  FinalPlotNo varchar(50),
  SubPlotNo varchar(50),
  BlockNo varchar(50),
  WardNumber varchar(50),
  TPSchemeNo varchar(50),
  TitleRectNo varchar(50),
  TitleDate datetime,
  NorthBoundry varchar(100),
  SouthBoundry varchar(100),
  EastBoundry varchar(100),
  WestBoundry varchar(100),
  CarpetAres numeric(18,2),
  AdvocateName varchar(100),
  ValuerName varchar(100),
  ValuationDate datetime,
  ValuationAmount money,
  InsurableAmount money,
  SecurityValue money,
  Status smallint,
  PRIMARY KEY (SecurityId)
)
GO

-- Auctions of a branch (bAuctionMst; AuctionNumber numbered max + 1) and the bidders licensed to take
-- part (bBidderMst; Auto numbered max + 1); Status 9 = deleted.
IF OBJECT_ID('AuctionMaster') IS NULL
CREATE TABLE AuctionMaster (
  AuctionNumber int NOT NULL,
  BranchCode int NOT NULL,
  AuctionDate datetime,
  EntryDate datetime,
  AuctionAmount money,
  CurrencyFrom varchar(10),
  CurrencyTo varchar(10),
  AuctionType smallint,
  SettlementDate datetime,
  CutOffRate numeric(18,6),
  Remarks varchar(255),
  Operator int,
  Supervisor int,
  Authorised tinyint,
  Status tinyint,
  BidSelectionOpr int,
  BidSelectionSpr int,
  CorrDate datetime,
  CorrOpr int,
  CorrSpr int,
  CorrNode int,
  OldAuctionDate datetime,
  OldAuctionAmount money,
  OldCurrencyFrom varchar(10),
  OldCurrencyTo varchar(10),
  OldAuctionType smallint,
  OldRemarks varchar(255),
  PRIMARY KEY (AuctionNumber, BranchCode)
)
GO
IF OBJECT_ID('BidderMaster') IS NULL
CREATE TABLE BidderMaster (
  Auto smallint NOT NULL,
  BidderName varchar(100),
  LicenseNumber varchar(50),
  PlaceOfIssue varchar(100),
  IsBlackListed smallint,
  Remarks varchar(255),
  Operator int,
  Supervisor int,
  Authorised tinyint,
  Status tinyint,
  Sign tinyint,
  Photo tinyint,
  PRIMARY KEY (Auto)
)
GO

-- A customer's securities by credit line (dCustomerSecurityMaster).
CREATE TABLE CustomerSecurityMaster (
  CustNo int NOT NULL, SecurityCrLineNo smallint NOT NULL, BranchCode int, SecurityBaseCode smallint,
  SecurityCode smallint, SecurityValue money, EffectiveDate datetime, RenewalDate datetime, Margin decimal(9,4),
  DrawingPower money, UsedAmount money, Remarks varchar(255), Status smallint, Authorised smallint, Operator int,
  Supervisor int, EntryNode int, AuthorisationNode int, StockFreq smallint, InspFreq smallint, InspBy varchar(50),
  InspDate datetime, InspRenewalDate datetime, IsChargesReg smallint, RegistrationDate datetime,
  ReceiptRef varchar(50), AuthorityNature varchar(50), ShadowUsedAmt money, MaxRenesalDate datetime, PRIMARY KEY (CustNo, SecurityCrLineNo)
)
GO
-- The field values of a customer security (dCustomerSecurityData).
CREATE TABLE CustomerSecurityData (
  CustNo int NOT NULL, SecurityCrLineNo smallint NOT NULL, SerialNumber smallint NOT NULL,
  FieldNumber smallint NOT NULL, BranchCode int, SecurityBaseCode smallint, SecurityCode smallint,
  Caption varchar(100), ValueV varchar(255), ValueN money, ValueD datetime, Status smallint, SecurityType smallint, PRIMARY KEY (CustNo, SecurityCrLineNo, SerialNumber, FieldNumber)
)
GO

-- Rating revisions of a borrower's rate and limit (bRATINGREVISION, numbered by Code).
CREATE TABLE RatingRevision (
  Code int NOT NULL,
  CBSAcNo numeric(18,0),
  ApprovalDate datetime,
  OldRate decimal(9,4),
  NewRate decimal(9,4),
  OldLimit money,
  NewLimit money,
  OldGrade smallint,
  NewGrade smallint,
  ApplyDate datetime,
  Opr int,
  Spr int,
  NodeId int,
  Status smallint,
  Authorised smallint,
  AuthoNode int,
  PRIMARY KEY (Code)
)
GO
-- Premises taken as security for a limit (society and loan reports).
CREATE TABLE PremisesSecurity (
  Acno numeric(18,0),
  LimitNumber smallint,
  SerialNumber int,
  PremisesType smallint,
  Area varchar(100),
  SecurityValue money,
  ProNoteNo varchar(50),
  TotalValue money,
  MarketValue money,
  TaxRecDt datetime,
  TaxPaidUpto datetime,
  TaxFrom datetime,
  TaxAmount money,
  Status smallint
)
GO
-- Property details of a security (clsReport3 joins them to SecurityMaster).
CREATE TABLE PropertySecMast (
  SecurityId int,
  SecurityBaseCode smallint,
  Name varchar(100),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100)
)
GO
-- Credit line of a region under a bank credit line (bRegionCreditLine).
CREATE TABLE RegionCreditLine (
  BankCrLineNo int NOT NULL,
  RegionCode int NOT NULL,
  BranchCode int,
  Amount money,
  UsedAmount money,
  Status smallint,
  Authorised smallint,
  Operator int,
  Supervisor int,
  Remarks varchar(255),
  EntryDatetime datetime,
  PRIMARY KEY (BankCrLineNo, RegionCode)
)
GO
-- Quarterly stock/QIS statements due and received per account (bQISTransaction, saved by account,
-- month and year); loaded before 25_closure.sql, whose guarded QISTransaction holds Acno alone.
IF OBJECT_ID('QISTransaction') IS NULL
CREATE TABLE QISTransaction (
  Acno numeric(18,0) NOT NULL,
  BranchCode int,
  QISMth int NOT NULL,
  QISYr int NOT NULL,
  TrnDate datetime,
  QISRecdDate datetime,
  DueDate datetime,
  Remarks varchar(255),
  ActionTaken int,
  Operator int,
  Supervisor int,
  Authorised int,
  PRIMARY KEY (Acno, QISMth, QISYr)
)
GO
-- Stock statements against a limit or a customer's security line (bStockTransaction), numbered by Auto.
CREATE TABLE StockTransaction (
  Auto int NOT NULL,
  Acno numeric(18,0),
  BranchCode int,
  SecurityCode smallint,
  StockMth smallint,
  StockYr int,
  CustNo int,
  DueDate datetime,
  StockValue money,
  StockDate datetime,
  DPEffectiveDate datetime,
  Remarks varchar(255),
  Margin decimal(9,4),
  DrawingPower money,
  Operator int,
  TrnDate datetime,
  Supervisor int,
  AuthoDate datetime,
  Authorised smallint,
  LimitNo smallint,
  CustSecLineNo int,
  AgainstCustSecLine smallint,
  BookDebts money,
  Creditors money,
  BDMargin decimal(9,4),
  PRIMARY KEY (Auto)
)
GO
-- Bids entered for a foreign currency auction (bTrnAuctionEntry), numbered by Auto.
CREATE TABLE TrnAuctionEntry (
  Auto int NOT NULL,
  AuctionDate datetime,
  AuctionNumber numeric(18,0),
  LicenseNumber varchar(50),
  BidFormNumber numeric(18,0),
  Amount1 money,
  Rate1 decimal(9,4),
  Amount2 money,
  Rate2 decimal(9,4),
  Selected1 smallint,
  Selected2 smallint,
  SelectedAmount1 money,
  SelectedAmount2 money,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status tinyint,
  BranchCode int,
  SettAmount1 money,
  SettAmount2 money,
  SettAuthorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Securities taken out of or put back into custody (bSecurityTrans), numbered by Auto.
CREATE TABLE SecurityTrans (
  Auto int NOT NULL,
  BranchCode int,
  SecurityId int,
  TrnDate datetime,
  TrnType smallint,
  AcNo numeric(18,0),
  Remarks varchar(255),
  Opr smallint,
  Spr smallint,
  EntryTime datetime,
  EntryNode smallint,
  Authorised smallint,
  AuthoNode smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Auctions of a defaulted loan's security with their cancellation and settlement (bSecurityAuctionMst), numbered by AutoNo.
CREATE TABLE SecurityAuctionMst (
  AutoNo int NOT NULL,
  BranchCode int,
  AuctionDate datetime,
  AcNo numeric(18,0),
  SecurityValue money,
  LoanAmount money,
  OutstandingBalance money,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  EntryTime datetime,
  Authorised smallint,
  Status smallint,
  AuthoDate datetime,
  AuthoOpr int,
  AuthoNode int,
  AuthoTime datetime,
  CancelDate datetime,
  CancelOpr int,
  CancelNode int,
  CancelTime datetime,
  CancelRemarks varchar(255),
  CancelAuthDate datetime,
  CancelAuthOpr int,
  CancelAuthNode int,
  CancelAuthTime datetime,
  SettleDate datetime,
  SettleOpr int,
  SettleNode int,
  SettleTime datetime,
  SettlementAmt money,
  SettleAuthDate datetime,
  SettleAuthOpr int,
  SettleAuthNode int,
  SettleAuthTime datetime,
  DailyAuto int,
  PRIMARY KEY (AutoNo)
)
GO
-- Earlier values of a security's data fields (bSecurityDataHistory), one row per field and correction.
CREATE TABLE SecurityDataHistory (
  BranchCode int,
  Acno numeric(18,0),
  LimitNumber smallint,
  SerialNumber smallint,
  SecurityBaseCode smallint,
  SecurityCode smallint,
  FieldNumber smallint,
  Caption varchar(100),
  ValueV varchar(100),
  ValueN money,
  ValueD datetime,
  Status smallint,
  SecurityId int,
  SecurityType smallint,
  CorrectionID int,
  CorrDate datetime
)
GO
-- Earlier values of a security master's data fields (bSecurityMastDetHistory).
CREATE TABLE SecurityMastDetHistory (
  SecurityId int,
  SecurityBaseCode smallint,
  FieldNumber int,
  SerialNumber int,
  Caption varchar(100),
  ValueV varchar(100),
  ValueN money,
  ValueD datetime,
  Status smallint
)
GO
-- Base types of securities (clean, gold, vehicle, ...) that security natures and account types name.
CREATE TABLE SecurityBasetype (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Bids selected in a currency auction with their receipt and payment (bTrnSelectedBid), numbered by Auto.
CREATE TABLE TrnSelectedBid (
  Auto int NOT NULL,
  AuctionDate datetime,
  AuctionNumber numeric(18,0),
  LicenseNumber varchar(50),
  BidFormNumber numeric(18,0),
  Amount money,
  Rate decimal(9,4),
  BranchCode int,
  IsReceive int,
  ReceiveNode int,
  ReceiveOpr int,
  ReceiveSpr int,
  ReceiveDate datetime,
  AuthoReceiveDate datetime,
  AuthoReceiveNode int,
  ReceiveDailyAuto int,
  ReceiveCashierAuto int,
  IsPayment int,
  PaymentNode int,
  PaymentOpr int,
  PaymentSpr int,
  PaymentDate datetime,
  AuthoPaymentDate datetime,
  AuthoPaymentNode int,
  PaymentDailyAuto int,
  PaymentCashierAuto int,
  PRIMARY KEY (Auto)
)
GO
-- Registrations of a charge on a security with the authority (bSecurityChgRegHistory), numbered by Auto.
CREATE TABLE SecurityChgRegHistory (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  CustNo int,
  SecurityCode smallint,
  RegistrationDate datetime,
  ReceiptRef varchar(50),
  AuthorityNature varchar(100),
  Operator int,
  EntryDate datetime,
  Supervisor int,
  AuthoDate datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Items of a gold security with their weight (bSecuritySubDetails in clscoll.vb).
CREATE TABLE SecuritySubDetails (
  SecurityId int NOT NULL,
  SrNo smallint NOT NULL,
  ItemName varchar(100),
  Weight decimal(18,4),
  PRIMARY KEY (SecurityId, SrNo)
)
GO
-- Temporary overdrafts allowed on SB/CA accounts (dDailytransactions.InsertSBCATODEntry numbers auto).
CREATE TABLE TrnTODHistory (
  auto int NOT NULL,
  acno numeric(18,0),
  limitno smallint,
  custcrlineno int,
  trnautono int,
  trnbranchcode int,
  trndate datetime,
  operator int,
  terminalid int,
  status smallint,
  authorised smallint,
  PRIMARY KEY (auto)
)
GO
-- Documents a security nature requires (dDocumentReceiveMaster lists those not yet received).
CREATE TABLE SecurityDocument (
  SecurityNature smallint,
  DocId int
)
GO
-- Rates of securities (dSecurityRateMaster), by code.
CREATE TABLE SecurityRateMaster (
  Code int NOT NULL,
  PRIMARY KEY (Code)
)
GO
-- The columns bSecurityCaption's FillRs/FillProperties name that SecurityCaption lacked (the field's type,
-- input, limits and group).
ALTER TABLE SecurityCaption ADD
  DataType smallint,
  InputType smallint,
  DataFetchFunction varchar(255),
  MaxLength smallint,
  MinValue money,
  Maxvalue money,
  Mandatory smallint,
  VariableName varchar(100),
  GroupName varchar(100)
GO
-- The columns bSecurityDetails' FillRs/FillProperties name that SecurityDetails lacked.
ALTER TABLE SecurityDetails ADD
  BaseType smallint,
  RefAcno numeric(18,0),
  DepositType smallint,
  InterestRate decimal(9,4),
  SecRateMstCode int,
  MarginValue money,
  Mortgage smallint,
  StockFreq smallint,
  StockDate datetime,
  StockEffectiveDate datetime,
  StockRenewalDate datetime,
  InspFreq smallint,
  InspBy varchar(100),
  InspDate datetime,
  InspRenewalDate datetime,
  TotalItems int,
  InstrumentNo varchar(50),
  DurationType smallint,
  StockValidityDate datetime,
  Duration smallint,
  MarketValue money,
  PaidValue money,
  ResetValue money,
  InstallmentValue money,
  BonusValue money,
  InstrumentDate datetime,
  DueDate datetime,
  ExpiryDate datetime,
  RegistrationNo varchar(30),
  ChasisNo varchar(50),
  ModelNo varchar(50),
  EngineNo varchar(50),
  ManufactureYr smallint,
  ItemNature varchar(100),
  ItemDetails varchar(100),
  AreaofPremises varchar(100),
  PersonName varchar(100),
  AgentCode varchar(20),
  BillsRate decimal(9,4),
  Favouring varchar(100),
  ChargesDetails varchar(100),
  PurchaseDetails varchar(100),
  DiscountDetails varchar(100),
  ModeofPayment varchar(100),
  Category varchar(50),
  Particulars varchar(255),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  City varchar(50),
  PinCode varchar(20),
  Filler1 varchar(100),
  Filler2 varchar(100),
  Filler3 varchar(100),
  Filler4 varchar(100),
  Filler5 varchar(100),
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint,
  DummyNode smallint
GO
-- The columns bSuretyMaster's FillRs/FillProperties name that SuretyMaster lacked.
ALTER TABLE SuretyMaster ADD
  BranchCode int,
  DocNo varchar(50),
  DocOrgDate datetime,
  DocLastRenDate datetime,
  DocNextRenDate datetime,
  Relation smallint,
  ITaxAmount money,
  ITLastYearDate datetime,
  WealthTaxDate datetime,
  WealthTaxAmount money,
  MemberCode int,
  ShareCertiNo int,
  Remarks varchar(255),
  Status smallint,
  Operator int,
  Supervisor int,
  CorrectionOpr int,
  CorrectionSpr int,
  Authorised smallint,
  CreatedOn datetime,
  ModifiedOn datetime,
  Flag smallint
GO
-- The rate variance of a security nature and whether it applies to staff (dLimitAccount reads them
-- with the security's value).
ALTER TABLE SecurityNature ADD
  SecurityRateVariance decimal(9,4),
  SecVarianceApplyToStaff smallint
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
-- Documents received against a limit's security (bDocumentReceiveMaster through dDocumentReceiveMaster, numbered on
-- Auto and saved through UpdateDataTable; ClsReport1.GetDocumentReg, clsVELTAZOReport's document registers).
-- Loads before 25_closure.sql's one-column stand-in of it.
IF OBJECT_ID('DocumentReceiveMaster') IS NULL
CREATE TABLE DocumentReceiveMaster (
  Auto int NOT NULL,
  Acno numeric(18,0),
  BranchCode int,
  LimitNo smallint,
  SecurityNature smallint,
  SecurityId int,
  DocumentCode int,
  Date1 datetime,
  Date2 datetime,
  Number1 varchar(50),
  Number2 varchar(50),
  Quantity1 int,
  Quantity2 int,
  UnitsofMeasure1 varchar(20),
  UnitsofMeasure2 varchar(20),
  Amount1 money,
  Amount2 money,
  Reason varchar(200),
  EntryDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
