-- Clearing (J11 outward, J12 inward): clearing banks and branches per city, return reasons,
-- cheques lodged for collection with their lots, outward and inward returns, inward clearing items.
-- Plain SQL Server DDL; columns and types as the data classes (008 dClearing*.vb, dLotMaster,
-- dReturnReason, dInwardClearingFile, dInwardReturn, dOutwardReturn) and the business classes read
-- and write them. Batches are split on lines holding just GO.

-- Other banks' codes in a clearing city (bClearingBanks); key city + code as dClearingBanks reads it.
CREATE TABLE ClearingBanks (
  CityCode smallint NOT NULL,
  Code int NOT NULL,
  Name varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  City varchar(50),
  Pin varchar(10),
  AgentCode int,
  ClearingMarking smallint,
  ClgHouse1 char(1),
  ClgHouse2 char(1),
  ClgHouse3 char(1),
  ClgHouse4 char(1),
  Status smallint,
  IsSelfBank smallint,
  PRIMARY KEY (CityCode, Code)
)
GO
-- Their branches (bClearingBranches); ClearingApplicable holds one digit per clearing type.
CREATE TABLE ClearingBranches (
  CityCode smallint NOT NULL,
  BankCode int NOT NULL,
  Code int NOT NULL,
  Name varchar(100),
  HighValue smallint,
  ClearingApplicable varchar(10),
  BranchCode int,
  PRIMARY KEY (CityCode, BankCode, Code)
)
GO
-- Cheque return reasons, one row per code and language (breturnreason writes LangId from the UI culture).
CREATE TABLE ReturnReason (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  ReasonHead varchar(100),
  SubPatternNo varchar(20),
  PRIMARY KEY (Code, LangID)
)
GO
-- Cheques lodged for collection (bClearingTransactions); Auto runs per branch and date.
CREATE TABLE ClearingTransactions (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  Status smallint,
  Type smallint,
  ClgType smallint,
  CrDr smallint,
  Amount money,
  BankCode int,
  ClgBranch int,
  CreditMultiIndicator smallint,
  Marking smallint,
  ReasonCode smallint,
  ReturnIndicator smallint,
  ReturnCharges money,
  Particulars varchar(255),
  DrawerName varchar(100),
  LocalHome smallint,
  AcType smallint,
  LedgerNumber smallint,
  ChequeNumber int,
  ChequeAlpha varchar(10),
  ChequeDate datetime,
  GovtHead smallint,
  GovtSubHead smallint,
  RefNo varchar(50),
  RefDesc varchar(100),
  PartyName varchar(100),
  PassingIndicator smallint,
  LoanAdjIndicator smallint,
  FriTransIndicator smallint,
  VoucherNumber int,
  VoucherTakenFrom smallint,
  VoucherType smallint,
  ScrollID int,
  TDBatchNumber int,
  AdviceFlag smallint,
  SystemGenerated smallint,
  CorrectionInd smallint,
  CorrectionTime datetime,
  CorrectionOperator int,
  CorrectionAuthoriser int,
  CorrectionNode smallint,
  ValueDate datetime,
  ValueAuto int,
  PrintedInPassBook smallint,
  LockTrn smallint,
  EntryTime datetime,
  EntryNode smallint,
  AuthorisationTime datetime,
  AuthorisationNode smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  ChannelID smallint,
  ChannelSubID smallint,
  LotNo int,
  LotDate datetime,
  LotMerged smallint,
  RejectCode smallint,
  LoanRecPrinciple money,
  LoanRecCharges money,
  LoanRecPenal money,
  LoanRecInterest money,
  UtilServiceType smallint,
  UtilBillNo varchar(50),
  UtilBillDate datetime,
  UtilRefDate datetime,
  GovtFromDate datetime,
  GovtToDate datetime,
  FundsTrf smallint,
  ReturnPattern varchar(20),
  ReturnSubPattern varchar(20),
  DeleteFlag smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(18,6),
  CurrencyAmount money,
  CTSAuto int,
  FDBookingAuto int,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Lots of lodged cheques (bLotMaster); Auto runs per branch, lot date and clearing type.
CREATE TABLE LotMaster (
  BranchCode int NOT NULL,
  LotDate datetime NOT NULL,
  ClgType smallint NOT NULL,
  Auto int NOT NULL,
  TrnDate datetime,
  StRecNo int,
  EndRecNo int,
  TotalRcds int,
  Amount money,
  Operator int,
  Status smallint,
  Merged smallint,
  Received smallint,
  Reversed smallint,
  Despatch smallint,
  PRIMARY KEY (BranchCode, LotDate, ClgType, Auto)
)
GO
-- Lodged cheques returned unpaid (bOutwardReturn).
CREATE TABLE OutwardReturn (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  ChequeDate datetime,
  ChequeNo int,
  BankCode int,
  ClearingDate datetime,
  ClgBranchCode int,
  Amount money,
  Reason1 int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  ReturnPattern varchar(20),
  ReturnSubPattern varchar(20),
  ReturnCharges money,
  VoucherNumber int,
  Particulars varchar(255),
  CurrencyCode varchar(10),
  CurrencyRate decimal(18,6),
  CurrencyAmount money,
  PostagePattern varchar(20),
  PostageSubPattern varchar(20),
  ReturnPostage money,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Cheques drawn on us that came in from the clearing house (bInwardClearingFile); Auto over the table.
CREATE TABLE InwardClearingFile (
  Auto int NOT NULL,
  ClgHouseId int,
  FileData varchar(255),
  ClgBankCityCd int,
  ClgBankCd int,
  ClgBrCd int,
  OWNBrCityCd int,
  OWNBankCd int,
  OWNBrCd int,
  FLDATE datetime,
  FLAMT money,
  FLCHQNO int,
  FLRBICD numeric(18,0),
  FLTRNCD int,
  FLACNO numeric(18,0),
  FLBLK numeric(18,0),
  AcNo numeric(18,0),
  Status int,
  Posted int,
  MultipleAcNos varchar(255),
  Remarks varchar(255),
  BranchCode int,
  Particulars varchar(255),
  TerminalId int,
  ChequeAlpha varchar(10),
  EntryTime datetime,
  PRIMARY KEY (Auto)
)
GO
-- Inward cheques returned unpaid (bInwardReturn); Auto over the table.
CREATE TABLE InwardReturn (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  DailyAuto int,
  ChequeDate datetime,
  ChequeNo int,
  BankCode int,
  ClearingDate datetime,
  ClgBranchCode int,
  Reason1 smallint,
  Reason2 smallint,
  Reason3 smallint,
  Reason4 smallint,
  Reason5 smallint,
  Operator int,
  Supervisor int,
  Amount money,
  ReturnPattern varchar(20),
  ReturnSubPattern varchar(20),
  ReturnCharges money,
  Status smallint,
  Authorised smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(18,6),
  CurrencyAmount money,
  ECS tinyint,
  ClearBalance money,
  MergeStatus smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Cheques booked on a deposit slip before they are lodged (dClearingTransactions slip booking); the
-- posting of a lodged cheque writes its voucher's number back here.
CREATE TABLE ClearingSlipBooking (
  Auto int NOT NULL,
  BatchAuto int,
  BranchCode int,
  TrnDate datetime,
  AcNo numeric(18,0),
  Amount money,
  TotalCheques int,
  SlipAmount money,
  ClgAuto int,
  DailyAuto int,
  DailyTrnDate datetime,
  IsPosted smallint,
  OtherBranchCode int,
  PRIMARY KEY (Auto)
)
GO
-- Clearing details of a clearing voucher (bTrnClgDetails, written with the voucher by bDailyTransactions);
-- CreditDate is set when the cheque is realised.
CREATE TABLE TrnClgDetails (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  Type smallint,
  BankCode int,
  Branch int,
  CreditMultiIndicator smallint,
  Marking smallint,
  ReturnIndicator smallint,
  ReturnCharges money,
  BookingDate datetime,
  CreditDate datetime,
  LocalHome smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- Inward cheques with their images, taken from the clearing house file and exported back
-- (dIWChqDetails, dIWChqImage).
CREATE TABLE IWChqDetails (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  ChqNo int,
  ChqDate datetime,
  Amount money,
  BankCode int,
  CityCode int,
  BrCode varchar(20),
  BrAlphaCode varchar(20),
  BCBCode varchar(20),
  BookingBCBCode varchar(20),
  RBIClgCode int,
  FrontImgFileName varchar(200),
  FrontImgSize int,
  FrontImgDate datetime,
  ImportedBy int,
  ImportedDate datetime,
  ImportedByRBI smallint,
  ImportedDateRBI datetime,
  Exported smallint,
  ExportBy int,
  ExportDate datetime,
  ExportedToRBI smallint,
  ExportToRBIBy int,
  ExportToRBIDate datetime,
  Varified smallint,
  Returned smallint,
  ReturnDate datetime,
  ReturnReason int,
  ReturnReasonDesc varchar(200),
  Opr int,
  Spr int,
  AuthoDate datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Inward collection (ICC) batches: the slip's totals against which the cheques are entered (dICC).
CREATE TABLE ICCSlipEntry (
  BatchId int NOT NULL,
  BranchCode int,
  SlipAmount money,
  TotalCheques int,
  BankCode int,
  ICCType smallint,
  OwnBranch int,
  SendingBank int,
  Status smallint,
  PRIMARY KEY (BatchId)
)
GO
-- The inward clearing file's lines for the bank's sub-members, set apart for their own file
-- (dInwardClearingFile: the same columns as InwardClearingFile, and the clearing type).
CREATE TABLE InwardClearingFileSubMember (
  Auto int NOT NULL,
  ClgHouseId int,
  FileData varchar(255),
  ClgBankCityCd int,
  ClgBankCd int,
  ClgBrCd int,
  OWNBrCityCd int,
  OWNBankCd int,
  OWNBrCd int,
  ClgType int,
  FLDATE datetime,
  FLAMT money,
  FLCHQNO int,
  FLRBICD numeric(18,0),
  FLTRNCD int,
  FLACNO numeric(18,0),
  FLBLK numeric(18,0),
  AcNo numeric(18,0),
  Status int,
  Posted int,
  MultipleAcNos varchar(255),
  Remarks varchar(255),
  BranchCode int,
  Particulars varchar(255),
  TerminalId int,
  ChequeAlpha varchar(10),
  EntryTime datetime,
  PRIMARY KEY (Auto)
)
GO
-- Signatures of inward-clearing cheques verified, with who verified them and where (dInwClgSignVerify).
CREATE TABLE INWCLGSIGNVERIFY (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Opr int,
  VerifyTime datetime,
  VerifyNode int,
  ClientIP varchar(50),
  VerifyStatus smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
