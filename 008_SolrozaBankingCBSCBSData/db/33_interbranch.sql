-- Inter-branch and HO reconciliation: GL transfers between branches and IBIT entries with their
-- items. Plain SQL Server DDL, loaded through the SQL Server stand-in (not a real server); columns as
-- bInterBranchGLPLTransfer, bIBITTransactions and bIBITITEM fill them.

-- A GL transfer from one branch to another (bInterBranchGLPLTransfer); dInterBranchGLPLTransfer numbers AutoNo.
CREATE TABLE InterBranchGLPLTransfer (
  AutoNo int NOT NULL,
  TransactionCode int,
  Amount money,
  DrBranchCode int,
  DebitAcNo numeric(18,0),
  DebitParti varchar(100),
  CrBranchCode int,
  CreditAcNo numeric(18,0),
  CreditParti varchar(100),
  EntryOpr int,
  EntryNode int,
  EntryDate datetime,
  EntryTime datetime,
  Authorised smallint,
  Status smallint,
  AuthOpr int,
  AuthNode int,
  AuthDate datetime,
  AuthTime datetime,
  IsCrAcknowledged smallint,
  CrAckOpr int,
  CrAckNode int,
  CrAckDate datetime,
  CrAckTime datetime,
  IsDrAcknowledged smallint,
  DrAckOpr int,
  DrAckNode int,
  DrAckDate datetime,
  DrAckTime datetime,
  IsDayEndEntryDone smallint,
  TrnDate datetime,
  TDBatchNumber int,
  PRIMARY KEY (AutoNo)
)
GO
-- IBIT items (bIBITITEM): the kinds of inter-branch entries.
CREATE TABLE IBITITEM (
  Code int NOT NULL,
  AlphaCode varchar(20),
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- An IBIT entry: originated at BranchCode, responded at RespBrCode (bIBITTransactions); Auto numbered
-- per branch and date by dIBITTransactions.
CREATE TABLE IBITTransactions (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  IBITItemCode smallint,
  RespBrCode int,
  OAcno numeric(18,0),
  OContraAcno numeric(18,0),
  RAcno numeric(18,0),
  RContraAcno numeric(18,0),
  RespDate datetime,
  CrDr smallint,
  Amount money,
  OParticulars varchar(100),
  OScrollID int,
  OTDBatchNumber int,
  OVoucherType smallint,
  OVoucherTakenFrom smallint,
  OReferenceNumber int,
  RParticulars varchar(100),
  RScrollID int,
  RTDBatchNumber int,
  RVoucherType smallint,
  RVoucherTakenFrom smallint,
  RReferenceNumber int,
  Operator int,
  Supervisor int,
  ROperator int,
  RSupervisor int,
  Status smallint,
  Authorised smallint,
  RAuthorised smallint,
  CurrencyCode varchar(3),
  CurrencyRate money,
  CurrencyAmount money,
  DayEndInd smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Transfers through the shared banks' network (dTrnNetClub): the server numbers Auto; UniqueNumber finds a transfer.
CREATE TABLE TrnNetclub (
  trndate datetime,
  uniquenumber int,
  tdbatchnumber int,
  scrollid int,
  amount money,
  particulars varchar(255),
  orgcrdr tinyint,
  orgbankid int,
  orgbankname varchar(100),
  orgbranchid int,
  orgbranchname varchar(100),
  respbankid int,
  respbankname varchar(100),
  respbranchid int,
  respbranchname varchar(100),
  orguser int,
  status tinyint,
  entrytime datetime,
  reversalnumber int,
  reversalauto int,
  reversaltime datetime,
  Auto int IDENTITY(1,1) NOT NULL,
  LockForReversal smallint,
  PRIMARY KEY (Auto)
)
GO
-- Inter-branch schedules kept per branch (dScheduleBranch).
CREATE TABLE ScheduleBranch (
  Schedule varchar(50) NOT NULL,
  BranchCode int NOT NULL,
  PRIMARY KEY (Schedule, BranchCode)
)
GO
-- Inter-branch schedules kept at the head office (dScheduleHO).
CREATE TABLE ScheduleHO (
  Schedule varchar(50) NOT NULL,
  PRIMARY KEY (Schedule)
)
GO

-- Inter-branch transfer advices raised by one branch and responded to by the other (bibit / dIBIT).
CREATE TABLE IBIT (
  BranchCode int NOT NULL,
  IBITCode int NOT NULL,
  Year smallint NOT NULL,
  IBITNo int NOT NULL,
  IBITDate datetime,
  TrnDate datetime,
  TrnType smallint,
  DailyAuto int,
  ScrollNumber int,
  Acno numeric(18,0),
  CrDr smallint,
  Amount money,
  CurrencyCode varchar(5),
  CurrencyRate decimal(18,6),
  CurrencyAmount money,
  Favouring varchar(100),
  RefBank smallint,
  RefBranch int,
  Ind smallint,
  SchType varchar(20),
  SchNumber int,
  SubTransferCode varchar(20),
  IssueOperator int,
  IssueSupervisor int,
  IssueRemark1 varchar(100),
  IssueRemark2 varchar(100),
  IssueRemark3 varchar(100),
  IssueRemark4 varchar(100),
  IssueRemark5 varchar(100),
  RespondAuto int,
  RespondDate datetime,
  RespondOperator int,
  RespondSupervisor int,
  RespondRemark1 varchar(100),
  RespondRemark2 varchar(100),
  RespondRemark3 varchar(100),
  RespondRemark4 varchar(100),
  RespondRemark5 varchar(100),
  DuplicateIBITNumber int,
  DuplicateIBITDate datetime,
  IsAuthoInRefBranch int,
  IsEntrySplit smallint,
  SplitIBITNumber varchar(50),
  Authorised smallint,
  Status smallint,
  StatusDate datetime,
  PRIMARY KEY (BranchCode, IBITCode, Year, IBITNo)
)
GO
-- Inter-branch transfer codes and their GL heads (dIBITDetails).
CREATE TABLE IBITDetails (
  Code int NOT NULL,
  Description varchar(100),
  Acno numeric(18,0),
  Type smallint,
  Status smallint,
  PRIMARY KEY (Code)
)
GO
-- Transactions put through at a branch on another branch's accounts, acknowledged by that branch
-- (dDailytransactions.AcknowledgeDailyTrans; the branch day end counts the others).
CREATE TABLE InterBranchApproved (
  DailyAuto int,
  TrnDate datetime
)
GO
-- The head-office accounts the inter-branch advices are drawn on (dIBITTransactions).
CREATE TABLE IBITHOAccounts (
  Acno numeric(18,0),
  CrDr smallint
)
GO
