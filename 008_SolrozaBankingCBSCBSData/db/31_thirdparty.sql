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

-- The GL heads an insurance scheme's premiums go to at a branch and its nodal branch
-- (bInsuranceAcMapping / dInsuranceAcMapping).
CREATE TABLE InsuranceAcMapping (
  Auto int NOT NULL,
  BranchCode int,
  InsScheme smallint,
  InsGLAcno numeric(18,0),
  InsNodalBrGLAcno numeric(18,0),
  InsNodalLinkBrGLAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
