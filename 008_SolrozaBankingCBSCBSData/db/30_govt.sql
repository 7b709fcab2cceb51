-- Government business, taxes, pensions and utility payments (J30): OLTAS heads, challans and branch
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
