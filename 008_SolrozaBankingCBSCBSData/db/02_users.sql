-- Users, terminals and login logs (J01). Plain SQL Server DDL; columns and types as dUsers/bUsers,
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
