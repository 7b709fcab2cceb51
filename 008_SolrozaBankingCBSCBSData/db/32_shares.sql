-- Share capital and membership: member control parameters, the share-capital shortfall slabs and
-- the shares held against a limit. Plain SQL Server DDL, loaded through the SQL Server stand-in (not a
-- real server); columns as bMemberControl, bShareCapitalShortFall and bCustoemerSharesDetails fill them.

-- Member control (bMemberControl): the society and member account types of a base type; key as GetRecord.
CREATE TABLE MemberControl (
  Code int NOT NULL,
  BaseType smallint,
  SocAcType smallint,
  MemACTYPE smallint,
  Currencycode varchar(3),
  Status smallint,
  PRIMARY KEY (Code)
)
GO
-- Share capital to be held against a limit, by pattern and limit slab (bShareCapitalShortFall).
CREATE TABLE ShareCapitalShortFall (
  PatternNo smallint NOT NULL,
  LimitFrom money NOT NULL,
  LimitTo money NOT NULL,
  Minimum money,
  Percentage money,
  Direct money,
  RoundOff money,
  PRIMARY KEY (PatternNo, LimitFrom, LimitTo)
)
GO
-- Shares of a script held against an account's limit (bCustoemerSharesDetails); key as its GetRecord.
CREATE TABLE CustomerSharesDetails (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  LimitNo smallint NOT NULL,
  ScriptCode varchar(20) NOT NULL,
  TotalShares int,
  EntryDate datetime,
  EntryNode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthoristionNode int,
  Status smallint,
  PRIMARY KEY (Acno, LimitNo, ScriptCode)
)
GO
-- What loading a limit reads of its securities (bLimitAccount.GetRecord -> dSecurityData): the limits
-- area's tables, made here only where no area file loaded before this one made them.
IF OBJECT_ID('SecurityCaption') IS NULL
CREATE TABLE SecurityCaption (
  SecurityBaseCode smallint NOT NULL,
  FieldNumber smallint NOT NULL,
  Caption varchar(100),
  TabIndex smallint,
  PRIMARY KEY (SecurityBaseCode, FieldNumber)
)
GO
IF OBJECT_ID('SecurityData') IS NULL
CREATE TABLE SecurityData (
  Acno numeric(18,0) NOT NULL,
  LimitNumber smallint NOT NULL,
  SerialNumber smallint NOT NULL,
  SecurityBaseCode smallint,
  SecurityCode smallint,
  FieldNumber smallint NOT NULL,
  BranchCode int,
  SecurityId int,
  SecurityType smallint,
  ValueD datetime,
  ValueN decimal(19,5),
  ValueV varchar(255),
  Status smallint,
  PRIMARY KEY (Acno, LimitNumber, SerialNumber, FieldNumber)
)
GO
IF OBJECT_ID('SecurityMaster') IS NULL
CREATE TABLE SecurityMaster (
  SecurityId int NOT NULL,
  SecurityBaseCode smallint,
  CustomerNumber int,
  MortgageNo varchar(50),
  PRIMARY KEY (SecurityId)
)
GO
IF OBJECT_ID('SecurityNature') IS NULL
CREATE TABLE SecurityNature (
  Code smallint NOT NULL,
  Descr varchar(100),
  BaseCode smallint,
  InsuranceReqd smallint,
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO

-- GL heads of a society deposit sub-group (dDepositSubMap).
CREATE TABLE depositsubmap (
  GrpCode int, GlPlAcNo numeric(18,0)
)
GO
-- Society deposit main groups (dDepositMainMap).
CREATE TABLE DepositMainMap (
  GrpCode int NOT NULL, grpname varchar(100), PRIMARY KEY (GrpCode)
)
GO

-- Accounts taking part in profit sharing, by sharing code (bProfitSharingAccounts).
CREATE TABLE ProfitSharingAccounts (
  Auto int NOT NULL,
  Acno numeric(18,0),
  Percentage decimal(9,4),
  Code smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Dividend paid to members through a society's account (dTranSociety inserts it by position in this column order).
CREATE TABLE TrnDividendDtl (
  autoid bigint NOT NULL,
  TDBatchNumber int,
  ScrollId int,
  dracno numeric(18,0),
  amount money,
  resolutionno varchar(50),
  rate decimal(9,4),
  trndate datetime,
  memberacno numeric(18,0),
  societyacno numeric(18,0),
  year varchar(20),
  particulars varchar(255)
)
GO
-- Resolutions of the society (bsocietyResolution in clsSimpleInterestMaster.vb), by code.
CREATE TABLE SocietyResolutionMst (
  Code varchar(20) NOT NULL,
  ResolutionDate datetime,
  Description varchar(255),
  Remarks varchar(255),
  Status smallint,
  EntryDateTime datetime,
  Operator int,
  PRIMARY KEY (Code)
)
GO
