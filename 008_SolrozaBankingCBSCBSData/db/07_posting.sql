-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Voucher posting and authorisation (J07): daily vouchers, cashier entries, pointer (remittance)
-- entries, the pass-book queue, paid cheques and cheque books as posting reads them, passing levels,
-- and the MonthlyTransactions / MonthlyTrnView views the month-end code alters.
-- The posting procedures the code creates (vstlProc_DailyTransInsert, lanvovexProc_DailyTransInsertNew,
-- lanvovexProc_CashierTransInsert, LANVOVEX_GetNextDailyAuto) insert and update these columns.
-- Balances and AccountMaster are in 06_accounts.sql. Batches are split on lines holding just GO.

-- Vouchers of the working day. Types as dDayBegin.CreateMonthTrnTable gives the month tables
-- (TrnJan2027 ...), which take the same rows; key (Auto, TrnDate, BranchCode). Auto comes from
-- LANVOVEX_GetNextDailyAuto: BranchCode * 100000 + 1 for the first voucher of a day, then max + 1.
CREATE TABLE DailyTransactions (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0) NOT NULL,
  DepositNumber smallint,
  Status tinyint,
  Type smallint,
  CrDr tinyint,
  Amount money,
  WorkingBalance money,
  Particulars varchar(2000),
  AcType smallint,
  LedgerNumber smallint,
  ChequeNumber int,
  ChequeAlpha varchar(6),
  ChequeDate datetime,
  PassingIndicator tinyint,
  LoanAdjIndicator smallint,
  FriTransIndicator tinyint,
  VoucherNumber int,
  VoucherTakenFrom smallint,
  VoucherType smallint,
  ScrollID int,
  TokenID varchar(40),
  TDBatchNumber int,
  CashierAuto int,
  CashierOption tinyint,
  AdviceFlag tinyint,
  DenominationFlag tinyint,
  SystemGenerated tinyint,
  CorrectionInd smallint,
  CorrectionTime datetime,
  CorrectionOperator int,
  CorrectionAuthoriser int,
  CorrectionNode smallint,
  ValueDate datetime,
  PrintedInPassBook tinyint,
  EntryTime datetime,
  EntryNode smallint,
  AuthorisationTime datetime,
  AuthorisationNode smallint,
  Operator int,
  Supervisor int,
  Authorised tinyint,
  ChannelID smallint,
  ChannelSubID smallint,
  PrintAdvice tinyint,
  PrintVoucher tinyint,
  PrintReceipt tinyint,
  PrintImmediate tinyint,
  TransactionCode int,
  RejectCode smallint,
  ActualCharge money,
  OffLineInd tinyint,
  FundsTrf tinyint,
  DeleteFlag tinyint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(15,6),
  CurrencyAmount money,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO

-- The month history as one view (dDayBegin.CreateMonthTrnTable ALTERs it over the month tables, so it
-- must exist); it starts empty, with the columns the month-end code gives it.
CREATE VIEW MonthlyTransactions AS
  SELECT t.Auto, t.TrnDate, t.BranchCode, t.Acno, t.DepositNumber, t.Status, t.Type, t.CrDr,
  t.Amount, t.WorkingBalance, t.Particulars, t.AcType, t.LedgerNumber, t.ChequeNumber,
  t.ChequeAlpha, t.ChequeDate, t.PassingIndicator, t.LoanAdjIndicator, t.FriTransIndicator,
  t.VoucherNumber, t.VoucherTakenFrom, t.VoucherType, t.ScrollID, t.TokenID, t.TDBatchNumber,
  t.CashierAuto, t.CashierOption, t.AdviceFlag, t.DenominationFlag, t.SystemGenerated,
  t.CorrectionInd, t.CorrectionTime, t.CorrectionOperator, t.CorrectionAuthoriser, t.CorrectionNode,
  t.ValueDate, t.PrintedInPassBook, t.EntryTime, t.EntryNode, t.AuthorisationTime,
  t.AuthorisationNode, t.Operator, t.Supervisor, t.Authorised, t.ChannelSubID, t.ChannelID,
  t.PrintAdvice, t.PrintVoucher, t.PrintReceipt, t.PrintImmediate, t.CurrencyCode, t.CurrencyRate,
  t.CurrencyAmount, t.TransactionCode, t.RejectCode, t.ActualCharge, t.OffLineInd, t.FundsTrf,
  t.DeleteFlag, b.OpeningBalance, b.ClosingBalance
  FROM DailyTransactions t INNER JOIN Balances b ON t.Acno = b.Acno AND t.TrnDate = b.TrnDate
  WHERE 1 = 0
GO

-- The month tables without balances (dropped and created again by CreateMonthTrnTable); starts empty.
CREATE VIEW MonthlyTrnView AS
  SELECT Auto, TrnDate, BranchCode, Acno, DepositNumber, Status, Type, CrDr, Amount, WorkingBalance,
  Particulars, AcType, LedgerNumber, ChequeNumber, ChequeAlpha, ChequeDate, PassingIndicator,
  LoanAdjIndicator, FriTransIndicator, VoucherNumber, VoucherTakenFrom, VoucherType, ScrollID,
  TokenID, TDBatchNumber, CashierAuto, CashierOption, AdviceFlag, DenominationFlag, SystemGenerated,
  CorrectionInd, CorrectionTime, CorrectionOperator, CorrectionAuthoriser, CorrectionNode,
  ValueDate, PrintedInPassBook, EntryTime, EntryNode, AuthorisationTime, AuthorisationNode,
  Operator, Supervisor, Authorised, ChannelSubID, ChannelID, PrintAdvice, PrintVoucher,
  PrintReceipt, PrintImmediate, CurrencyCode, CurrencyRate, CurrencyAmount, TransactionCode,
  RejectCode, ActualCharge, OffLineInd, FundsTrf, DeleteFlag
  FROM DailyTransactions WHERE 1 = 0
GO

-- Cash counter entries (lanvovexProc_CashierTransInsert: Auto = max(auto) + 1 per branch and date).
CREATE TABLE CashierTransactions (
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  CashierNumber int,
  Amount money,
  CashierID int,
  TokenID varchar(40),
  ScrollID int,
  C10000 int,
  C5000 int,
  C2000 int,
  C1000 int,
  C500 int,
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
  C250 int,
  Coin1 int,
  Coin2 int,
  Coin5 int,
  Coin10 int,
  OptionId smallint,
  DailyAuto int,
  Status tinyint,
  Authorised tinyint,
  EntryNode smallint,
  ToCashierNo int,
  RecdByCashier smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(15,6),
  CurrencyAmount money,
  C99 int,
  IsReversed tinyint,
  CashHandlingChgPattern varchar(20),
  CashHandlingChgSubPattern varchar(20),
  CashHandlingChgAmount money,
  Auto int NOT NULL,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- Pointer (inter-branch remittance) entries, written with the voucher when it is passed
-- (vstlProc_DailyTransInsert, VoucherType 1039; Auto and TrnDate are the voucher's).
CREATE TABLE PointerTransactions (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  RemBrCode int,
  Acno numeric(18,0),
  CrDr smallint,
  Amount money,
  Particulars varchar(500),
  ScrollID int,
  TDBatchNumber int,
  VoucherType smallint,
  VoucherTakenFrom smallint,
  CreditAmount money,
  BeneficiaryName varchar(100),
  ReferenceNumber numeric(18,0),
  Operator int,
  Supervisor int,
  RefDailyAutoNo int,
  SendToGateway smallint,
  Status smallint,
  CurrencyAmount money,
  CurrencyCode varchar(10),
  CurrencyRate decimal(15,6),
  RefDailyDate datetime,
  CancelRefAuto int,
  CancelRefDate datetime,
  RemitterName varchar(100),
  Commission money,
  OldPtrAuto int,
  OldPtrTrnDate datetime,
  OldPtrRemBrCode int,
  RemAdd1 varchar(35),
  RemAdd2 varchar(35),
  RemAdd3 varchar(35),
  RemCellPhoneNo varchar(15),
  RemOccupation varchar(35),
  RemIdentityNo varchar(25),
  BenfAdd1 varchar(35),
  BenfAdd2 varchar(35),
  BenfAdd3 varchar(35),
  BenfCellPhoneNo varchar(15),
  BenfOccupation varchar(35),
  BenfIdentityNo varchar(25),
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO

-- Pass-book queue: one row per passed customer voucher (vstlProc_DailyTransInsert, Type < 27).
CREATE TABLE TrnPassBook (
  Auto int,
  TrnDate datetime,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  Printed tinyint
)
GO
-- Cheques paid by a passed debit voucher (vstlProc_DailyTransInsert).
CREATE TABLE ChequePaid (
  Acno numeric(18,0),
  ChequeAlpha varchar(6),
  ChequeNo int,
  Amount money,
  PaidDate datetime
)
GO

-- Cheque books (J10), as posting reads them: IsPassing lists the valid books of a debited account and
-- vstlProc_DailyTransInsert marks the paid leaf in PaidInd (one character per leaf).
CREATE TABLE ChequeBook (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  ChequeAlpha varchar(6),
  ChequeNumber int NOT NULL,
  Pages smallint,
  UsedPages smallint,
  IssuedDate datetime,
  IssuedOperator int,
  IssuedSupervisor int,
  Indicator smallint,
  RefDate datetime,
  RefOperator int,
  RefSupervisor int,
  PaidInd varchar(200),
  Authorised smallint,
  PrintStatus smallint,
  PrintOpr int,
  PrintNode smallint,
  PrintDate datetime,
  Particulars varchar(255),
  ChequeType int,
  ChequeValidity int,
  PRIMARY KEY (Acno, ChequeNumber)
)
GO

-- Reasons noted when a voucher is passed over a warning (bTrnPassingInd.GeneratePassIndEntries, one row per
-- reason; dTrnPassingInd: where Auto, TrnDate and BranchCode).
CREATE TABLE TrnPassingInd (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  ReasonCode smallint NOT NULL,
  Remarks varchar(255),
  PRIMARY KEY (Auto, TrnDate, BranchCode, ReasonCode)
)
GO


-- User passing levels per level code, branch grade and currency (dPassingLevel, bDailyTransactions.IsPassing:
-- the limit of the column for the voucher's CrDr, 1 cash/2 clearing/3 transfer credit, 4-6 the debits).
CREATE TABLE PassingLevel_Net (
  Code smallint NOT NULL,
  BranchGrade smallint NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  CreditCash money,
  CreditClearing money,
  CreditTransfer money,
  DebitCash money,
  DebitClearing money,
  DebitTransfer money,
  AgainstClearing money,
  OverDrawn money,
  IBCreditCash money,
  IBCreditClearing money,
  IBCreditTransfer money,
  IBDebitCash money,
  IBDebitClearing money,
  IBDebitTransfer money,
  IBAgainstClearing money,
  IBOverDrawn money,
  IBEntryAllowed tinyint,
  TODSanctionLimit money,
  SignViewReq tinyint,
  CreditCashThreshold money,
  DebitCashThreshold money,
  ApprovalLimit money,
  PRIMARY KEY (Code, BranchGrade, CurrencyCode)
)
GO
-- Passing level names per language (dPassingLevel.GetList / GetAllLevels).
CREATE TABLE LevelDesc (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO

-- Branches barred from posting to a GL/PL head (dGLPL.IsAccessAllowByBranch counts the row of the
-- voucher's account and branch; the access screen deletes and re-inserts a head's rows).
CREATE TABLE StopAccountAccessForBranch (
  AcNo numeric(18,0) NOT NULL,
  BranchCode int NOT NULL,
  PRIMARY KEY (AcNo, BranchCode)
)
GO

-- Remarks on an account (bRemarks; dRemarks.GetList reads the live ones, status 0 or NULL, of an
-- account and deposit, which a voucher's account check shows as warnings).
CREATE TABLE Remarks (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  Remarks varchar(255),
  Type smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO

-- Remittance details of a voucher (bTrnRemitDetails: draft, pay order and pointer vouchers; the
-- posting procedure writes Auto..Commission for a passed pointer voucher). GetTrnLstForTransferByScroll
-- reads it for every voucher of a scroll; key (Auto, TrnDate, BranchCode) as the voucher's.
CREATE TABLE TrnRemitDetails (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  SubTrCode varchar(5),
  RemBankCode smallint,
  RemBranchCode int,
  ScheduleType varchar(10),
  ScheduleNumber numeric(18,0),
  Favouring varchar(100),
  BCRemarks varchar(255),
  AdviceNumber numeric(18,0),
  AdviceDate datetime,
  ProtectionNumber int,
  COTNumber int,
  Commission money,
  Exchange money,
  InstrumentFrom numeric(18,0),
  CrossMarking smallint,
  RemmiterName varchar(100),
  AuthoriseSign1 int,
  AuthoriseSign2 int,
  DraftDetailCode numeric(18,0),
  PrintStatus smallint,
  PrintedBy int,
  PrintedFromNode smallint,
  InstrumentNumber int,
  InstrumentAlpha varchar(6),
  InstrumentStatus smallint,
  DupInstrumentNumber int,
  DupInstrumentAlpha varchar(6),
  DupInstrumentStatus smallint,
  IsForConstituentBank tinyint,
  RemConstituentBankCode int,
  RemConstituentBranchCode int,
  CommPattern varchar(20),
  ExchPattern varchar(20),
  DDPANNo varchar(20),
  CommSubPattern varchar(20),
  ExchSubPattern varchar(20),
  RePrintReason smallint,
  InstrDetPending smallint,
  IsMas tinyint,
  Cyphercode int,
  ModuleType int,
  MTAcno numeric(18,0),
  PaymentDate datetime,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO

-- Off-line withdrawal limits of an account (bOfflineLimits / dOffLineLimits, where Acno), read when a
-- debit is passed on an account whose branch counts as off line (BranchMaster.HODesignatedStatus 0).
CREATE TABLE OffLineLimits (
  Acno numeric(18,0) NOT NULL PRIMARY KEY,
  BranchLimit money,
  BankLimit money,
  SanctionDate datetime,
  SanctionMode smallint,
  Operator int,
  Supervisor int,
  Authorised smallint
)
GO

-- Accounts whose balances are applied as a group (bGroupBalanceAccounts / dGroupBalanceAccounts).
CREATE TABLE GroupBalanceAccounts (
  Acno numeric(18,0) NOT NULL,
  BranchCode int,
  ApplyBy varchar(20),
  PRIMARY KEY (Acno)
)
GO
