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

-- Staff of other banks with their limits, and the earlier versions (bOtherBankEmpMaster).
CREATE TABLE OtherBankEmpMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  EmpCode varchar(20) NOT NULL,
  EmpName varchar(100),
  Branch varchar(100),
  Designation varchar(100),
  Limit money,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Acno, EmpCode)
)
GO
CREATE TABLE OtherBankEmpMasterHistory (
  BranchCode int,
  Acno numeric(18,0),
  EmpCode varchar(20),
  EmpName varchar(100),
  Branch varchar(100),
  Designation varchar(100),
  Limit money,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint
)
GO
