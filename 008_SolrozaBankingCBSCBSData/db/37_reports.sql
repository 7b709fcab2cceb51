-- Reports: what the report classes read besides the jobs' own tables.

-- Which reports run through a stored procedure (DataCommon.ExecuteByStoredProcedure: Status 1 for the
-- StoredProcedureType code); no row means the report's own queries run.
CREATE TABLE StoredProcParameters (
    Code int NOT NULL PRIMARY KEY,
    Status tinyint NULL
)
GO

-- The goods securing a consumer loan (the consumer goods exception report and DCB statement).
CREATE TABLE Consumer_Security (
  BranchCode int, Acno numeric(18,0), LimitNumber smallint, ItemNature varchar(100)
)
GO
-- Deposit insurance codes (reports join on accountcodes.agentcode).
CREATE TABLE dicgc (
  Code int NOT NULL, Descr varchar(100), PRIMARY KEY (Code)
)
GO
-- Deposits held as security (reports).
CREATE TABLE DepositSecMast (
  DepositAmount money, DepositNumber smallint, MaturityDate datetime, AccountNo numeric(18,0), SecurityId int,
  SecurityBaseCode smallint
)
GO
-- Messages printed on card statements (dCardTrnDetailFile).
CREATE TABLE CardStatementMessages (
  EffectiveDate datetime, Message text, Status smallint
)
GO
-- Card transaction types (dCardTrnDetailFile).
CREATE TABLE CardTrnTypes (
  Code int, Description varchar(100)
)
GO
-- Security depreciation/appreciation entered on a loan account (the security shortage reports).
CREATE TABLE DeprApprHistory (
  Acno numeric(18,0), OptionType smallint, TrnDate datetime, OldSecurityAmt money, NewSecAmount money,
  DepAmount money, OldDepDate datetime, NewDepDueDate datetime, Opr int
)
GO
-- The goods bought with a consumer loan (the loan report).
CREATE TABLE ConsumerLoanSecurity (
  Acno numeric(18,0), ItemNature varchar(100), BillNo varchar(30), BillDate datetime, TotalValue money
)
GO

-- Monitoring/research codes and the accounts mapped to them (bMonitoringResearchcodeMst, bReseachcodeAcMapping).
CREATE TABLE MonitoringResearchCodeMst (
  Code int NOT NULL,
  AlphaCode varchar(20),
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE ReseachCodeAcMapping (
  AcNo numeric(18,0) NOT NULL,
  ResearchCode int,
  PRIMARY KEY (AcNo)
)
GO
-- Regulatory capital figure (dSocietyResolution keeps one Status 0 row; the exposure report reads it).
CREATE TABLE RegulatoryCapital (
  Amount money,
  Status smallint,
  Operator int,
  EntryDate datetime
)
GO
-- Premises securities as the exception report reads them.
CREATE TABLE Premises_Security (
  Acno numeric(18,0),
  BranchCode int,
  LimitNumber smallint,
  StockEffectiveDate datetime
)
GO
-- Post-office certificates and other securities held against a loan (clsVELTAZOReport).
CREATE TABLE PostOfficeSecurity (
  Acno numeric(18,0),
  CertificateNo varchar(50),
  PoName varchar(100),
  AreaName varchar(100),
  DepositAmount money,
  DepositDate datetime,
  MaturityDate datetime,
  MaturityAmount money
)
GO
CREATE TABLE NormalSecurity (
  Acno numeric(18,0),
  Amount money,
  Description varchar(255),
  Remarks varchar(255)
)
GO
-- PL heads and their sub-heads for the society PL report.
CREATE TABLE PLHeadMapping (
  PLHeadAc numeric(18,0),
  PLHeadName varchar(100),
  PLSubHeadAc numeric(18,0),
  PLSubHeadName varchar(100)
)
GO
-- Vehicles held as security for a loan, as the society and loan reports read them.
CREATE TABLE VehicleSecurity (
  Acno numeric(18,0),
  SerialNumber smallint,
  Type smallint,
  VehicleType smallint,
  Make varchar(50),
  MfgYear smallint,
  VehicleNumber varchar(30),
  RegistrationNumber varchar(30),
  Regno varchar(30),
  RegDate datetime,
  ChasisNumber varchar(50),
  EngineNo varchar(50),
  Amount money,
  SellerName varchar(100),
  ValuationAmount money,
  InvoiceAmount money,
  InvoiceNumber varchar(50),
  Invoicedate datetime,
  PermintDetails varchar(100),
  TaxAmount money,
  taxpaiddate datetime,
  taxpaidupto datetime,
  HypothicationDate datetime,
  fitnesscertNo varchar(50),
  FitnessCertDate datetime,
  fitnesscertUpto datetime,
  BodybldginvNo varchar(50),
  bodybldgdate datetime,
  Bodybldgupto datetime,
  KeyNo varchar(30),
  keyrecvdate datetime,
  KeyReleaseDate datetime,
  status smallint
)
GO
-- Companies whose bonds and shares are held as security, as the society report reads them.
CREATE TABLE ScriptMaster (
  code varchar(20),
  name varchar(100)
)
GO
-- Shares held as stock security for a loan, as the security loan report reads them.
CREATE TABLE SharesStock_Security (
  acno numeric(18,0),
  branchcode int,
  limitnumber smallint,
  stockeffectivedate datetime
)
GO
-- Vehicles held as security for a loan, as the security loan report reads them.
CREATE TABLE Vehicle_Security (
  acno numeric(18,0),
  branchcode int,
  registrationno varchar(30),
  limitnumber smallint,
  stockeffectivedate datetime
)
GO
-- Shares held as stock security, as the DCB statement and the security report read them.
CREATE TABLE ShareStockSecurity (
  Acno numeric(18,0),
  LimitNumber smallint,
  SerialNumber smallint,
  BondMatDate datetime
)
GO
-- Shares and bonds held as security, as the society and security reports read them.
CREATE TABLE ShareSecurity (
  Acno numeric(18,0),
  CompanyCode varchar(20),
  CertificateNo varchar(50),
  NoOfShares int,
  IssueDate datetime,
  MarketValue money,
  DPID varchar(30),
  DPNAME varchar(100),
  ClientID varchar(30),
  LienDate datetime,
  ShareType smallint,
  Bonddate datetime
)
GO
-- Term deposits held as security for a loan, as the security reports read them.
CREATE TABLE TermDepositSecurity (
  acno numeric(18,0),
  accountno numeric(18,0),
  depositnumber smallint,
  ReceiptNumber varchar(30),
  securityType smallint,
  limitnumber smallint,
  DepositAmount money,
  DepositDate datetime,
  MaturityDate datetime,
  MaturityAmount money,
  status smallint
)
GO
-- Customers' logins at touch-screen kiosks, as the head-office report reads them.
CREATE TABLE TouchscreenLoginDetails (
  AutoNo int,
  UniqueId int,
  UserId varchar(20),
  CustNo int,
  IpAddress varchar(50),
  LogIn datetime,
  LogOut datetime
)
GO
-- Deposit interest by TDS slab, as the TDS slab report reads it.
CREATE TABLE TDSlabWiseIntCalc (
  acno numeric(18,0),
  Acname varchar(100),
  AcType smallint,
  Alphacode varchar(20),
  DepositNumber smallint,
  ReceiptNo varchar(30),
  FromDate datetime,
  DepositAmount money,
  RateOfInt decimal(9,4),
  PeriodinDays int,
  InterestAmount money,
  InterestAmt money,
  TDS money,
  PayToAcno numeric(18,0),
  Partwithdrawal money,
  TrnDate datetime
)
GO

-- Loan type headings the society reports group account types under (clsSociety; ActypeMap.MapCode).
CREATE TABLE LoanTypeHeader (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Accounts left out of the large cash transaction report (ClsReportHO).
CREATE TABLE LCTRExcludeAcNo (
  AcNo numeric(18,0)
)
GO
-- Government certificates (NSC, KVP) held as security for a loan, as the security registers read them
-- (clsSociety.DCBGovtCertSecurityReport, DCBSecurityWiseDetailReport, clsReport4, dPRTProcess, dDCBTdStatement,
-- clsVELTAZOReport).
IF OBJECT_ID('GovtCertSecurity') IS NULL
CREATE TABLE GovtCertSecurity (
  Acno numeric(18,0),
  LimitNumber smallint,
  SerialNumber int,
  SecDescr varchar(100),
  Type smallint,
  RegistrationNo varchar(50),
  PostOfficeName varchar(100),
  CertNo varchar(50),
  CertificateNo varchar(50),
  CertiFrom varchar(50),
  CertiTo varchar(50),
  InterestRate decimal(9,4),
  Amount money,
  SecurityValue money,
  MaturityAmount money,
  DepositDate datetime,
  MaturityDate datetime,
  Status smallint
)
GO
-- Insurance policies held as security for a loan (clsSociety.DCBSecurityWiseDetailReport's insurance subreport).
IF OBJECT_ID('InsuranceSecurity') IS NULL
CREATE TABLE InsuranceSecurity (
  Acno numeric(18,0),
  LimitNumber smallint,
  SerialNumber int,
  Insurancetype smallint,
  CompanyName varchar(100),
  PolicyNumber varchar(50),
  PolicyAmount money,
  Installment money,
  Frequency smallint,
  PolicyDate datetime,
  MaturityDate datetime,
  SecurityValue money,
  AsOnDateValue money,
  AreaName varchar(100),
  City varchar(50),
  Pin varchar(10)
)
GO
-- Columns report functions read that their tables lacked (issue 48's sweep): the appointment list's next due date,
-- priority and overdue amount (clsReport3.GetAppointmentList, over the three assignment lists), the Aadhaar inward
-- batch's entry date (clsReport3.GetAadhaarPaymentReport), the alert's sent status (clsReport3/5's SMS reports), the
-- salary bag payment's paying branch and supervisor (clsReport4.GetSalaryBagEmpDtl), the slip booking's cheque number
-- and particulars (clsReport4.GetSlipBookingTransData), the repayment schedule's extended flag
-- (clsReport5.GetDrawalWiseRePaymentSchedule), the nominee's flag and modification time (ClsReport1.getNominees)
-- and the capital note issue's supervisor (clsReport4.GetCapitalIssue).
ALTER TABLE AssignmentListCaller ADD NextDueDate datetime, JobPriority smallint, OverDueAmount money
GO
ALTER TABLE AssignmentListFieldOfficer ADD NextDueDate datetime, JobPriority smallint, OverDueAmount money
GO
ALTER TABLE AssignmentListCollector ADD NextDueDate datetime, JobPriority smallint, OverDueAmount money
GO
ALTER TABLE AadhaarInwardHeader ADD EntryDate datetime
GO
ALTER TABLE Alerts ADD SentStatus smallint
GO
ALTER TABLE SalaryBagEmpTransactions ADD PaidFromBranch int, Supervisor int
GO
ALTER TABLE ClearingSlipBooking ADD ChequeNumber int, Particulars varchar(200)
GO
ALTER TABLE LoanRepaymentsSchedule ADD Extended smallint
GO
ALTER TABLE Nominees ADD Flag smallint, ModifiedOn datetime
GO
ALTER TABLE CapitalNoteIssue ADD Spr int
GO
-- More columns report functions read that their tables lacked: the bond register's bond columns over
-- ShareStockSecurity (clsVELTAZOReport.GetDCBBondRegister), the gold loan due-date register's member and unit counts
-- over LimitAccount (clsSociety.GetDCBGoldLoanDueDateRegister), the account-type map's base type and alpha code
-- (clsSociety.GetLoanTypeHeader, GetDCBStatInRespectofAdvRecoveries), the enquiry's entry date
-- (ClsReportHO.GetGeneralEnquriyStatus) and the slab interest line's period end (clsReport5.GetFDInterestCalc).
ALTER TABLE ShareStockSecurity ADD BondNo varchar(30), BondDate datetime, BondSancDt datetime, BondEffDate datetime,
  BondExpDt datetime, Amount money, SanctionDate datetime, ShareType smallint, Operator int, Supervisor int, Status smallint
GO
ALTER TABLE LimitAccount ADD NoofMember int, NoofUnit int
GO
ALTER TABLE AcTypeMap ADD BaseType smallint, AlphaCode varchar(10)
GO
ALTER TABLE GeneralEnquriyMessage ADD EntryDate datetime
GO
ALTER TABLE TDSlabWiseIntCalc ADD ToDate datetime
GO
-- The security nature's display and regulatory codes and regulatory description the advances reports read
-- (clsReport4.CIBReport through GetSubQueryForLang1, clsReport4.43's sector-wise statements), and the applied
-- interest line's flag dIntAdvice's advices read (ClsReportHO.GetInterestBrWise).
ALTER TABLE SecurityNature ADD DisplayCode varchar(20), RegDispCode varchar(20), RegDescr varchar(100)
GO
ALTER TABLE IntAppliedDetails ADD IsODAfterApply smallint
GO
