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
-- Salary bags received from an organisation's department for payment (bSalaryBagDetails), numbered by Auto.
CREATE TABLE SalaryBagDetails (
  Auto int NOT NULL,
  BranchCode int,
  OrgCode smallint,
  DeptCode int,
  ReferenceNo varchar(50),
  ReceiveDate datetime,
  CurrencyCode varchar(10),
  DebitAcNo numeric(18,0),
  Amount money,
  ExecutionDate datetime,
  Remarks varchar(255),
  Operator int,
  EntryNode int,
  EntryDate datetime,
  Authorised smallint,
  Status smallint,
  Supervisor int,
  AuthoNode int,
  AuthoDateTime datetime,
  TotalEmp smallint,
  POAccount numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- The employees' salaries of a salary bag and how each was paid (bSalaryBagEmpTransactions).
CREATE TABLE SalaryBagEmpTransactions (
  Auto int NOT NULL,
  BranchCode int,
  OrgCode smallint,
  DeptCode int,
  BagRefNo varchar(50),
  EmpCode varchar(20),
  EmpName varchar(100),
  SalaryAmt money,
  PayMode smallint,
  PaidBy int,
  PaymentDate datetime,
  DailyAuto int,
  Particulars varchar(255),
  EntryDate datetime,
  EntryNode int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Staff salary files approved beyond the passing limit (dPassingLevel.InsertIntoStaffSalaryApproval).
CREATE TABLE StaffsalaryApproval (
  SalaryFileName varchar(255),
  ApprovedOpr int,
  ApprovedNode int,
  ApprovedDateTime datetime,
  Status smallint
)
GO
-- The employees of an organisation's department as their last salary bag gave them (dSalaryBagEmpTransactions copies them in this column order).
CREATE TABLE SalaryBagEmpMaster (
  OrgCode smallint,
  DeptCode int,
  EmpCode varchar(20),
  EmpName varchar(100),
  SalaryAmt money,
  PayMode smallint
)
GO
