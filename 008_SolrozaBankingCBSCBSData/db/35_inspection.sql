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
-- Accounts whose statement is e-mailed (bStatementByEmail), numbered by Auto.
CREATE TABLE StatementByEmail (
  Acno numeric(18,0),
  STatementDate datetime,
  Frequency int,
  Oprator int,
  EntryNode int,
  EntryDate datetime,
  Status smallint,
  EmailSendDate datetime,
  IsCreditCard smallint,
  PaymentDueDate datetime,
  ReportType smallint,
  Spr int,
  Authorised smallint,
  Authonode int,
  AuthoDate datetime,
  Auto int NOT NULL,
  Emailid varchar(100),
  AdditionalEmailId varchar(100),
  PRIMARY KEY (Auto)
)
GO
-- Statements printed for an account or customer (bStatementPrintLog), numbered by Auto.
CREATE TABLE StatementPrintLog (
  Auto int NOT NULL,
  CustNo int,
  Acno numeric(18,0),
  DepositNo smallint,
  StatementDate datetime,
  TotalRecords int,
  ChargesApplied smallint,
  Operator int,
  Startdate datetime,
  EndDate datetime,
  NodeID int,
  ClientIP varchar(50),
  BranchCode int,
  NoOfTimePrinted int,
  PRIMARY KEY (Auto)
)
GO
-- Statements e-mailed, one row a sending (dStatementByEmail.AddToStatementByEmailHistory; the server numbers Auto).
CREATE TABLE StatementByEmailHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  StatementDate datetime,
  Frequency smallint,
  EmailSendDate datetime,
  Oprator int,
  EntryNode int,
  EntryDate datetime,
  Status smallint,
  Remarks varchar(255),
  PDFCreated smallint,
  Workingdate datetime,
  PRIMARY KEY (Auto)
)
GO
-- The mail server statements go out through (dStatementByEmail.SetSMTPDetails; the server numbers Auto).
CREATE TABLE SMTPDetails (
  Auto int IDENTITY(1,1) NOT NULL,
  WorkingDate datetime,
  ServerName varchar(100),
  UserID varchar(100),
  Password varchar(100),
  PortNumber int,
  EntryOpr int,
  EntryNode int,
  EntryDate datetime,
  Status smallint,
  Authorised smallint,
  Supervisor int,
  AuthoNode int,
  AuthoDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Pages printed of a logged statement (dStatementPrintLog).
CREATE TABLE StatementPrintLogDetail (
  Auto int IDENTITY(1,1),
  LogAuto int,
  StartPage int,
  EndPage int,
  PrintTime datetime,
  PrintType smallint,
  PrintFormat smallint
)
GO
