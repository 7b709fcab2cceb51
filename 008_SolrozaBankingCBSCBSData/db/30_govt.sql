-- Government business, taxes, pensions and utility payments: OLTAS heads, challans and branch
-- scrolls, government heads, pension PPOs and their payments, utility payees and payments. Plain SQL
-- Server DDL, loaded through the SQL Server stand-in (not a real server); columns as the business
-- classes (bOLTAS*, bGovernment*, bPension*, bPPOControl, bTrnPensionPayment, bUtilityMaster, bTrnUtility)
-- fill them.

CREATE TABLE OLTASMinorHead (
  Code smallint NOT NULL,
  Descr varchar(100),
  IsTDS smallint,
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE OLTASPayNature (
  Code varchar(10) NOT NULL,
  Descr varchar(100),
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO
-- A government head and its sub-heads, each sub-head with the GL head it collects into and the
-- running number of its branch scroll (bOLTASTrn.GetOLTASBrScrlNo).
CREATE TABLE GovernmentHead (
  Code smallint NOT NULL,
  Discription varchar(100),
  DefaultReq smallint,
  DefaultSubHead smallint,
  Prefixcode varchar(10),
  RunningScrollNo int,
  IndirectInd smallint,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE GovernmentSubHead (
  Code smallint NOT NULL,
  Descr varchar(100),
  HeadCode smallint,
  GLAcNo numeric(18,0),
  BatchNo int,
  RunningScrollNo int,
  PrefixCode varchar(10),
  ReqPanTan smallint,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE OLTASBranchScroll (
  BranchCode int NOT NULL,
  SubHeadID smallint NOT NULL,
  ScrollAlpha varchar(10),
  ScrollNo int,
  PRIMARY KEY (BranchCode, SubHeadID)
)
GO
-- A tax challan (bOLTASTrn): Auto left to the server, ChallanNo numbered by dOLTASTrn.
CREATE TABLE OLTASTrn (
  Auto int IDENTITY(1,1) NOT NULL,
  DailyAuto int,
  TrnDate datetime,
  TrnAmount money,
  VoucherNo int,
  GovtHead smallint,
  GovtSubHead smallint,
  PAN varchar(20),
  TAN varchar(20),
  AssessesName varchar(100),
  ChallanNo int,
  AssYear varchar(10),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  Add4 varchar(100),
  Add5 varchar(100),
  State smallint,
  PinCode int,
  MinorHead smallint,
  PaymentNature smallint,
  BaseTax money,
  Surcharge money,
  PayCode1 varchar(10),
  Amount1 money,
  PayCode2 varchar(10),
  Amount2 money,
  PayCode3 varchar(10),
  Amount3 money,
  BranchScrollNo varchar(20),
  CorrectionStatus smallint,
  GovtChallanNo int,
  EducationalCess money,
  ReserveAmount1 money,
  ReserveAmount2 money,
  RefAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- Pension paying authorities (bPPOControl) and pension orders (bPensionMaster, Auto numbered by dPensionMaster).
CREATE TABLE PPOControl (
  Code int NOT NULL,
  Description varchar(100),
  DeptCode int,
  DA money,
  Status smallint,
  MedicalAllownce money,
  Organization int,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE PensionMaster (
  Auto int NOT NULL,
  PPONo varchar(30),
  Name varchar(100),
  BranchCode int,
  CreditAcNo numeric(18,0),
  PPOControlCode int,
  CommencementDate datetime,
  Basic money,
  CommutedAmount money,
  PensionType smallint,
  NomName1 varchar(100), NomRel1 smallint, NomDOB1 datetime,
  NomName2 varchar(100), NomRel2 smallint, NomDOB2 datetime,
  NomName3 varchar(100), NomRel3 smallint, NomDOB3 datetime,
  NomName4 varchar(100), NomRel4 smallint, NomDOB4 datetime,
  NomName5 varchar(100), NomRel5 smallint, NomDOB5 datetime,
  EntryOpr int, EntrySpr int, EntryNode int, EntryDate datetime, EntryAuthoNode int, EntryAuthoDate datetime,
  CorrOpr int, CorrSpr int, CorrNode int, CorrDate datetime, CorrAuthoNode int, CorrAuthoDate datetime,
  ClosingOpr int, ClosingSpr int, ClosingNode int, ClosingDate datetime, ClosingAuthoNode int, ClosingAuthoDate datetime,
  Status smallint,
  Authorised smallint,
  CloseReason varchar(100),
  TotalCommutedAmount money,
  BatchId int,
  PRIMARY KEY (Auto)
)
GO
-- A month's pension credited (bTrnPensionPayment), Auto numbered by dTrnPensionPayment.
CREATE TABLE TrnPensionPayment (
  Auto int NOT NULL,
  PPONo varchar(30),
  DailyAuto int,
  BranchCode int,
  TrnDate datetime,
  CreditAcNo numeric(18,0),
  Basic money,
  DA money,
  CommutedAmount money,
  MedicalAllownce money,
  PensionType smallint,
  Status smallint,
  Vouchertype smallint,
  PRIMARY KEY (Auto)
)
GO
-- Utility payees (bUtilityMaster, keyed by their collection account) and service types.
CREATE TABLE UtilServiceType (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE UtilityMaster (
  Acno numeric(18,0) NOT NULL,
  ChargesPLAcNo numeric(18,0),
  Descr varchar(100),
  RefNo varchar(30),
  ServiceType smallint,
  BatchNo int,
  RepName varchar(100),
  Particulars varchar(100),
  PRTFileName varchar(100),
  Code int,
  CurrencyCode varchar(3),
  PRIMARY KEY (Acno)
)
GO
-- A utility bill paid (bTrnUtility): keyed by the voucher it was paid with.
CREATE TABLE TrnUtility (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  ServiceType smallint,
  PartyName varchar(100),
  BillNo varchar(30),
  BillDate datetime,
  RefNo varchar(30),
  RefDate datetime,
  Valid smallint,
  Charges money,
  PANNo varchar(20),
  Add1 varchar(100),
  add2 varchar(100),
  City varchar(50),
  paymenttype smallint,
  ScrollId int,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
-- Service types have no screen of their own in the library: the one the utility job pays.
INSERT INTO UtilServiceType (Code, Descr, LangId) VALUES (1, 'ELECTRICITY', 'en-US')
GO

-- Utility bills loaded from a biller's file for collection (bBillCollection; Auto numbered by the server).
IF OBJECT_ID('BillCollection') IS NULL
CREATE TABLE BillCollection (
  Auto int IDENTITY(1,1) NOT NULL,
  FileName varchar(255),
  BatchID int,
  BillRefNo varchar(50),
  CustNo int,
  CustName varchar(100),
  UtilityCode smallint,
  EntryDate datetime,
  PeriodFrom datetime,
  PeriodTo datetime,
  Amount money,
  PaymentDueDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthoriseTime datetime,
  PaymentOpr int,
  PaymentDate datetime,
  DailyTrnAuto int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO

-- Tax patterns for other payments (bOthPayTaxPattern).
CREATE TABLE OthPayTaxPattern (
  Auto int NOT NULL,
  PatternNo varchar(20),
  STaxPatternNo varchar(20),
  EffectiveFrom datetime,
  EffectiveTo datetime,
  PatternDesc varchar(100),
  Limit money,
  Rate decimal(9,4),
  Operator int,
  Supervisor int,
  Status smallint,
  IsAuthorised smallint,
  EntryNode int,
  AuthoriseNode int,
  PRIMARY KEY (Auto)
)
GO
-- GL/PL heads open to other payments and their tax patterns (bOthPayGLPLMaster).
CREATE TABLE OthPayGLPLMaster (
  GLPLAcNo numeric(18,0) NOT NULL,
  IsTaxApplicable smallint,
  TaxPatternNo varchar(20),
  IsSTaxApplicable smallint,
  STaxPatternNo varchar(20),
  Clause varchar(50),
  CertificateNo varchar(50),
  ReturnFormNo varchar(50),
  AcNoForCredit numeric(18,0),
  TDSRate decimal(9,4),
  EntryDate datetime,
  Operator int,
  EntryNode int,
  IsAuthorised smallint,
  Supervisor int,
  AuthoriseNode int,
  Status int,
  PRIMARY KEY (GLPLAcNo)
)
GO
-- OLTAS direct-tax challans (bOLTASTransactions) and the minor heads they name (dMinorHead).
CREATE TABLE OLTASTransactions (
  Auto int NOT NULL,
  BranchCode int,
  TransNo int,
  TransDate datetime,
  BenfAcno numeric(18,0),
  PartyName varchar(100),
  AssessmentYear int,
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  Address4 varchar(100),
  Address5 varchar(100),
  State smallint,
  PinCode int,
  MinorHead smallint,
  PayNature varchar(50),
  BaseTax money,
  SurCharge money,
  PayCode1 varchar(20),
  PayCode2 varchar(20),
  PayCode3 varchar(20),
  Amount1 money,
  Amount2 money,
  Amount3 money,
  BranchScrollId varchar(50),
  Authorised smallint,
  Status smallint,
  Operator int,
  Supervisor int,
  EntryNode smallint,
  AuthorisationNode smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE MinorHead (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Account mobile recharges are paid from, per currency (bMobileRechargePara).
CREATE TABLE MobileRechargePara (
  CurrencyCode varchar(10) NOT NULL,
  AcNo numeric(18,0),
  PRIMARY KEY (CurrencyCode)
)
GO
-- Receipt accounting codes of government challans (dGovtChallanMaster).
CREATE TABLE RACodeMaster (
  FullRaCode varchar(50),
  Description varchar(255),
  Subhead int
)
GO
-- Government receipts (taxes, challans) taken with a voucher (bTrnGovernment), keyed by auto, date and branch.
CREATE TABLE TrnGovernment (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  Head smallint,
  SubHead smallint,
  PartyName varchar(100),
  RefNo varchar(50),
  RefDescr varchar(255),
  TaxPeriodFrom datetime,
  TaxPeriodTo datetime,
  ChallanNo smallint,
  Valid smallint,
  PanNo varchar(20),
  TANNo varchar(20),
  RegNumber varchar(50),
  Location varchar(100),
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
-- Payments to parties with their TDS and service tax (bTrnOthPayment), one row a voucher (date, voucher number, branch).
CREATE TABLE Trnothpayment (
  BranchCode int NOT NULL,
  DailyTrnNo int NOT NULL,
  TrnDate datetime NOT NULL,
  PaymentAmount money,
  PartyName varchar(100),
  PanNo varchar(20),
  SectionNo varchar(20),
  Particulars varchar(255),
  PaymentDate datetime,
  PaymentBank varchar(100),
  PaymentBranch varchar(100),
  PaymentOpr int,
  PaymentSup int,
  PaymentRemarks varchar(255),
  TDSAmount money,
  PaymentMode smallint,
  DailyAuto int,
  TDSTaxPatternNo smallint,
  Status int,
  STaxPatternNo smallint,
  STAXAmount money,
  VendorCode int,
  PartyAcno numeric(18,0),
  TaxPayAcno numeric(18,0),
  PRIMARY KEY (BranchCode, DailyTrnNo, TrnDate)
)
GO
-- Haj pilgrims' payments taken with a voucher (bHajTransaction; dHajTransaction numbers Auto).
CREATE TABLE TrnHajTransactions (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  AcNo numeric(18,0),
  Particulars varchar(255),
  Operator int,
  Supervisor int,
  RefDailyAutoNo int,
  Status smallint,
  PilgrimName varchar(100),
  PilgrimFName varchar(100),
  Province varchar(50),
  MinistrySrNo varchar(50),
  Amount money,
  BankFee money,
  TotalAmount money,
  CurrencyCode varchar(10),
  HajType varchar(20),
  PRIMARY KEY (Auto)
)
GO
-- Taxes paid through internet banking with the GL head they are credited to (dTaxLocation, dIBTaxPayment).
CREATE TABLE TaxMaster (
  Code int NOT NULL,
  TaxName varchar(100),
  GLAccountNo numeric(18,0),
  IBApplicable smallint,
  PRIMARY KEY (Code)
)
GO

-- Government challans and the heads each may be paid under (bGovtChallanMaster / dGovtChallanMaster).
CREATE TABLE GovtChallanMaster (
  ChallanNo smallint IDENTITY(1,1) NOT NULL,
  ChallanDesc varchar(100),
  MinorHeadAllowed varchar(200),
  GovtHeadAllowed varchar(200),
  GovtSubHeadAllowed varchar(200),
  ReqPANTAN smallint,
  PRIMARY KEY (ChallanNo)
)
GO
