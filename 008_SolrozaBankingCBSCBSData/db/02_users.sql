-- Users, terminals and login logs. Plain SQL Server DDL; columns and types as dUsers/bUsers,
-- dTerminals/bTerminals, dLogInHistory/bLoginHistory and dWorkingHoursTiming name them.
-- Batches are split on lines holding just GO.

-- Users: dUsers.GetRecord reads SELECT * from Users where code = n; InsertUpdateRecord takes
-- Code from RunningNumbers 'USERNUMBER' and saves through UpdateDataTable (key Code).
CREATE TABLE Users (
  Code int NOT NULL,
  AlphaCode varchar(20),
  BranchCode int,
  Name varchar(100),
  Designation varchar(50),
  IdentityNumber varchar(30),
  ChangeFrequency smallint,
  LogOutTime smallint,
  DueDate datetime,
  MultipleLogin smallint,
  PassingLevel smallint,
  Disabled smallint,
  TellerGLAcno numeric(18,0),
  Indicator smallint,
  UserType smallint,
  WebAllow smallint,
  SMSAllow smallint,
  SMSPin varchar(20),
  DailyAgentCode int,
  PrinterName varchar(100),
  CashierType smallint,
  BioLogin tinyint,
  UserDeptCode int,
  PdfInstall smallint,
  AcInputAllow smallint,
  BalViewOnEntry smallint,
  BalViewOnAutho smallint,
  BalViewOnEnq smallint,
  ReportRights tinyint,
  HODCode int,
  InActiveDate datetime,
  BankingMethod smallint,
  StmtViewAlert smallint,
  TrnUntalledAlert tinyint,
  StopCrossCurrencyCashTrn smallint,
  PreventDiscreationEntry smallint,
  LoanCollectType smallint,
  ProcesstimeCode smallint,
  HRMSDesignation smallint,
  HRMSDepartment smallint,
  EmployeeId varchar(30),
  MobileNumber varchar(20),
  EmailId varchar(100),
  Password varchar(100),
  IsCustRelationManager tinyint,
  AlertOnLogin smallint,
  LogIn datetime,
  LogOut datetime,
  CreationDate datetime,
  ModificationDate datetime,
  CreatedBy int,
  AuthorisedBy int,
  Node smallint,
  LoggedIn smallint,
  Authorised smallint,
  CurrencyCode varchar(10),
  PRIMARY KEY (Code)
)
GO

-- Terminals: dTerminals.GetRecord (select top 1 * where code = n); new rows get Code from
-- GetNextCodeNo('Terminals') unless BankParameters.StaticTerminals = 1.
CREATE TABLE Terminals (
  BranchCode int,
  NodeAddress varchar(50),
  CashierNumber int,
  CashierType smallint,
  Attached smallint,
  ComputerName varchar(50),
  USERCODE1 int,
  USERCODE2 int,
  USERCODE3 int,
  USERCODE4 int,
  USERCODE5 int,
  USERCODE6 int,
  USERCODE7 int,
  USERCODE8 int,
  USERCODE9 int,
  USERCODE10 int,
  Code smallint NOT NULL,
  UserId int,
  FunctionID smallint,
  LogInTime datetime,
  LogOutTime datetime,
  AttachedBy int,
  DetachedBy int,
  DetachedTime datetime,
  LevelId smallint,
  ForcibleLogOut smallint,
  CurrencyCode varchar(10),
  OtherCurrencyAcAccess smallint,
  ATTACHEDTIME datetime,
  ATTACHEDNODE int,
  AUTHORISED smallint,
  SUPERVISOR int,
  AUTHORISATIONTIME datetime,
  AUTHORISATIONNODE int,
  MACAUTO int,
  MACADDRESS varchar(50),
  Status smallint,
  CORROPR int,
  CORRTIME datetime,
  CORRNODE int,
  CORRSPR int,
  CORRAUTHOTIME datetime,
  CORRAUTHONODE int,
  PRIMARY KEY (Code)
)
GO

-- Login log (dLogInHistory, TableName LoginLog): bLoginHistory inserts rows with Auto left at 0,
-- so the server numbers them.
CREATE TABLE LoginLog (
  Auto int IDENTITY(1,1) NOT NULL,
  UserID int,
  TerminalNo int,
  StartTime datetime,
  EndTime datetime,
  Status smallint,
  AppServerName varchar(50),
  PRIMARY KEY (Auto)
)
GO
-- Failed-login counts in the reports (clsReport3: loginhistory h, users u where u.code = h.userid).
CREATE TABLE LoginHistory (
  UserID int,
  StartTime datetime,
  Status smallint
)
GO
-- Working-hours timings and process timings. dBankParameters.InsertProcessTime inserts
-- positionally: Auto, Code, Name, StartTime, EndTime (keep this order).
CREATE TABLE Processtime (
  Auto int NOT NULL,
  Code int,
  Name varchar(100),
  StartTime datetime,
  EndTime datetime,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Teller GL accounts per cashier, read by bUsers.Pass (Select * From CashierAccounts where CashierID = n).
CREATE TABLE CashierAccounts (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  CashierId int,
  CurrencyCode varchar(10),
  TellerGLAcNo numeric(18,0),
  EntryOpr int,
  EntryNode int,
  EntryTime datetime,
  Status smallint,
  EntrySup int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Menus and their rights (dMenuList, TableName MenuList_Net): UserRights and LocationRights hold one
-- '0'/'1' per user level and branch type, read with substring(UserRights, level, 1) = '1';
-- UpdateMenuRights saves through UpdateDataTable (key Code).
CREATE TABLE MenuList_Net (
  Code int NOT NULL,
  ParentCode int,
  MenuLevel smallint,
  IsTitle smallint,
  MenuLink varchar(255),
  MenuMsg varchar(255),
  UserRights varchar(50),
  TermRights varchar(50),
  ProgID int,
  AllowedByBank smallint,
  AllowOtherBranchDefault smallint,
  AllowOtherBranch smallint,
  AllowOffLineDefault smallint,
  AllowOffiline smallint,
  LocationRights varchar(20),
  MenuType smallint,
  ReportServerRights varchar(50),
  MenuOrder int,
  PRIMARY KEY (Code)
)
GO
-- Menu names per language (dMenuList joins them on Code and UPPER(LangId) = 'EN-US').
CREATE TABLE MenufunctionNames (
  Code int NOT NULL,
  LangId varchar(10) NOT NULL,
  FunctionName varchar(100),
  AlphaCode varchar(20),
  PRIMARY KEY (Code, LangId)
)
GO
-- Starting menus (the menu list comes with the program; no job enters it): a title and the user
-- master under it, open to levels 1-9 at a branch (LocationRights position 4, BranchTypeEnum.BranchYN).
INSERT INTO MenuList_Net (Code, ParentCode, MenuLevel, IsTitle, MenuLink, UserRights, TermRights, ProgID, AllowedByBank,
  LocationRights, MenuType, MenuOrder) VALUES
  (1, 0, 1, 1, '', '1111111111', '1111111111', 0, 1, '11111', 0, 1),
  (2, 1, 2, 0, 'frmUsers', '1111111111', '1111111111', 101, 1, '11111', 0, 2)
GO
INSERT INTO MenufunctionNames (Code, LangId, FunctionName, AlphaCode) VALUES
  (1, 'EN-US', 'MASTERS', 'MST'),
  (2, 'EN-US', 'USER MASTER', 'USR')
GO

-- Accounts a user may post to on the credit or debit side (bAcAccessRights).
IF OBJECT_ID('AcAccessRights') IS NULL
CREATE TABLE AcAccessRights (
  OperatorId int NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  CrDr smallint NOT NULL,
  EntryOpr int,
  EntryNode int,
  EntryDate datetime,
  PRIMARY KEY (OperatorId, AcNo, CrDr)
)
GO
-- Functions that need a second user's authorisation (dAuthorizationMast; ReasonReq = a reason is asked).
IF OBJECT_ID('AuthorisationMaster') IS NULL
CREATE TABLE AuthorisationMaster (
  ProgId int NOT NULL,
  FunctionName varchar(100),
  Category smallint,
  ReasonReq smallint,
  PRIMARY KEY (ProgId)
)
GO
-- Who looked at an account's balance, photo or signature (dBankMaster logs each look; Auto numbered by
-- the server).
IF OBJECT_ID('BalancePhotoSignAccess') IS NULL
CREATE TABLE BalancePhotoSignAccess (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  FunctionID int,
  SubFunctionId int,
  AccessDate datetime,
  AccessTime datetime,
  UserID int,
  TerminalID int,
  Status smallint,
  ClientIP varchar(50),
  MacAuto int,
  AppServerName varchar(100),
  PRIMARY KEY (Auto)
)
GO

-- The menu of the DC channel (dDC_menulist_net).
CREATE TABLE DC_menulist_net (
  Code int NOT NULL, ParentCode int, UserRights varchar(50), MenuLevel smallint, IsTitle smallint,
  MenuLink varchar(255), MenuMsg varchar(255), FunctionName varchar(100), Progid int, PRIMARY KEY (Code)
)
GO

-- Reasons given when a user rejects an entry (bRejectReasonTrn; numbered by the server).
CREATE TABLE RejectReasonTrn (
  ReasonAuto int IDENTITY(1,1) NOT NULL,
  TrnDate datetime,
  ProgId int,
  DailyAuto int,
  AcNo numeric(18,0),
  CustNo int,
  Opr int,
  ReasonCode varchar(50),
  Remarks varchar(255),
  KeyField1 varchar(50),
  KeyField2 varchar(50),
  TerminalId int,
  Status smallint,
  PRIMARY KEY (ReasonAuto)
)
GO
-- Menus of the report module with their names per language (dRM_menulist_net).
CREATE TABLE RM_menulist_net (
  Code int NOT NULL,
  ParentCode int,
  FunctionName varchar(100),
  MenuLevel smallint,
  IsTitle smallint,
  MenuLink varchar(255),
  MenuMsg varchar(255),
  UserRights varchar(50),
  TermRights varchar(50),
  ProgID int,
  AllowedByBank smallint,
  AllowOtherBranchDefault smallint,
  AllowOtherBranch smallint,
  AllowOffLineDefault smallint,
  AllowOffiline smallint,
  LocationRights varchar(20),
  MenuType smallint,
  ReportServerRights varchar(50),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE RM_MenufunctionNames (
  Code int NOT NULL,
  LangId varchar(10) NOT NULL,
  FunctionName varchar(100),
  AlphaCode varchar(20),
  PRIMARY KEY (Code, LangId)
)
GO
-- Functions that ask for a password before they run, by sub code (bPasswordReqMaster, dCommon).
CREATE TABLE PasswordReqMaster (
  MenuGroup smallint,
  Code int,
  SubCode int NOT NULL,
  FunctionName varchar(100),
  FunctionOption varchar(100),
  UserRights varchar(50),
  TermRights varchar(50),
  PRIMARY KEY (SubCode)
)
GO
-- Earlier passwords of a user (dUsers checks the last ones on a change; AddInPasswordHistory sets Auto on
-- Oracle only, so the server numbers it).
CREATE TABLE PasswordHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  UserId varchar(20),
  OldPassword varchar(100),
  NewPassword varchar(100),
  ChangeDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Password resets asked for and done (dUserForgetPassword; numbered by the server).
CREATE TABLE PasswordResetDetail (
  UAuto int IDENTITY(1,1) NOT NULL,
  Code int,
  AlphaCode varchar(20),
  BranchCode int,
  ToBranchCode int,
  Status smallint,
  EntryOperatorId int,
  EntryDate datetime,
  EntryNode int,
  EntryIpAddress varchar(50),
  AuthoOperatorId int,
  AuthoDate datetime,
  AuthoNode int,
  AuthoIpAddress varchar(50),
  ResetOperatorId int,
  ResetDate datetime,
  ResetNode int,
  ResetIpAddress varchar(50),
  AcceptOpr int,
  AcceptDate datetime,
  TrfOpr int,
  TrfSpr int,
  TrfDate datetime,
  UserCode int,
  WorkingDate datetime,
  PRIMARY KEY (UAuto)
)
GO
-- Which reject reasons a program offers (dAuthorizationMast).
CREATE TABLE RejectReasonMapping (
  ProgId int NOT NULL,
  Code smallint NOT NULL,
  PRIMARY KEY (ProgId, Code)
)
GO
-- Password resets done (dUsers.AddInPasswordResetHistory; numbered by the server).
CREATE TABLE PasswordResetHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  UserAlpha varchar(20),
  UserCode int,
  ResetTime datetime,
  WorkingDate datetime,
  Operator int,
  TerminalID int,
  ClientIP varchar(50),
  PRIMARY KEY (Auto)
)
GO
-- Portal applications a user may reach (dPortalInfo, numbered from 1001).
CREATE TABLE PortalInfo (
  Code int NOT NULL,
  ApplicationId int,
  BranchDetail varchar(255),
  Remark varchar(255),
  Status int,
  PRIMARY KEY (Code)
)
GO
-- The menu reports read each menu's name from MenuList_Net itself (ClsReport1/2, ClsReportHO).
ALTER TABLE MenuList_Net ADD FunctionName varchar(100)
GO
-- Users disabled after wrong passwords (dUsers.AddInUsersDisableHistory numbers AutoNo), and those
-- DisableInActiveUsers disables for want of use, with their login times.
CREATE TABLE UsersDisableHistory (
  AutoNo int NOT NULL,
  AlphaCode varchar(20),
  NodeID int,
  NodeAddress varchar(100),
  EntryDate datetime,
  EntryTime datetime,
  LogIn datetime,
  LogOut datetime,
  CreationDate datetime,
  FromDayBegin smallint,
  Opr int,
  PRIMARY KEY (AutoNo)
)
GO
-- Queries logged with who ran them (dAccessLog writes it with or without Auto).
CREATE TABLE SQLQueryLog (
  Auto int,
  TableName varchar(100),
  Query varchar(4000),
  WorkingDate datetime,
  Entrytime datetime,
  OpratorOne int,
  OpratorTwo int,
  EntryNode int,
  ClientIP varchar(50),
  MacAuto int,
  AppServerName varchar(100),
  RowsAffected int,
  QueryType smallint
)
GO
-- Users grouped for GL head rights (the lists of dGLPLHeadMapping and the posting checks join it by user code).
CREATE TABLE UserGroupMapping (
  code int,
  GroupName varchar(100),
  SubGroupName varchar(100)
)
GO
-- Users transferred from one branch to another (bUserTransferMst; dUserTransferMst numbers Auto).
CREATE TABLE UserTransferMst (
  Auto int NOT NULL,
  BranchCode int,
  UserCode int NOT NULL,
  AlphaCode varchar(20),
  ToBranchCode int,
  TrfOpr int,
  TrfSpr int,
  TrfDate datetime,
  Status smallint,
  AcceptOpr int,
  AcceptDate datetime,
  PRIMARY KEY (Auto, UserCode)
)
GO
-- A record of the terminals master being cut down (dTerminals.UploadTerminalMst inserts by position: when, count after, count before, operator, the statement).
CREATE TABLE TerminalBackupDtl (
  BackupDate datetime,
  CountAfter int,
  CountBefore int,
  Opr int,
  SQLText varchar(4000)
)
GO
-- Silent interest waived on an account, logged with who did it (dAccessLog; the server numbers Auto).
CREATE TABLE SilentInterestWaiveHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  InterestInd7 money,
  PenalInterestInd7 money,
  DrInterestApplDate datetime,
  WorkingDate datetime,
  Entrytime datetime,
  Opr int,
  EntryNode int,
  ClientIP varchar(50),
  MacAuto int,
  AppServerName varchar(100),
  PRIMARY KEY (Auto)
)
GO

-- Short keys that open a screen, and the keys each user has
-- (bHotkey / dHotKey, bHotkeyUser / dHotKeyUser).
CREATE TABLE HotKey (
  HotKey varchar(20) NOT NULL,
  HotKeyID smallint,
  Descr varchar(100),
  ModuleCode int,
  PRIMARY KEY (HotKey)
)
GO
CREATE TABLE HotKeyUser (
  UserID int NOT NULL,
  HotKey varchar(20) NOT NULL,
  ModuleCode int,
  PRIMARY KEY (UserID, HotKey)
)
GO
