-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Cash counter: the cashier's drawer per branch, teller and currency (balances, note and coin
-- counts of the day and of the previous day). CashierAccounts is in 02_users.sql and
-- CashierTransactions in 07_posting.sql. Batches are split on lines holding just GO.

-- One row per branch, teller code (the user's code) and currency, as bCashier reads and writes it
-- and lanvovexProc_CashierTransInsert updates it; key as dCashier.GetRecordByCurrCode finds it.
CREATE TABLE Cashier (
  BranchCode int NOT NULL,
  Code int NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  BalanceDate datetime,
  OpeningBalance money,
  Receipt int,
  Credit money,
  Payment int,
  Debit money,
  ClosingBalance money,
  C10000 int,
  C5000 int,
  C2000 int,
  C1000 int,
  C500 int,
  C250 int,
  C200 int,
  C100 int,
  C50 int,
  C25 int,
  C20 int,
  C10 int,
  C5 int,
  C2 int,
  C1 int,
  Coins money,
  Coin1 int,
  Coin2 int,
  Coin5 int,
  Coin10 int,
  POpeningBalance money,
  PClosingBalance money,
  PDate datetime,
  P10000 int,
  P5000 int,
  P2000 int,
  P1000 int,
  P500 int,
  P250 int,
  P200 int,
  P100 int,
  P50 int,
  P25 int,
  P20 int,
  P10 int,
  P5 int,
  P2 int,
  P1 int,
  Pcoins money,
  PCoin1 int,
  PCoin2 int,
  PCoin5 int,
  PCoin10 int,
  PRIMARY KEY (BranchCode, Code, CurrencyCode)
)
GO

-- Tokens of a branch (bTokenMaster / dTokenMaster): a cash withdrawal voucher entered with a token
-- sets its Status to 1 until the teller pays the voucher and frees it (0). Guarded, as 26_dayend.sql
-- makes it for the day end; key as bTokenMaster saves a row.
IF OBJECT_ID('TokenMaster') IS NULL
CREATE TABLE TokenMaster (
  BranchCode int NOT NULL,
  TokenNo int NOT NULL,
  Status tinyint,
  Description varchar(100),
  Remark varchar(255),
  IssuedDate datetime,
  Operator int,
  Supervisor int,
  PRIMARY KEY (BranchCode, TokenNo)
)
GO

-- Currency conversions at the counter (bTrnCurrencyConversion / dTrnCurrencyConversion): filled by
-- the teller's receipt of foreign cash (cashier option 14, ReceiptCashierAuto) and settled by the payment
-- in the other currency (option 15, PaymentDone, PaymentCashierAuto); Auto is numbered per branch.
CREATE TABLE TrnCurrencyConversion (
  Auto int NOT NULL,
  BranchCode int NOT NULL,
  TrnDate datetime,
  Amount money,
  CurrencyCode varchar(10),
  CurrencyAmount money,
  CurrencyRate numeric(18,6),
  ToCurrencyCode varchar(10),
  ToCurrencyRate numeric(18,6),
  ConvertRate numeric(18,6),
  ConvertAmount money,
  DecimalAmount money,
  Particulars varchar(255),
  ScrollID int,
  TDBatchNumber int,
  Operator int,
  EntryNode int,
  Supervisor int,
  AuthoNode int,
  Status smallint,
  PaymentDone smallint,
  IsOtherCurrency smallint,
  ReceiptCashierAuto int,
  PaymentCashierAuto int,
  OtherCurrencyRate numeric(18,6),
  CableConvertAmount money,
  DiffExchangeAmount money,
  auctionauto int,
  Auctiondate datetime,
  AuctionNumber int,
  LicenseNumber varchar(50),
  BidderNo int,
  SettleType tinyint,
  PRIMARY KEY (Auto, BranchCode)
)
GO

-- Cash deposit scrolls (dCashDepoScrollMst); Auto is numbered by the server (the code sets it on Oracle only).
CREATE TABLE CashDepoScrollMst (
  Auto int IDENTITY(1,1) NOT NULL, ScrollNo int, BranchCode int, TrnDate datetime, DailyAuto int, CashierAuto int,
  Acno numeric(18,0), CurrencyCode varchar(10), Amount money, EntryOpr int, EntryNode int, EntryTime datetime,
  Status smallint, Indicator smallint, Commission money, Exchange money, Particulars varchar(200),
  statementrequest smallint, ATMCardRequest smallint, GeneralEnquriyMessage varchar(200), PRIMARY KEY (Auto)
)
GO
-- Cash withdrawal requests (DCashWithdrawalRequest).
CREATE TABLE CashWithdrawalRequest (
  Auto int NOT NULL, BranchCode int, TrnDate datetime, Acno numeric(18,0), CustNo int, Amount money,
  ForDate datetime, Status smallint, SRMSRefNo varchar(30), Opr smallint, DailyAuto int, TDBatchNumber int, EntryNode int,
  Dailytrndate datetime, PRIMARY KEY (Auto)
)
GO
-- Denominations of a currency (dDenoParameters).
CREATE TABLE DenoParameters (
  Auto smallint NOT NULL, CurrencyCode varchar(10), Srno int, Denomination int, Status smallint, IsCoin smallint, PRIMARY KEY (Auto)
)
GO

-- Cash lost in a robbery and its posting references (bRobberyTrn).
CREATE TABLE RobberyTrn (
  Auto int NOT NULL,
  BranchCode int,
  TrnDate datetime,
  AcNo numeric(18,0),
  Amount money,
  Particulars varchar(255),
  RefCashierAuto int,
  RefDailyAuto int,
  Opr int,
  EntryNode int,
  Spr int,
  AuthoNode int,
  Authorised int,
  Status int,
  PRIMARY KEY (Auto)
)
GO
-- A teller's cash limits (bTellerCashLimit), one row a user.
CREATE TABLE TellerCashLimit (
  UserCode int NOT NULL,
  MinTellerLimit money,
  MaxTellerLimit money,
  ExtraApproveLimit money,
  Status smallint,
  PRIMARY KEY (UserCode)
)
GO
-- Notes and coins of a cash voucher by token (bTrnCashDetails), keyed by auto, date and branch.
CREATE TABLE Trncashdetails (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  CashierNumber smallint,
  CashierID smallint,
  TokenID varchar(20),
  C1000 int,
  C500 int,
  C100 int,
  C50 int,
  C20 int,
  C10 int,
  C5 int,
  C2 int,
  C1 int,
  Coins int,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
-- Teller entries reversed (bTrnTellerReversals), numbered by auto.
CREATE TABLE TrnTellerReversals (
  branchcode int,
  trndate datetime,
  cashierauto int,
  dailyauto int,
  amount money,
  particulars varchar(255),
  status smallint,
  authorised smallint,
  operator int,
  supervisor int,
  entrynode int,
  authonode int,
  auto int NOT NULL,
  PRIMARY KEY (auto)
)
GO
-- Foreign currency exchanged at the counter with the customer's identity (bTrnCashierExchange), numbered by Auto.
CREATE TABLE TrnCashierExchange (
  Auto int NOT NULL,
  CashierAuto int,
  TrnDate datetime,
  BranchCode int,
  CurrencyCode varchar(10),
  Amount money,
  Name varchar(100),
  IdentityNo varchar(50),
  Add1 varchar(100),
  Add2 varchar(100),
  PinCode varchar(20),
  City varchar(50),
  Country varchar(50),
  Particulars varchar(255),
  Opr int,
  PRIMARY KEY (Auto)
)
GO

-- Foreign-currency receipts and payments over the counter: the deal (bReceiptPayment /
-- dReceiptPayment) and its currency legs, each posted through the cashier (DailyAuto); the
-- currency desk's GL heads per currency (FControl).
CREATE TABLE FReceiptPayment (
  CurrencyDate datetime NOT NULL,
  RefNo varchar(20) NOT NULL,
  Type varchar(10) NOT NULL,
  BranchCode varchar(10),
  SubCode varchar(20),
  PartyCode varchar(20),
  CbsAccountNo varchar(20),
  AcNo numeric(18,0),
  PartyName varchar(100),
  PartyAddress1 varchar(100),
  PartyAddress2 varchar(100),
  PartyAddress3 varchar(100),
  PartyCurrency varchar(5),
  PassportNo varchar(50),
  IssuePlace varchar(100),
  PassIssueDate datetime,
  PassExpDate datetime,
  NationalId varchar(50),
  Email varchar(100),
  BeneficiaryCode int,
  CurrencyCode varchar(5),
  PayCurrencyCode varchar(5),
  CrLedgerCode varchar(20),
  DrLedgerCode varchar(20),
  ChargesCode varchar(20),
  Narration1 varchar(200),
  Narration2 varchar(200),
  ECFlag varchar(5),
  Amount money,
  Rate decimal(18,6),
  BuyingRate decimal(18,6),
  SellingRate decimal(18,6),
  RateChangeRefNo int,
  Commission money,
  NetEqual money,
  RsEqual money,
  EEFCAAmount money,
  MarketAmt money,
  RrType smallint,
  TrnNature int,
  TrnType int,
  TrnSubType int,
  Operator int,
  OprRunDate datetime,
  EntryNode int,
  Supervisor int,
  SupRunDate datetime,
  AuthoNode int,
  AuthoInd int,
  Status int,
  PRIMARY KEY (CurrencyDate, RefNo, Type)
)
GO
CREATE TABLE FReceiptPaymentdet (
  CurrencyDate datetime NOT NULL,
  RefNo varchar(20) NOT NULL,
  Type varchar(10) NOT NULL,
  BranchCode varchar(10),
  AcNo numeric(18,0),
  RPType smallint,
  CurrencyCode varchar(5),
  RecCurrency varchar(5),
  PayCurrency varchar(5),
  Amount money,
  Rate decimal(18,6),
  BuyingRate decimal(18,6),
  SellingRate decimal(18,6),
  ApprovRate decimal(18,6),
  ApproveBuyingRate decimal(18,6),
  ApproveSellingRate decimal(18,6),
  Commission money,
  NetEqual money,
  DailyAuto int NOT NULL,
  ScrollID int,
  TDBatchNumber int,
  Remarks varchar(200),
  AuthoInd int,
  Status int,
  PRIMARY KEY (CurrencyDate, RefNo, Type, DailyAuto)
)
GO
CREATE TABLE FControl (
  GP_Currency varchar(5) NOT NULL,
  CTC_GLFgnCurrencyPurchase numeric(18,0),
  CTC_GLCentralOfficeIBITAcNo numeric(18,0),
  GP_DayEndFlag varchar(1),
  GP_LastDate datetime,
  GP_CurrentDate datetime,
  PRIMARY KEY (GP_Currency)
)
GO
-- The party master of the currency desk, read for a party's address (dReceiptPayment).
CREATE TABLE FPartyMst (
  BranchCode varchar(20) NOT NULL,
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  PRIMARY KEY (BranchCode)
)
GO
-- Foreign currency denominations (dReceiptPayment.GetLastNo numbers SrNo max + 1; the code names no other column).
CREATE TABLE FCurrencyDenomination (
  SrNo int
)
GO
-- Mutilated notes a cashier receives or pays (bMutilatedCurrencyMaster; GetRecord selects by Auto or by the
-- receiving/paying cashier, date and branch; saved through UpdateDataTable; clsReport4.GetMutilatedCurrency).
IF OBJECT_ID('MutilatedCurrencyMaster') IS NULL
CREATE TABLE MutilatedCurrencyMaster (
  Auto int NOT NULL,
  BranchCode int,
  TrnDate datetime,
  CashierRecAuto int,
  CashierPayAuto int,
  CurrencyCode varchar(10),
  Amount money,
  NoOfDenos int,
  Name varchar(100),
  IdentityNo varchar(50),
  Add1 varchar(100),
  Add2 varchar(100),
  PinCode varchar(20),
  City varchar(50),
  Country varchar(50),
  Particulars varchar(200),
  Opr int,
  PRIMARY KEY (Auto)
)
GO
-- The notes of a mutilated currency entry (dMutilatedCurrencyDetails, MasterAuto = MutilatedCurrencyMaster.Auto).
IF OBJECT_ID('MutilatedCurrencyDetails') IS NULL
CREATE TABLE MutilatedCurrencyDetails (
  Auto int NOT NULL,
  MasterAuto int,
  Denomination money,
  SeriesNo varchar(50),
  Explanation varchar(200),
  PRIMARY KEY (Auto)
)
GO
