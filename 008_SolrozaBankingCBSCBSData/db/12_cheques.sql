-- Cheque book stock and issue. Plain SQL Server DDL; columns and types as the cheque book classes
-- (bChequeBookStockTrnHO/Br, bBranchInwardChqTrn, bCustomerInwardChqTrn, bChequeBookSummary) and their
-- data classes name them. ChequeBook itself stands in 07_posting.sql. Batches are split on lines holding just GO.

-- HO stock, one row per book (dChequeBookStockTrnHO: where auto = n; Auto = MAX(Auto) + 1 before
-- UpdateDataTable). Status 0 free at HO, 1 despatched, 9 lost/deleted.
CREATE TABLE ChequeBookStockTrnHO (
  Auto int NOT NULL,
  Pages smallint,
  Series varchar(6),
  StartPage int,
  BranchCode int,
  CustNo int,
  AcNo numeric(18,0),
  DispatchDate datetime,
  DispatchBy int,
  DispatchThru varchar(50),
  DispatchRegNo varchar(50),
  DispatchAuthorised smallint,
  RecDate datetime,
  RecBy int,
  RecRegNo varchar(50),
  RecAuthorised smallint,
  Status smallint,
  Acknowledged smallint,
  IsLooseCheqBook smallint,
  CurrencyCode varchar(10),
  ChequeType int,
  PRIMARY KEY (Auto)
)
GO

-- Branch stock, one row per book received from HO (dChequeBookStockTrnBr: where auto = n).
CREATE TABLE ChequeBookStockTrnBr (
  Auto int NOT NULL,
  BranchCode int,
  Pages smallint,
  Series varchar(6),
  StartPage int,
  UserID int,
  CustCode int,
  AcNo numeric(18,0),
  IssueDate datetime,
  IssueBy int,
  IssueAuthorised smallint,
  UserConfirmation smallint,
  UserConfDate datetime,
  Reverse smallint,
  ReverseAuthorised smallint,
  Status smallint,
  DispatchDate datetime,
  DispatchBy int,
  DispatchThru varchar(50),
  DispatchRegNo varchar(50),
  DispatchAuthorised smallint,
  RecDate datetime,
  RecBy int,
  RecAuthorised smallint,
  Acknowledged smallint,
  IsLooseCheqBook smallint,
  CurrencyCode varchar(10),
  ChequeType int,
  PRIMARY KEY (Auto)
)
GO

-- The branch's queue of books despatched by HO (bHO.MakeBranchQueueTrn), received and passed at the branch.
CREATE TABLE BranchInwardChqTrn (
  Auto int NOT NULL,
  BranchCode int,
  Pages smallint,
  Series varchar(6),
  StartNo int,
  NoOfBooks int,
  RcdEntryDate datetime,
  RcdOperator int,
  RcdSupervisor int,
  RcdAuthoDate datetime,
  RcdAuthorised smallint,
  Status smallint,
  Despatch smallint,
  DespatchAutho smallint,
  DispatchThru varchar(50),
  DispatchRegNo varchar(50),
  CurrencyCode varchar(10),
  ChequeType int,
  ChequeValidity smallint,
  PRIMARY KEY (Auto)
)
GO

-- Books marked for a customer's account, waiting to be passed (bCustomerInwardChqTrn).
CREATE TABLE CustomerInwardChqTrn (
  Auto int NOT NULL,
  BranchCode int,
  CustNo int,
  Acno numeric(18,0),
  Pages smallint,
  Series varchar(6),
  StartNo int,
  NoOfBooks int,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  AuthoDate datetime,
  Authorised smallint,
  Status smallint,
  ByTeller smallint,
  EntryFrom varchar(10),
  DispatchThru varchar(50),
  DispatchRegNo varchar(50),
  IssueCharges money,
  WaiveInd smallint,
  WaiveCharges money,
  PatternNo varchar(20),
  SubPatternNo varchar(20),
  CurrencyCode varchar(10),
  PostageCharges money,
  PostagePatternNo varchar(20),
  PostageSubPatternNo varchar(20),
  Particulars varchar(255),
  ChequeType int,
  ChequeValidity int,
  PRIMARY KEY (Auto)
)
GO

-- Books held per branch and page size (bChequeBookSummary: where branchcode = n).
CREATE TABLE ChequeBookSummary (
  BranchCode int NOT NULL,
  Pages10 int,
  Pages20 int,
  Pages25 int,
  Pages50 int,
  Pages100 int,
  D1 int,
  D2 int,
  D3 int,
  D4 int,
  D5 int,
  PRIMARY KEY (BranchCode)
)
GO

-- Products linked to the bank (DataCommon.GetProductIntegrationList: SELECT * from ProductIntegration);
-- no row, or IsLive 0, means the product is not used.
CREATE TABLE ProductIntegration (
  Code int NOT NULL,
  IsLive smallint,
  PRIMARY KEY (Code)
)
GO

-- Other banks and their branches (bBankMaster; Code given by the client).
IF OBJECT_ID('BankMaster') IS NULL
CREATE TABLE BankMaster (
  Code int NOT NULL,
  BankName varchar(100),
  BranchName varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  City varchar(50),
  Pin varchar(10),
  PRIMARY KEY (Code)
)
GO

-- Cheque books a branch sends back to head office (dChqBookTrfToHO); Auto is numbered by the server (the code sets
-- it on Oracle only).
CREATE TABLE ChqBookTrfToHO (
  Auto int IDENTITY(1,1) NOT NULL, BatchId int, Pages smallint, Series varchar(6), StartPageNo int, BranchCode int,
  TrfDate datetime, Opr smallint, EntryNode int, Spr smallint, AuthoNode int, Authorised smallint, Status smallint,
  RecBy int, RecAuthorised smallint, PRIMARY KEY (Auto)
)
GO
-- Accounts barred from cheque books (dChequeBookNotAllowAcMst).
CREATE TABLE ChequeBookNotAllowAcMst (
  Auto int NOT NULL, Acno numeric(18,0), BranchCode int, Opr smallint, Spr smallint, EntryDate datetime,
  EntryNode int, AuthoDate datetime, AuthoNode int, Status smallint, Authorised smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Cheque book requests (dChequeBookRequest); Auto is numbered by the server (the code sets it on Oracle only).
CREATE TABLE ChequeBookRequest (
  Auto int IDENTITY(1,1) NOT NULL, BranchCode int, Acno numeric(18,0), Pages smallint, NoofBooks smallint,
  Particulars varchar(200), Opr smallint, Spr smallint, Status smallint, Authorised smallint, EntryDate datetime,
  AsciiGenerated smallint, AsciiGeneratedDate datetime, AsciiGeneratedOpr smallint, BearerOrder smallint,
  StartingChqNumber int, EndingChqNumber int, PatternNo varchar(20), SubPatternNo varchar(20), Charges money, PRIMARY KEY (Auto)
)
GO
-- Cheques marked unpaid (dChequeBook).
CREATE TABLE ChequeUnPaidMarking (
  Authorised smallint, Spr smallint, AuthorisedNode int, Acno numeric(18,0), ChequeAlpha varchar(10),
  ChequeNumber int, Opr smallint, EntryTime datetime, NodeID int
)
GO
-- Cheque book indent levels per branch grade (dChequeBookIndentPara).
CREATE TABLE ChequeBookIndentPara (
  BranchGrade smallint NOT NULL, Pages smallint NOT NULL, ChequeType smallint NOT NULL,
  StationaryType smallint NOT NULL, SchemeAlpha varchar(10) NOT NULL, Series varchar(6) NOT NULL, MinStock int,
  IndentSize int, PRIMARY KEY (BranchGrade, Pages, ChequeType, StationaryType, SchemeAlpha, Series)
)
GO
-- Cheque book indents (dChequeBookIndentTrn); Auto is numbered by the server (no code numbers it).
CREATE TABLE ChequeBookIndentTrn (
  Auto int IDENTITY(1,1) NOT NULL, BranchCode int, Pages smallint, ChequeType smallint, MinStock int, ExistingStock int,
  IndentedStock int, IndentDate datetime, EntryTime datetime, FlagReceived smallint, ReceiveDate datetime,
  ReceiveTime datetime, StationaryType smallint, SchemeAlpha varchar(10), Series varchar(6), IsManualEntry smallint,
  EntryOpr int, EntryReason varchar(100), IsLive smallint, Available int, IndentSize int, PRIMARY KEY (Auto)
)
GO
-- Cheque book stock per branch and size (dChequeBookStockTrnHO).
CREATE TABLE chequebookStockMaster (
  BranchCode int, Pages smallint, OpeningBalance int, Received int, Issued int
)
GO
-- Cheque books withdrawn (dChequeBook; Auto is numbered by the server, which the code sets on Oracle only).
CREATE TABLE ChequebookWithdrawLog (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), DeletedDescr varchar(100), Opr int, EntryTime datetime,
  EntryNode int, PRIMARY KEY (Auto)
)
GO
-- Cheque books deleted (bChequeBookDeleteHistory, written when bChequeBook's deletion is passed; Auto from
-- GetNextAutoNo, the key it saves by; the cheque book issue scroll and the exceptional report list them).
CREATE TABLE ChequeBookDeleteHistory (
  Auto int NOT NULL, TrnDate datetime, BranchCode int, Acno numeric(18,0), StartNo int, Pages smallint, Series varchar(6),
  IssueDate datetime, IssOpr int, IssSpr int, DelOpr int, DelSpr int, Status smallint, Authorised smallint, PRIMARY KEY (Auto)
)
GO
-- Cheque leaves reprinted (dChequeBook inserts its values by position, in this order; Auto, last, is
-- numbered by the server, which the code sets on Oracle only).
CREATE TABLE ChequeBookRePrint (
  BranchCode int, Acno numeric(18,0), ChequeAlpha varchar(10), ChequeNumber int, Pages smallint,
  RePrintDateTime datetime, RePrintNode int, RePrintOpr int, Auto int IDENTITY(1,1) NOT NULL, PRIMARY KEY (Auto)
)
GO
-- Cheques captured for CTS/TBA (dChqDetails).
CREATE TABLE ChqDetails (
  Auto int NOT NULL, TrnDate datetime, BranchCode int, LocalOutstation smallint, OwnOther smallint,
  Acno numeric(18,0), AcNoAlpha varchar(50), Name varchar(100), ChqNo int, ChqDate datetime, Amount money,
  BCBCode varchar(20), BankCode smallint, CityCode smallint, BrCode smallint, DrawerName varchar(100),
  Particulars varchar(200), ClearingType smallint, ChargesPattern smallint, Charges money, FrontScanOver smallint,
  FrontImgSize int, FrontImgDate datetime, BackScanOver smallint, BackImgSize int, BackImgDate datetime,
  UniqueNo varchar(30), Authorised smallint, Opr smallint, Spr smallint, Status smallint, Exported smallint,
  ExportMedia smallint, ExportDate datetime, ExportBy varchar(50), BookedInTBA smallint, BookingDate datetime,
  BookingVchrNo int, PostedInTBA smallint, PostingDate datetime, CreditedInTBA smallint, CreditDate datetime,
  Returned smallint, ReturnDate datetime, ReturnReason smallint, RetChrgPattern smallint, RetCharges money,
  Archived smallint, ArchivedOn varchar(50), ArchiveLabel varchar(50), CopyTemporary smallint, BankName varchar(100),
  BranchName varchar(100), City varchar(50), OccType smallint, PRIMARY KEY (Auto)
)
GO

-- MICR transaction codes and their cheque series (bMICRTransactionCode); the last cheque number per branch.
CREATE TABLE MICRTransactionCode (
  TrnCode smallint NOT NULL,
  Description varchar(100),
  InwdClgByServiceBr smallint,
  BaseType varchar(20),
  LastChequeNumber int,
  Series varchar(20),
  PRIMARY KEY (TrnCode)
)
GO
CREATE TABLE MICRTransactionCodeBr (
  BranchCode int NOT NULL,
  TrnCode smallint NOT NULL,
  LastChequeNumber int,
  PRIMARY KEY (BranchCode, TrnCode)
)
GO
-- Cheque books returned from branches (bReturnInwardChqTrn).
CREATE TABLE ReturnInwardChqTrn (
  Auto int NOT NULL,
  BranchCode int,
  Pages smallint,
  StartNo int,
  NoofBooks int,
  RcdOperator int,
  RcdEntryDate datetime,
  RcdSupervisor int,
  RcdAuthoDate datetime,
  RcdAuthorised smallint,
  Status smallint,
  Despatch smallint,
  DespatchAutho smallint,
  PRIMARY KEY (Auto)
)
GO
-- Cheques printed from the system for an account (dChqDetails reads and marks them used).
CREATE TABLE VirtualChequeBook (
  auto int,
  acno numeric(18,0),
  chequenumber int,
  amount money,
  printdate datetime,
  status smallint
)
GO

-- Loose cheque leaves asked for (queue) and issued (bLooseChequeBook / dLooseChequeBook,
-- dLooseChequeQueue), and inward cheque stock reported lost (bChequeBookStockTrnBr / dLostInwardChqTrn).
CREATE TABLE LooseChequeQueue (
  Auto int NOT NULL,
  BranchCode int,
  Series varchar(20),
  StartNo int,
  Pages smallint,
  NoOfBooks smallint,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthoriseDate datetime,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE LooseChequeBook (
  Auto int NOT NULL,
  BranchCode int,
  Series varchar(20),
  StartPage int,
  Pages smallint,
  IssueDate datetime,
  IssueOperator int,
  IssueSupervisor int,
  RefDate datetime,
  RefOperator int,
  RefSupervisor int,
  PaidInd varchar(50),
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE LostInwardChqTrn (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  CustNo int,
  CurrencyCode varchar(5),
  Series varchar(20),
  StartNo int,
  Pages smallint,
  NoOfBooks smallint,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  AuthoDate datetime,
  HOInd smallint,
  IsHOEntry smallint,
  ReferStr varchar(100),
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Cheque book stock received at head office for a branch (bHoInwardChqTrn / dHOInwardChqTrn).
CREATE TABLE HOInwardChqTrn (
  Auto int NOT NULL,
  BranchCode int,
  CurrencyCode varchar(10),
  ChequeType int,
  Series varchar(20),
  StartNo int,
  Pages smallint,
  NoOfBooks int,
  LastIssuedStartNo int,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  AuthoDate datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Advance (post-dated) cheques entered against an account (RGAdvAreaCheque through dAdvancesCheques, saved through
-- UpdateDataTable, GetRecord selects by account, date and cheque number; ClsReport2.GetAdvanceChequeList).
-- Loads before 25_closure.sql's one-column stand-in of it.
IF OBJECT_ID('AdvanceCheques') IS NULL
CREATE TABLE AdvanceCheques (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  TrnDate datetime NOT NULL,
  ChequeNo int NOT NULL,
  Amount money,
  ClgBankCode int,
  ClgBranchCode int,
  TrnType smallint,
  Status smallint,
  Remarks varchar(200),
  DebitAccount numeric(18,0),
  ClearingType smallint,
  PRIMARY KEY (Acno, TrnDate, ChequeNo)
)
GO
