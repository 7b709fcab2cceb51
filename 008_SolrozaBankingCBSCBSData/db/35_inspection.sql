-- Inspections and audits of advance accounts (J35: bInspectionTransaction / dInspectionTransaction),
-- numbered by the server; Authorised 1 once passed or rejected, StatusInd 9 rejected, Status 2 negative.
CREATE TABLE InspectionTransaction (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  Acno numeric(18,0), BranchCode int, CustNo int, SecurityCrLineNo smallint, LimitNo smallint,
  DoneBy varchar(60), Remark1 varchar(200), Remark2 varchar(200), Remark3 varchar(200),
  InspectionDate datetime, NextDueDate datetime, Status smallint,
  IsThirdParty tinyint, AuditFirm varchar(60), Auditby varchar(60), FirmAppointmentdate datetime,
  Operator int, EntryDate datetime, Supervisor int, AuthoriseDate datetime, StatusInd smallint, Authorised smallint
)
GO

-- Customer requests (J35: bRequestQueue / dRequestQueue), Code numbered by the data layer (max + 1);
-- a request is pending while DelDate is null.
CREATE TABLE RequestQueue (
  Code int NOT NULL PRIMARY KEY, BranchCode int, CustID int, Acno numeric(18,0), ChannelID smallint, RequestID smallint,
  RequestDesc varchar(200), ReqRecDate datetime, DelThru varchar(60), DelOperator int, DelSupervisor int,
  CustAdderss varchar(200), DelDate datetime, Status smallint, RefNo varchar(30), CardNumber numeric(20,0),
  LoanType smallint, LoanAmount money, LoanMonths int, DDOwnBranch smallint, DDDrAcNo numeric(18,0), DDBank int,
  DDBranch int, DDFavouring varchar(100), DDAmount money, DDForState int, DDForCity int, DDCollectionState int,
  DDCollectionCity int, DDCollectionBranch int, CompanyCode int, ProductCode int, ProductType int, UnitAmount money,
  UnitCurrency varchar(5), PeriodMonths int, NoOfUnits int, TotalAmount money, ApplicantName varchar(100),
  ApplicantAddr1 varchar(100), ApplicantAddr2 varchar(100), ApplicantAddr3 varchar(100), ApplicantCityName varchar(60),
  ApplicantPinCode numeric(10,0), ApplicantBirthDate datetime
)
GO

-- Inspections allotted to an officer for a branch (bInspectionAllocation / dInspectionAllocation).
CREATE TABLE InspectionAllocation (
  InspAuto int IDENTITY(1,1) NOT NULL,
  InspBranch int,
  InspOfficer int,
  AuditType smallint,
  AuditStartDate datetime,
  InspStartDate datetime,
  InsEndDate datetime,
  SolveDate datetime,
  Remarks varchar(200),
  EntryDate datetime,
  EntryNode int,
  Opr int,
  Status smallint,
  PRIMARY KEY (InspAuto)
)
GO
-- The questions answered in an inspection and the remarks on them (bInspectionTrn / dInspectionTrn).
CREATE TABLE InspectionTrn (
  Auto int IDENTITY(1,1) NOT NULL,
  InspAuto int,
  InspType smallint,
  QuesType smallint,
  QuesCode smallint,
  Nature smallint,
  Number1 int,
  Amount1 money,
  Remarks1 varchar(200),
  OfficerRemarks varchar(200),
  ManagerRemarks varchar(200),
  MgmtRemarks varchar(200),
  Opr int,
  Spr int,
  Authoriesd smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Accounts whose statements came back undelivered; the statement runs by frequency skip them
-- (dAccounts, dDailytransactions, dJointNames, dLimitAccount, dIntRateMaster).
CREATE TABLE IOReturn (
  Acno numeric(18,0),
  Status smallint
)
GO
-- Statements by e-mail stopped or changed for an account (dStatementByEmail; clsReport3 lists them).
CREATE TABLE HistoryOfStatementByEmail (
  Auto int IDENTITY(1,1) NOT NULL,
  Acno numeric(18,0),
  CustNo int,
  TrnDate datetime,
  EmailId varchar(100),
  AdditionalEmailId varchar(100),
  Frequency smallint,
  PaymentDueDate datetime,
  Disabled smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Letters sent to an account holder and acknowledged (dAccountMaster).
CREATE TABLE LetterAcknowledgment (
  AcNo numeric(18,0),
  ReceiveDate datetime,
  Remarks varchar(200),
  ReceiveOpr smallint
)
GO
-- Remarks logged on an inspection's questions (bInspAuditLog / dInspAuditLog).
CREATE TABLE InspAuditLog (
  Auto int IDENTITY(1,1) NOT NULL,
  InspAuto int,
  QuesCode smallint,
  Remarks varchar(200),
  EntryDate datetime,
  EntryNode int,
  Opr int,
  PRIMARY KEY (Auto)
)
GO
