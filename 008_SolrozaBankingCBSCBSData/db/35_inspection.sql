-- Inspections and audits of advance accounts (bInspectionTransaction / dInspectionTransaction),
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

-- Customer requests (bRequestQueue / dRequestQueue), Code numbered by the data layer (max + 1);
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

-- Customer queries and complaints and their solving (dClientQueryMst).
CREATE TABLE CLIENTQUERYMST (
  Auto int NOT NULL, BranchCode int, Acno numeric(18,0), CustomerNo int, Remarks varchar(255),
  EntryDateTime datetime, EntryNode int, QueryDate datetime, SolveDate datetime, Opr smallint, SolveBy varchar(50),
  OptionId smallint, BankOfficer int, BankManager int, BankCompliance varchar(50), Status smallint, DeleteBy int,
  DeleteDate datetime, InspAuto int, AuditType smallint, PRIMARY KEY (Auto)
)
GO
-- Courier companies (dCourierMaster).
CREATE TABLE CourierMaster (
  Code int NOT NULL, CompanyName varchar(100), WebAddress varchar(100), EntryOpr int, EntryNode int, Status smallint,
  CorrOpr int, CorrNode int, PRIMARY KEY (Code)
)
GO
-- Insurance claims (dClaimRequest).
CREATE TABLE ClaimRequest (
  Auto int NOT NULL, ClaimNumber int, PolicyNumber int, ClaimDate datetime, Amount money, ClaimantName varchar(100),
  DebitAccountNo numeric(18,0), ModeofPayment tinyint, IsProcess tinyint, ProcessDate datetime, Status tinyint,
  DailyAuto int, BranchCode int, Remarks varchar(255), InsuranceType tinyint, PRIMARY KEY (Auto)
)
GO
-- Branches of a courier company (dCourierBranchMaster).
CREATE TABLE CourierBranchMaster (
  Code int NOT NULL, BrCode int NOT NULL, BranchName varchar(100), BranchType varchar(20), Add1 varchar(100),
  Add2 varchar(100), Add3 varchar(100), City varchar(50), Pin varchar(10), Phone1 varchar(50), Phone2 varchar(50),
  Fax varchar(20), Mobile varchar(100), Email varchar(100), EntryOpr int, EntryNode int, Status smallint,
  EntryDate datetime, CorrOpr int, CorrNode int, CorrDate datetime, PRIMARY KEY (Code, BrCode)
)
GO
-- Couriers received (dCourierInward).
CREATE TABLE CourierInward (
  Auto int NOT NULL, BranchCode int, InwDate datetime, PODNumber int, CourierCode int, Consignor varchar(50),
  Consignee varchar(50), NoOfPcs int, Remarks varchar(255), ChargesPaid money, EntryOpr int, EntryNode int,
  Status smallint, EntryDate datetime, CorrOpr int, CorrNode int, CorrDate datetime, PRIMARY KEY (Auto)
)
GO
-- Follow-ups on a customer query (dCLientFollowUpMst).
CREATE TABLE CLIENTFOLLOWUPMST (
  Auto int NOT NULL, QueryAuto int, BranchCode int, Acno numeric(18,0), CustomerNo int, FollowUpRemarks varchar(100),
  FollowupDate datetime, FollowupBy int, PRIMARY KEY (Auto)
)
GO
-- Couriers sent (dCourierOutward).
CREATE TABLE CourierOutward (
  CourierCode int NOT NULL, PODNo int NOT NULL, BrCode int, BranchCode int, BookingDate datetime, Origin varchar(50),
  Destination varchar(50), ConsigneeCustNo int, ConsigneeName varchar(100), ConsigneeAdd1 varchar(50),
  ConsigneeAdd2 varchar(50), ConsigneeCity varchar(50), ConsigneePin varchar(50), BookedBy varchar(50),
  Couriertype smallint, NoOfPcs int, Kgs money, Gms money, Insurance tinyint, CourierChrges money, EntryOpr int,
  EntryNode int, EntryDate datetime, Status smallint, ReceivedDate datetime, ReceivedBy varchar(50),
  ReturnDate datetime, ReturnReason varchar(200), CorrDate datetime, CorrOpr int, CorrNode int, PRIMARY KEY (CourierCode, PODNo)
)
GO
-- Courier types per language.
CREATE TABLE Couriertype (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO

-- Post-dated cheques taken from a borrower (bPDCTransaction) and the cheques of each (bPDCTransactionDet).
CREATE TABLE PDCTransaction (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  BranchCode int,
  TrnDate datetime,
  TotalAmount money,
  NoOfCheques int,
  CollAgentCode int,
  TrnType smallint,
  ClgType smallint,
  BankCode int,
  ClgBranch int,
  DrawerName varchar(100),
  Remarks varchar(255),
  Status smallint,
  Opr int,
  Spr int,
  EntryNode int,
  EntryTime datetime,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE PDCTransactionDet (
  PDCAuto int NOT NULL,
  SrNo int NOT NULL,
  ChequeNo int,
  ChequeDate datetime,
  Amount money,
  Particulars varchar(255),
  Status smallint,
  Reason varchar(255),
  CorrDate datetime,
  ReturnOpr int,
  ReturnSpr int,
  PRIMARY KEY (PDCAuto, SrNo)
)
GO
-- Inspection questions and the questions asked per branch grade (bQuestionMaster, bQuestionMapping).
CREATE TABLE QuestionMaster (
  Code int NOT NULL,
  Descr varchar(255),
  QuesType smallint,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint,
  Nature smallint,
  Template varchar(255),
  PeriodInDays smallint,
  DaysDescr varchar(100),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE QuestionMapping (
  Auto int NOT NULL,
  BrGrade smallint,
  Ques1 smallint,
  Ques2 smallint,
  Ques3 smallint,
  Ques4 smallint,
  Ques5 smallint,
  Ques6 smallint,
  Ques7 smallint,
  Ques8 smallint,
  Ques9 smallint,
  Ques10 smallint,
  Ques11 smallint,
  Ques12 smallint,
  Ques13 smallint,
  Ques14 smallint,
  Ques15 smallint,
  Ques16 smallint,
  Ques17 smallint,
  Ques18 smallint,
  Ques19 smallint,
  Ques20 smallint,
  Ques21 smallint,
  Ques22 smallint,
  Ques23 smallint,
  Ques24 smallint,
  Ques25 smallint,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Letters returned by the post (bReturnedPost).
CREATE TABLE ReturnedPost (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  PostDate datetime,
  ReturnedDate datetime,
  ReturnReason varchar(255),
  ReturnEntryOpr int,
  ReturnEntrySpr int,
  ReturnAuthorised smallint,
  ReturnAuthoDate datetime,
  Status smallint,
  ReversalRemarks varchar(255),
  ReverseEntryOpr int,
  ReverseEntrySpr int,
  ReverseEntryDate datetime,
  ReverseAuthoDate datetime,
  ReverseAuthorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Advice letters and certificates (PRT) and when they print (bPrtDetails).
CREATE TABLE PRTDetails (
  Code int NOT NULL,
  PrtType smallint,
  PrtName varchar(100),
  Description varchar(255),
  ForwardMonth smallint,
  ForwardDays smallint,
  BackStartMonth smallint,
  BackStartDays smallint,
  BackEndMonth smallint,
  BackEndDays smallint,
  BranchGrade smallint,
  PrintWhen varchar(50),
  SavingAc smallint,
  CurrentAc smallint,
  AdvanceAc smallint,
  LoanAc smallint,
  FixedAc smallint,
  Locker smallint,
  Obc smallint,
  Ibc smallint,
  Occ smallint,
  Icc smallint,
  BGLC smallint,
  AmountStartRange money,
  AmountEndRange money,
  Remark varchar(255),
  PRIMARY KEY (Code)
)
GO
-- The request's working date (dCMSRequestMapping lists requests by it as ReqRecDate).
ALTER TABLE RequestQueue ADD WorkingDate datetime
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
-- Statements printed for an account or customer (bStatementPrintLog); on SQL Server the server numbers
-- Auto (dStatementPrintLog reads it back with SCOPE_IDENTITY).
CREATE TABLE StatementPrintLog (
  Auto int IDENTITY(1,1) NOT NULL,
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
