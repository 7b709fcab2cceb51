-- Alerts, AML and suspicious customers: alert types, the alert pool, the alert parameters per
-- customer and customer type (a card's welcome message reads them), and suspicious-customer marks.
-- Plain SQL Server DDL; columns and types as bAlertMaster/bAlerts/bSuspiciousCustomer and their data
-- classes (dALERTMaster, dAlerts, dSuspiciousCustomer, dCustomerAlerts) name them. Batches are split
-- on lines holding just GO.

-- Alert types with the addresses they go to (bAlertMaster); dALERTMaster numbers Auto.
CREATE TABLE AlertMaster (
  Auto int NOT NULL,
  AlertType smallint,
  eMailId varchar(100),
  MobileNumber varchar(20),
  EmailCC varchar(200),
  eMailBCC varchar(200),
  status smallint,
  Opr int,
  EntryNode int,
  PRIMARY KEY (Auto)
)
GO
-- The alert pool: one row an SMS/e-mail to send (bAlerts, dAlerts numbers Auto).
CREATE TABLE Alerts (
  Auto int NOT NULL,
  AlertType smallint,
  Acno numeric(18,0),
  CustomerNumber int,
  MobileNumber varchar(20),
  ProviderId int,
  email varchar(100),
  emailAlert smallint,
  MobileAlert smallint,
  eBankingAlert smallint,
  eBankingCount smallint,
  EmailSubject varchar(200),
  Message varchar(1000),
  Priority smallint,
  EntryDate datetime,
  SMSSentDate datetime,
  EmailSentDate datetime,
  UserID int,
  NodeID int,
  ModuleID int,
  VoucherType int,
  VoucherTakeFrom int,
  DailyAuto int,
  BatchId int,
  PRIMARY KEY (Auto)
)
GO
-- Alert settings per customer (language and whether live).
CREATE TABLE CustomerAlertParameters (
  CustId int NOT NULL,
  AlertCode smallint NOT NULL,
  LangCode smallint,
  IsLive smallint,
  EmailAlert smallint,
  PRIMARY KEY (CustId, AlertCode)
)
GO
-- Alert settings per customer base type and type (an ATM welcome message reads them).
CREATE TABLE CustTypeAlertParameters (
  CustomerBaseType smallint NOT NULL,
  CustomerType smallint NOT NULL,
  AlertCode smallint NOT NULL,
  IsLive smallint,
  EmailAlert smallint,
  PRIMARY KEY (CustomerBaseType, CustomerType, AlertCode)
)
GO
-- Suspicious marks on customers (bSuspiciousCustomer); dSuspiciousCustomer numbers AutoId.
CREATE TABLE SuspiciousCustomer (
  autoid int NOT NULL,
  Custno int,
  branchcode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  EntryDate datetime,
  Remarks varchar(500),
  SuspDate datetime,
  markind smallint,
  PRIMARY KEY (autoid)
)
GO

-- Alert types and their message texts per language (LangCode 0 = the default text).
IF OBJECT_ID('AlertParametersNew') IS NULL
CREATE TABLE AlertParametersNew (
  AlertType int NOT NULL,
  LangCode int NOT NULL,
  Descr varchar(100),
  AlertDescr varchar(500),
  MsgType smallint,
  PRIMARY KEY (AlertType, LangCode)
)
GO
-- Alert languages (bAlertParameterLang; Code numbered max + 1).
IF OBJECT_ID('AlertParameterLang') IS NULL
CREATE TABLE AlertParameterLang (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO

-- Changes of an account's risk category (bRiskCategoryHistory).
CREATE TABLE RiskCategoryHistory (
  AutoNo int NOT NULL,
  AcNo numeric(18,0),
  OldDrRiskCategory smallint,
  NewDrRiskCategory smallint,
  DrTurnOver money,
  OldCrRiskCategory smallint,
  NewCrRiskCategory smallint,
  CrTurnOver money,
  OldRiskCategoryTran smallint,
  NewRiskCategoryTran smallint,
  ChangeBy smallint,
  EntryOpr int,
  EntryNode int,
  EntryDate datetime,
  EntryTime datetime,
  LastAutoNo int,
  DailyAuto int,
  PRIMARY KEY (AutoNo)
)
GO
-- Transactions marked suspicious (bSuspiciousCustomer.GenerateSuspiciousTransaction through
-- bTrnSuspiciousDetails), one row a voucher: keyed by its date, branch and auto as dTrnSuspiciousDetails reads them.
CREATE TABLE TrnSuspiciousDetails (
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  CrDrInd smallint,
  Amount money,
  SuspiciousCode smallint,
  Status smallint,
  IsExported tinyint,
  ExportDate datetime,
  MarkOpr int,
  MarkNode int,
  MarkTime datetime,
  UnMarkOpr int,
  UnMarkNode int,
  UnMarkTime datetime,
  Authorised smallint,
  Supervisor int,
  AuthoNode int,
  isFromtrn smallint,
  PRIMARY KEY (TrnDate, BranchCode, Auto)
)
GO
-- Reasons a transaction is suspicious, one row per code and language (a statistics list of dStatistics).
CREATE TABLE SuspiciousTypes (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- The SMS gateway account circulars go out through (dStatementByEmail reads row Auto 1).
CREATE TABLE URLSMSParameters (
  Auto int NOT NULL,
  OwnerName varchar(100),
  APIUserID varchar(100),
  APIPassword varchar(100),
  OwnerNamePromo varchar(100),
  APIUserIDPromo varchar(100),
  APIPasswordPromo varchar(100),
  EntryOpr int,
  EntryDate datetime,
  EntryNode int,
  LastCorrOpr int,
  LastCorrDate datetime,
  LastCorrNode int,
  UserID varchar(100),
  UPassword varchar(100),
  PRIMARY KEY (Auto)
)
GO

-- Authorities that order a customer black-listed (bInstructingAuthority / dInstructingAuthority;
-- BlackListedCustomers.InstructingAuthority names one).
CREATE TABLE InstructingAuthority (
  Code int NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
