-- Budget, KPI (J34), CMS collections (J36) and passbook printing (J35): the masters these jobs keep.
-- Plain SQL Server DDL (this file is loaded through the SQL Server stand-in, not a real server);
-- columns and types as the business classes (007 b*.vb) and data classes (008 d*.vb) name them.
-- A primary key on every table that DataCommon.UpdateDataTable saves; IDENTITY where FillRs never
-- writes the key and leaves the numbering to the server.

-- Budget groups (bBudgetGroupMaster): FillRs leaves BudgetGroupId alone; Status 9 = deleted.
CREATE TABLE BudgetGroupMaster (
  BudgetGroupId int IDENTITY(1,1) NOT NULL,
  BudgetGroupName varchar(100),
  BalanceSheetType smallint,
  BudgetMainGrpcode int,
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetGroupId)
)
GO
-- Budget heads of a group (bBudgetMaster): FillRs leaves BudgetId alone; Status 9 = deleted.
CREATE TABLE BudgetMaster (
  BudgetId int IDENTITY(1,1) NOT NULL,
  BudgetGroupId int,
  BudgetName varchar(100),
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetId)
)
GO
-- A branch's budget for a year per head (bBudgetPraposal); the client numbers BudgetDetailId
-- with GetNextAutoNo. PlusMinus 0 = increase, 1 = decrease.
CREATE TABLE BudgetDetails (
  BudgetDetailId int NOT NULL,
  BranchCode int,
  BudgetYear int,
  BudgetId int,
  PrevYearBudget money,
  CurrYearApprovedBudget money,
  CurrYearUtilizedBudgetMonth smallint,
  CurrYearUtilizedBudget money,
  CurrYearRemainingMonths smallint,
  CurrYearRemainingMonthsBudget money,
  CurrYearActualBudget money,
  IncreaseDecrease money,
  IncreaseDecreaseReason varchar(255),
  NextYearEstimatedBudget money,
  NextYearApprovedBudget money,
  ApprovalRemarks varchar(255),
  PlusMinus int,
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetDetailId)
)
GO
-- Performance indicators (bKPIMst); dKPIMst numbers Code; Status 9 = deleted.
CREATE TABLE KPIMst (
  Code int NOT NULL,
  Description varchar(100),
  Frequency smallint,
  IndustryDate datetime,
  LastUpToDate datetime,
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  PRIMARY KEY (Code)
)
GO
-- Values of an indicator per factor (bKPIEntry); dKPIEntry numbers Code.
CREATE TABLE KPIEntry (
  Code bigint NOT NULL,
  KPIMstCode int,
  KPIFactor int,
  Desirable smallint,
  Unit smallint,
  Industryvalue decimal(18,4),
  Ourvalue decimal(18,4),
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  PRIMARY KEY (Code)
)
GO
