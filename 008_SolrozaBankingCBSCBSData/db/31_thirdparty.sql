-- Third-party products (J31): insurance types and premium requests, mutual-fund and bullion
-- transactions, bullion rates and commemorative coins. Plain SQL Server DDL, loaded through the SQL
-- Server stand-in (not a real server); columns as bInsuranceType, bInsurancePremiumRequest,
-- bMutualFundTrans, bBullionTrans, bBullionRates and bCommemoRativeMst fill them.

-- An insurance company's schemes (bInsuranceType), numbered by dInsuranceType.
CREATE TABLE InsuranceType (
  Code smallint NOT NULL,
  CompCode int NOT NULL,
  Name varchar(100),
  PRIMARY KEY (Code, CompCode)
)
GO
-- A premium due on a policy and its collection (bInsurancePremiumRequest): Auto left to the server,
-- RecordNo numbered by dInsurancePremiumRequest.
CREATE TABLE InsurancePremiumRequest (
  Auto int IDENTITY(1,1) NOT NULL,
  RecordNo int,
  PolicyNumber numeric(18,0),
  DueDate datetime,
  PremiumAmount money,
  PolicyHolderName varchar(100),
  ValidUpto datetime,
  DebitAccountNo numeric(18,0),
  ModeofPayment numeric(18,0),
  RecDate datetime,
  RecAmount money,
  IsProcess smallint,
  ProcessDate datetime,
  Status smallint,
  DailyAuto int,
  BranchCode int,
  Remarks varchar(255),
  DueFor varchar(50),
  ESCTrnDate datetime,
  ESCAmont money,
  MICRcode int,
  DestAcNo numeric(18,0),
  DestAcType int,
  ESCClientRef int,
  PremiumUpTo datetime,
  InsuranceType smallint,
  Sumassure money,
  InsurancePartyCrAcNo numeric(18,0),
  Premiumtype varchar(5),
  UserID varchar(50),
  UserAddress varchar(255),
  UserEmail varchar(100),
  UserMobileNo varchar(20),
  CartType smallint,
  CardNo numeric(18,0),
  Curreny varchar(5),
  PGRefNo varchar(50),
  PGResponse varchar(255),
  ClgAuto int,
  CreditAcNo numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- Mutual-fund units bought (CRDR 1) or sold for a demat client (bMutualFundTrans); Auto numbered by dMutualFundTrans.
CREATE TABLE MutualFundTrans (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  CRDR smallint,
  DPID varchar(20),
  ClientId numeric(18,0),
  OffMarket smallint,
  SettlementDate datetime,
  SettlementNo varchar(30),
  Fund int,
  Scheme int,
  Status smallint,
  Amount money,
  EntryOpr smallint,
  EntrySpr smallint,
  Authorised smallint,
  EntryNode smallint,
  EntryDate datetime,
  OrgDate datetime,
  Units decimal(19,4),
  Rate decimal(19,4),
  SUnits decimal(19,4),
  PRIMARY KEY (Auto)
)
GO
-- Bullion bought (CRDR 1) or sold (CRDR 2) for a client (bBullionTrans); Auto numbered by dBullionTrans.
CREATE TABLE BullionTrans (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  CRDR smallint,
  DPID varchar(20),
  ClientId numeric(18,0),
  PurchaseDate datetime,
  Quantity decimal(19,4),
  Rate decimal(19,4),
  Status smallint,
  EntryOpr smallint,
  EntrySpr smallint,
  Authorised smallint,
  EntryNode smallint,
  EntryDate datetime,
  Type smallint,
  PRIMARY KEY (Auto)
)
GO
-- A bullion type's rate of a day (bBullionRates).
CREATE TABLE BullionRates (
  BullionType smallint NOT NULL,
  RateDate datetime NOT NULL,
  Rate money,
  EntryTime datetime,
  EntryOpr int,
  EntryNode int,
  CurrencyCode varchar(3),
  BooleanCategory smallint,
  Margin money,
  PRIMARY KEY (BullionType, RateDate)
)
GO
-- Commemorative coins (bCommemoRativeMst) with the GL heads their stock and sale go to.
CREATE TABLE CommemoRativeMst (
  Auto int NOT NULL,
  code varchar(20),
  Currency varchar(3),
  Description varchar(100),
  FaceValue money,
  SellValue money,
  BalanceGlAcno numeric(18,0),
  IncomeGlAcno numeric(18,0),
  Status int,
  Operator int,
  EntryNode int,
  EntryTime datetime,
  CreditGLAcno numeric(18,0),
  LostPLAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- Share scripts (companies) the DP/share trading deals in (bShareScriptMaster), numbered by Auto.
CREATE TABLE ShareScriptMaster (
  Auto int NOT NULL,
  ScriptCode varchar(50),
  CompanyName varchar(100),
  ShareNature varchar(50),
  StockExchg smallint,
  LastPrice money,
  LastPriceDate datetime,
  FaceValue money,
  Margin decimal(9,4),
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PaidCapital money,
  FIIWarning money,
  NRIwarning money,
  FIIOver money,
  NRIOver money,
  Contact varchar(100),
  ISIMCode varchar(50),
  Address1 varchar(255),
  Address2 varchar(255),
  Address3 varchar(255),
  City int,
  Pin varchar(20),
  SecNature int,
  CorrectionOpr int,
  CorrectionSpr int,
  TrnBase int,
  TrnNature int,
  BuyingMargin decimal(9,4),
  SellingMargin decimal(9,4),
  PRIMARY KEY (Auto)
)
GO
-- Transporters (bTransportMaster), per code and branch.
CREATE TABLE TransportMaster (
  Code int NOT NULL,
  TransportName varchar(100),
  Address1 varchar(255),
  Address2 varchar(255),
  Address3 varchar(255),
  City varchar(50),
  branchCode int NOT NULL,
  Status smallint,
  Operator smallint,
  supervisor smallint,
  PRIMARY KEY (Code, branchCode)
)
GO
-- Market prices of a share script by date (bShareRateHistory), numbered by Auto.
CREATE TABLE ShareRateHistory (
  Auto int NOT NULL,
  ScriptCode varchar(50),
  EffectiveDate datetime,
  Price money,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Insurance sold with a voucher (bTppInsuranceTrn), one row a voucher.
CREATE TABLE TppInsuranceTrn (
  TrnDate datetime NOT NULL,
  Acno numeric(18,0),
  DailyAuto int NOT NULL,
  TPPAuto int,
  IsCustomer smallint,
  CustNo int,
  AgentCode int,
  InsuCompany int,
  InsuranceType int,
  InsurancePeriod int,
  InsuranceDate datetime,
  InsuranceAmount money,
  InsuRenewalDate datetime,
  InsuMaturityAmt money,
  PremiumFreq int,
  PremiumAmount money,
  Opr int,
  Spr int,
  Status tinyint,
  Authorised tinyint,
  PRIMARY KEY (TrnDate, DailyAuto)
)
GO
-- Vendors paid through other payments (bVendorMaster), by code.
CREATE TABLE VendorMaster (
  Code int NOT NULL,
  SelfBankAcNo numeric(18,0),
  OtherBankAcNo numeric(18,0),
  OtherBankAcDetail varchar(255),
  Name varchar(100),
  VendorAddress1 varchar(255),
  VendorAddress2 varchar(255),
  VendorAddress3 varchar(255),
  VendorCity varchar(50),
  VendorPin varchar(20),
  Phone1 varchar(30),
  Phone2 varchar(30),
  ContactPerson varchar(100),
  WithholdingChgPerc decimal(9,4),
  EntyOpr int,
  EntryNode int,
  EntryDate datetime,
  Entrytime datetime,
  Status smallint,
  DefaultTaxPattern varchar(20),
  PRIMARY KEY (Code)
)
GO
-- Mutual fund units sold with a voucher (bTPPMutualFundTrn), one row a voucher.
CREATE TABLE TppMutualFundTrn (
  TrnDate datetime NOT NULL,
  Acno numeric(18,0),
  DailyAuto int NOT NULL,
  TPPAuto int,
  IsCustomer smallint,
  CustNo int,
  AgentCode int,
  Company int,
  FundScheme int,
  FundDate datetime,
  Amount money,
  NoofUnits decimal(18,4),
  NAVPRICE decimal(18,4),
  YieldBenchMark decimal(9,4),
  ActualYield decimal(9,4),
  EntryLoadChg money,
  ExitLoadChg money,
  Opr int,
  Spr int,
  Status tinyint,
  Authorised tinyint,
  PRIMARY KEY (TrnDate, DailyAuto)
)
GO
-- Third-party products (bonds, deposits of others) sold at a branch (bTrnThirdPartyProduct), keyed by branch, date and auto.
CREATE TABLE TrnThirdPartyProduct (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  ProductCode int,
  ApplicantName varchar(100),
  ApplicantAdd1 varchar(100),
  ApplicantAdd2 varchar(100),
  ApplicantAdd3 varchar(100),
  ApplicantCity varchar(100),
  ApplicantPin varchar(20),
  FormNumber varchar(30),
  ApplicationDate datetime,
  PrincipalAmount money,
  AmountReceive money,
  PeriodYear smallint,
  PeriodMonth smallint,
  PeriodDays smallint,
  Rate decimal(9,4),
  Units decimal(18,4),
  Status varchar(10),
  BrokerCode smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
