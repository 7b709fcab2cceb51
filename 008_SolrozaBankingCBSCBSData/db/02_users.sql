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
