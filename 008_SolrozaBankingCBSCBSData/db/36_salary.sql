-- Stand-in schema for the SQL Server stand-in (not the real server): staff salary batches (J36: bStaffSalary /
-- dStaffSalary), one row per credit of a salary file, numbered by the server; Authorised/Status 1 once
-- passed, Status 9 rejected. AccCheck maps an old account number to its new one (GetNewAcNo).
CREATE TABLE StaffSalary (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  AccountNo numeric(18,0), Name varchar(100), Salary money, TrnDate datetime, FileName nvarchar(200), FileType smallint,
  Operator int, Supervisor int, Authorised smallint, Status smallint, BranchCode int, DebitAcno numeric(18,0),
  TDBatchNumber int, ChequeNumber int, ChequeDate datetime, ModuleType int, ReturnReason int,
  ReturnChgPattern varchar(100), RecurnCharges money
)
GO
IF OBJECT_ID('AccCheck') IS NULL CREATE TABLE AccCheck (OriginalAccNo varchar(30) NOT NULL PRIMARY KEY, NewAccNo varchar(30))
GO

-- Standing instructions to recover a loan's instalment from the borrower's salary (the salary
-- recovery screens; dNewDate raises the day's dues from them at day begin, the recovery
-- (uDailyTransactions, uCleringTransactions) marks them received, and bDepositBooking logs the
-- ones it cannot post).
CREATE TABLE LoanPaymentFromSalary (
  AutoNo int IDENTITY(1,1) NOT NULL,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  RefAcNo numeric(18,0),
  RefInstructionAmount money,
  EmployerCode int,
  EmployerName varchar(100),
  EmployerAdd1 varchar(100),
  EmployerAdd2 varchar(100),
  EmployerAdd3 varchar(100),
  EmployerCity int,
  EmployerPincode varchar(10),
  IsActive smallint,
  Status smallint,
  PRIMARY KEY (AutoNo)
)
GO
CREATE TABLE LoanPaymentFromSalaryDue (
  AutoNo int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  InstDate datetime,
  DueInst smallint,
  PaidInst smallint,
  InstAmount money,
  WorkingDate datetime,
  ReceivedInd smallint,
  ReceivedOpr int,
  ReceivedCrDr smallint,
  EmployerCode int,
  RefInstructionAmount money,
  RefAcNo numeric(18,0),
  InstructionAuto int,
  RefAuto int,
  RefBranchCode int,
  RefDate datetime,
  RefScrollId int,
  SystemLog smallint,
  Status smallint,
  PRIMARY KEY (AutoNo)
)
GO
CREATE TABLE LoanPaymentFromSalaryInvalid (
  DueAutoNo int,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  LoanEntryStatus smallint,
  LoanEntryRemarks varchar(200),
  RefAcNo numeric(18,0),
  RefInstructionAmount money,
  RefEntryStatus smallint,
  RefEntryRemarks varchar(200)
)
GO
