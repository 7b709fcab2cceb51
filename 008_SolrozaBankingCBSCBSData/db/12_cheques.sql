-- Cheque book stock and issue (J10). Plain SQL Server DDL; columns and types as the cheque book classes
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
