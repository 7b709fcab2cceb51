-- Clearing, outward and inward: clearing banks and branches per city, return reasons,
-- cheques lodged for collection with their lots, outward and inward returns, inward clearing items.
-- Plain SQL Server DDL; columns and types as the data classes (008 dClearing*.vb, dLotMaster,
-- dReturnReason, dInwardClearingFile, dInwardReturn, dOutwardReturn) and the business classes read
-- and write them. Batches are split on lines holding just GO.

-- Other banks' codes in a clearing city (bClearingBanks); key city + code as dClearingBanks reads it;
-- BranchCode as the advance cheque list (ClsReport2.GetAdvanceChequeList) reads it.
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
  BranchCode int,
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

-- Outward clearing cheques counted per branch (bBranchWiseCheques) and per drawee bank
-- (bBankWiseCheques) for a clearing date and type; Auto numbered by the server.
IF OBJECT_ID('BranchWiseCheques') IS NULL
CREATE TABLE BranchWiseCheques (
  Auto int IDENTITY(1,1) NOT NULL,
  CityCode smallint,
  BranchCode int,
  ClgDate datetime,
  ClgType smallint,
  NoofCheques int,
  Amount money,
  EntryBranchCode int,
  SendToBranch smallint,
  Status smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  SendOpr int,
  RecdByBranch smallint,
  GeneratedFileName varchar(255),
  FileWithHdrFtr smallint,
  FileWithFiller smallint,
  ClgAuto int,
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('BankWiseCheques') IS NULL
CREATE TABLE BankWiseCheques (
  Auto int IDENTITY(1,1) NOT NULL,
  CityCode smallint,
  ClgDate datetime,
  ClgType smallint,
  BankCode int,
  NoofCheques int,
  Amount money,
  EntryBranchCode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  Send smallint,
  SendOpr int,
  PRIMARY KEY (Auto)
)
GO

-- CPCS bills purchase parameters per account type (dCPCSParameters).
CREATE TABLE CPCSParameters (
  AcType smallint NOT NULL, CurrencyCode varchar(10) NOT NULL, Margin decimal(9,4), Days1 int, Rate1 decimal(9,4),
  Days2 int, Rate2 decimal(9,4), Days3 int, Rate3 decimal(9,4), Days4 int, Rate4 decimal(9,4), Days5 int,
  Rate5 decimal(9,4), EntryDate datetime, EntryNode int, Opr smallint, Status smallint, PRIMARY KEY (AcType, CurrencyCode)
)
GO
-- Bills purchased under CPCS (bCPCSBills).
CREATE TABLE CPCSBills (
  AutoNo int NOT NULL, BranchCode int, CPCSAcNo numeric(18,0), BillNo varchar(30), BillAmount money,
  BillDate datetime, SupplierCode int, ChequeNo int, ChequeDate datetime, NoOfDays int, MarginPer money,
  MarginAmount money, PurchaseAmount money, DueDate datetime, EntryOpr int, EntryDate datetime, EntryNode int,
  AuthoOpr int, AuthoNode int, AuthoDate datetime, Status smallint, Authorised smallint, PaymentDate datetime,
  PaymentOpr int, PaymentNode int, ReceiveDate datetime, ReceiveOpr int, ReceiveNode int, PaymentBranchCode int,
  PaymentDailyAuto int, PaymentScrollID int, PaymentTDBatchID int, ReceiveBranchCode int, ReceiveDailyAuto int,
  ReceiveScrollID int, ReceiveTDBatchID int, IntDays int, IntRate money, IntAmount money, PRIMARY KEY (AutoNo)
)
GO
-- CPCS account to current account mapping (dCPCSAccountsMapping).
CREATE TABLE CPCSAccountsMapping (
  CPCSAcNo numeric(18,0) NOT NULL, CurrentAcNo numeric(18,0), EntryDate datetime, EntryNode int, Opr smallint,
  Status smallint, PRIMARY KEY (CPCSAcNo)
)
GO
-- Inward cheques received from the clearing house (dChequesRecdClgHouse).
CREATE TABLE ChequesRecdClgHouse (
  Auto int NOT NULL, EntryBranchCode int, CityCode smallint, ClgDate datetime, ClgType smallint, NoofCheques int,
  Amount money, Operator int, Supervisor int, Authorised smallint, Status smallint, Send smallint, SendOpr int,
  MICRFileName varchar(100), BankWiseEntryGenerated smallint, BranchWiseEntryGenerated smallint,
  BranchWiseDataDispatched smallint, FileWithHdrFtr smallint, FileWithFiller smallint, ClgHouseID int, BankCode int,
  ColOwnBrCd varchar(50), PRIMARY KEY (Auto)
)
GO
-- Cheque images and details for CTS clearing (dCTSDetails).
CREATE TABLE CTSDetails (
  Auto int NOT NULL, BCBCode varchar(20), BankCode smallint, CityCode smallint, BrCode smallint, FrontImgSize int,
  FrontImgDate datetime, FrontImgFileName varchar(100), FrontImageType smallint, BackImgSize int,
  BackImgDate datetime, BackImgFileName varchar(100), BackImageType smallint, Varified smallint,
  ImportedBy varchar(50), Exported smallint, ExportDate datetime, ExportBy varchar(50), Status smallint,
  PayeeAcNo varchar(30), Archived smallint, ArchivedOn varchar(50), ArchiveLabel varchar(50), CurrencyAmount money,
  CurrencyRate decimal(15,6), CurrencyCode varchar(10), FrontSideComputedHash varchar(50),
  BackSideComputedHash varchar(50), DrCurrencyAmount money, DrCurrencyCode varchar(10), CrCurrencyAmount money,
  crCurrencycode varchar(10), slipBookingAuto varchar(50), SlipBookingBatchAuto int, PRIMARY KEY (Auto)
)
GO
-- CTS file numbers handed out (customerData).
CREATE TABLE CTSFilIdSequenceid (
  FileId int NOT NULL, SequenceId int NOT NULL, GeneratedFileName varchar(100), GeneratedTime datetime, Opr smallint,
  PRIMARY KEY (FileId, SequenceId)
)
GO
-- CTS cheque images returned (dClearingTransactions).
CREATE TABLE CTSChqImage1113 (
  Auto int, ReturnDate datetime, ReturnReason varchar(200)
)
GO
-- CTS clearing items (dCTSTransactions).
CREATE TABLE CTSTransactions (
  Auto int NOT NULL, BatchId int, FileId int, CreationDate datetime, BranchCode int, WorkingDate datetime,
  CTSFileType smallint, ItemSeqNum int, BOFDRouttNo int, BOFDBusDate datetime, DepositorAcNo numeric(18,0),
  ChequeNo int, PayorBankRoutNo int, TransCode smallint, Amount money, ClgDate datetime, DraweeAcNo numeric(18,0),
  NumOfImageViews smallint, IFSC varchar(50), ReturnReason int, Opr smallint, EntryTime datetime, Status smallint,
  EntryNode int, FileName varchar(200), IsProcessed smallint, ProcessBy int, Processtime datetime, ProcessNode int,
  RefAuto int, RefBranchCode int, RefDate datetime, Remarks varchar(255), PRIMARY KEY (Auto)
)
GO
-- Cheques returned by the clearing house (dChqReturnFromRBI).
CREATE TABLE ChqReturnFromRBI (
  Auto int NOT NULL, ReturnDate datetime, BranchCode int, BCBCode varchar(20), ChqNo int, ChqDate datetime, Amount money,
  Returned smallint, RetReasonCode smallint, RetReason varchar(100), Opr smallint, Spr smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
-- CTS cheque image files (dctsimgdetails).
CREATE TABLE ctsimgdetails (
  Auto int NOT NULL, MasterID int, FrontSide varchar(50), BackSide varchar(50), PRIMARY KEY (Auto)
)
GO
-- CTS return reasons per language (dReturnReason).
CREATE TABLE CTSReturnReason (
  Code int NOT NULL, LangId varchar(10) NOT NULL, ReasonHead varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- The several credits of one clearing cheque (bTrnClgMultipleCredit), keyed by the cheque's auto, date and branch and the credit.
CREATE TABLE TrnClgMultipleCredit (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  CreditID smallint NOT NULL,
  Acno numeric(18,0),
  Amount money,
  CreditAcno numeric(18,0),
  CreditVoucherNature smallint,
  CreditVoucherRefer varchar(50),
  CreditSingleSlip smallint,
  CreditDate datetime,
  Particulars varchar(255),
  ValueAuto int,
  ValueDate datetime,
  PRIMARY KEY (Auto, TrnDate, BranchCode, CreditID)
)
GO
-- Clearing cheques read from an ASCII file (bTrnClearingAscii), keyed by branch, batch and serial.
CREATE TABLE TrnClearingAscii (
  BranchCode int NOT NULL,
  BatchId int NOT NULL,
  BatchSrNo int NOT NULL,
  Acno numeric(18,0),
  TrnDate datetime,
  ClgType smallint,
  Amount money,
  ChequeDate datetime,
  ChequeNumber int,
  ClgBankCode int,
  ClgBranchCode int,
  DrawerName varchar(100),
  EntryNode smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthorisationNode smallint,
  Status smallint,
  InValid smallint,
  ReturnReason smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(9,4),
  CurrencyAmount money,
  PRIMARY KEY (BranchCode, BatchId, BatchSrNo)
)
GO
-- The several credits of one forward-clearing cheque (bTrnForwardClgMultipleCredit), as TrnClgMultipleCredit.
CREATE TABLE TrnForwardClgMultipleCredit (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  CreditID smallint NOT NULL,
  Acno numeric(18,0),
  Amount money,
  CreditAcno numeric(18,0),
  CreditVoucherNature smallint,
  CreditVoucherRefer varchar(50),
  CreditSingleSlip smallint,
  CreditDate datetime,
  Particulars varchar(255),
  MergeStatus smallint,
  ValueAuto int,
  ValueDate datetime,
  PRIMARY KEY (Auto, TrnDate, BranchCode, CreditID)
)
GO
-- Sub-member banks of the inward clearing (dInwardClearingFile numbers MemberNumber and saves the client's rows).
CREATE TABLE SubMemberBanks (
  MemberNumber int NOT NULL,
  PRIMARY KEY (MemberNumber)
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
-- Cheques booked ahead of their clearing date (bForwardBooking through dForwardBooking, numbered on Auto a branch and
-- date, saved through UpdateDataTable; ClsReportHO.GetForwardBookingReg; dAuthorisation lists the unauthorised).
-- Loads before 25_closure.sql's one-column stand-in of it.
IF OBJECT_ID('ForwardBooking') IS NULL
CREATE TABLE ForwardBooking (
  Acno numeric(18,0),
  AcType smallint,
  AdviceFlag smallint,
  Amount money,
  AuthorisationNode int,
  AuthorisationTime datetime,
  Authorised smallint,
  Auto int NOT NULL,
  BankCode int,
  BranchCode int NOT NULL,
  ChannelID smallint,
  ChannelSubID smallint,
  ChequeAlpha varchar(10),
  ChequeDate datetime,
  ChequeNumber int,
  ClgBranch int,
  ClgType smallint,
  CorrectionAuthoriser int,
  CorrectionInd smallint,
  CorrectionNode smallint,
  CorrectionOperator int,
  CorrectionTime datetime,
  CrDr smallint,
  CreditMultiIndicator smallint,
  CurrencyAmount money,
  CurrencyCode varchar(10),
  CurrencyRate decimal(15,6),
  DepositNumber smallint,
  DrawerName varchar(100),
  EntryNode int,
  EntryTime datetime,
  ForwardBookDate datetime,
  FriTransIndicator tinyint,
  GovtHead smallint,
  GovtSubHead smallint,
  LedgerNumber smallint,
  LoanAdjIndicator smallint,
  LocalHome smallint,
  LockTrn smallint,
  Marking smallint,
  MergeStatus smallint,
  Operator int,
  Particulars varchar(255),
  PartyName varchar(100),
  PassingIndicator smallint,
  PrintedInPassBook tinyint,
  ReasonCode smallint,
  RefDesc varchar(100),
  RefNo varchar(50),
  ReturnCharges money,
  ReturnIndicator smallint,
  ScrollID int,
  Status smallint,
  Supervisor int,
  SystemGenerated tinyint,
  TDBatchNumber int,
  TrnDate datetime NOT NULL,
  Type smallint,
  UtilBillNo varchar(50),
  ValueAuto int,
  ValueDate datetime,
  VoucherNumber int,
  VoucherTakenFrom smallint,
  VoucherType smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
