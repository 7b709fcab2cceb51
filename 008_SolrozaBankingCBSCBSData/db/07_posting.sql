-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Voucher posting and authorisation: daily vouchers, cashier entries, pointer (remittance)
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

-- Pass-book queue: one row per passed customer voucher (vstlProc_DailyTransInsert, Type < 27;
-- bDailyTransactions' pass); bTrnPassBook saves a row by its voucher (Auto, TrnDate, BranchCode).
CREATE TABLE TrnPassBook (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  Printed tinyint,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
-- Cheques paid by a passed debit voucher (vstlProc_DailyTransInsert). bChequePaid saves a row by the account
-- and cheque number dChequePaid.GetRecord selects it by (the series only where one is given; it may be empty).
CREATE TABLE ChequePaid (
  Acno numeric(18,0) NOT NULL,
  ChequeAlpha varchar(6),
  ChequeNo int NOT NULL,
  Amount money,
  PaidDate datetime,
  PRIMARY KEY (Acno, ChequeNo)
)
GO

-- Cheque books, as posting reads them: IsPassing lists the valid books of a debited account and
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

-- Back-dated transfers waiting for approval (dDailytransactions; AutoNo numbered by the server).
IF OBJECT_ID('BackDatedTrans') IS NULL
CREATE TABLE BackDatedTrans (
  AutoNo int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  TrnDate datetime,
  DebitAcNo numeric(18,0),
  CreditAcNo numeric(18,0),
  Amount money,
  DebitParti varchar(255),
  CreditParti varchar(255),
  ModuleType smallint,
  EntryDate datetime,
  EntryTime datetime,
  EntryOpr int,
  EntryNode int,
  Authorised smallint,
  Status smallint,
  IsApproved smallint,
  ApprovedOpr int,
  IsApprovedTime datetime,
  PRIMARY KEY (AutoNo)
)
GO

-- Borrowings (CFA) drawn and repaid, with their vouchers (bCFATransactions).
CREATE TABLE CFATransactions (
  TrnAuto int NOT NULL, TrnDate datetime, BranchCode int, Acno numeric(18,0), BorrowerAcNo numeric(18,0),
  RBIAcNo numeric(18,0), CurrentAcNo numeric(18,0), TrnAmount money, CrDr smallint, Particulars varchar(200),
  ChqNo int, ChqDate datetime, DrawalNo int, DemandNoteNo int, isborrowingTrn smallint, Status smallint,
  Authorised smallint, EntryNode smallint, Opr smallint, Spr smallint, AuthoNode smallint, DailyAuto int,
  TDBatchNumber int, RePayGenerete smallint, BalanceInstAmt money, TrnType smallint, Letterno int,
  LetterDate datetime, OldAcno numeric(18,0), PRIMARY KEY (TrnAuto)
)
GO
-- CFA repayments received (dLoanRepaymentsSchedule).
CREATE TABLE CFArepaytrn (
  Acno numeric(18,0), SerialNo int, Amount money, ReceiveDate datetime, TrnAuto int, Status smallint
)
GO
-- Log of DABACS transfers, marked posted by their unique id (dDailytransactions).
CREATE TABLE dabacsslog (
  UniqueID varchar(50), Status smallint, BranchCode int, TrnDate datetime, BatchId int, drauto int, crauto int
)
GO

-- Voucher reject codes (dExceptionalProcedure names each by Description).
CREATE TABLE RejectCode (
  Code smallint NOT NULL,
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Particulars of a voucher changed after entry (bParticularChangeLog).
CREATE TABLE ParticularChangeLog (
  Auto int NOT NULL,
  TrnAuto int,
  TrnDate datetime,
  BranchCode int,
  AcNo numeric(18,0),
  Particulars varchar(255),
  NewParticulars varchar(255),
  EntryDateTime datetime,
  EntryNode int,
  EntryOperator int,
  PRIMARY KEY (Auto)
)
GO
-- Reasons a voucher went to a higher passing level (TrnPassingInd.ReasonCode).
CREATE TABLE PassingReason (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- The day's passed vouchers as the passing summary lists them (dDailytransactions.PassingSummary picks a
-- branch's rows that a user entered or passed); no code creates it.
CREATE VIEW PassingSummary AS
  SELECT d.Auto, d.Acno, a.Name, d.CrDr, t.Name AS TrnType, d.Amount, o.AlphaCode AS OPRALPHA,
  s.AlphaCode AS SPRALPHA, d.BranchCode, d.Operator, d.Supervisor
  FROM DailyTransactions d INNER JOIN Accounts a ON a.Acno = d.Acno
  LEFT OUTER JOIN TransactionType t ON t.Code = d.Type
  LEFT OUTER JOIN Users o ON o.Code = d.Operator
  LEFT OUTER JOIN Users s ON s.Code = d.Supervisor
  WHERE d.Authorised = 1 AND ISNULL(d.Status, 0) = 0
GO
-- What each supervisor passed, by node and in all (dDailytransactions.PassingSummaryNet): cash, clearing
-- and transfer credits (CrDr 1-3) and debits (4-6).
CREATE VIEW PassingSummary_Net AS
  SELECT BranchCode, Supervisor, EntryNode,
  SUM(CASE WHEN CrDr = 1 THEN Amount ELSE 0 END) AS CrCash,
  SUM(CASE WHEN CrDr = 2 THEN Amount ELSE 0 END) AS CrClg,
  SUM(CASE WHEN CrDr = 3 THEN Amount ELSE 0 END) AS CrTrans,
  SUM(CASE WHEN CrDr < 4 THEN Amount ELSE 0 END) AS TotalCredit,
  SUM(CASE WHEN CrDr = 4 THEN Amount ELSE 0 END) AS DrCash,
  SUM(CASE WHEN CrDr = 5 THEN Amount ELSE 0 END) AS DrClg,
  SUM(CASE WHEN CrDr = 6 THEN Amount ELSE 0 END) AS DrTrans,
  SUM(CASE WHEN CrDr > 3 THEN Amount ELSE 0 END) AS TotalDebit,
  SUM(Amount) AS Total
  FROM DailyTransactions
  WHERE Authorised = 1 AND ISNULL(Status, 0) = 0 AND CrDr BETWEEN 1 AND 6
  GROUP BY BranchCode, Supervisor, EntryNode
GO
CREATE VIEW PassingSummaryUser_Net AS
  SELECT BranchCode, Supervisor,
  SUM(CASE WHEN CrDr = 1 THEN Amount ELSE 0 END) AS CrCash,
  SUM(CASE WHEN CrDr = 2 THEN Amount ELSE 0 END) AS CrClg,
  SUM(CASE WHEN CrDr = 3 THEN Amount ELSE 0 END) AS CrTrans,
  SUM(CASE WHEN CrDr < 4 THEN Amount ELSE 0 END) AS TotalCredit,
  SUM(CASE WHEN CrDr = 4 THEN Amount ELSE 0 END) AS DrCash,
  SUM(CASE WHEN CrDr = 5 THEN Amount ELSE 0 END) AS DrClg,
  SUM(CASE WHEN CrDr = 6 THEN Amount ELSE 0 END) AS DrTrans,
  SUM(CASE WHEN CrDr > 3 THEN Amount ELSE 0 END) AS TotalDebit,
  SUM(Amount) AS Total
  FROM DailyTransactions
  WHERE Authorised = 1 AND ISNULL(Status, 0) = 0 AND CrDr BETWEEN 1 AND 6
  GROUP BY BranchCode, Supervisor
GO
-- Entries taken off line at a branch (dOffLineTransactions numbers Auto per branch and date; the
-- pending totals count status and update status 0); loaded before 25_closure.sql's guarded copy.
IF OBJECT_ID('OffLineTransactions') IS NULL
CREATE TABLE OffLineTransactions (
  Auto int NOT NULL,
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Acno numeric(18,0),
  CrDr smallint,
  Amount money,
  Status smallint,
  UpdateStatus smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO
-- Transfer batches read from an ASCII file (bTrnNormalAscii), keyed by branch, batch and serial.
CREATE TABLE TrnNormalAscii (
  BranchCode int NOT NULL,
  BatchId int NOT NULL,
  PrimaryAcno numeric(18,0),
  BatchSrNo int NOT NULL,
  Acno numeric(18,0),
  TrnDate datetime,
  CrDr int,
  Amount money,
  ChequeNumber int,
  Particulars varchar(255),
  EntryNode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthorisationNode int,
  Status smallint,
  InValid int,
  ReturnReason int,
  CurrencyCode varchar(10),
  CurrencyRate decimal(9,4),
  CurrencyAmount money,
  PRIMARY KEY (BranchCode, BatchId, BatchSrNo)
)
GO
-- Vouchers approved by an officer beyond a user's passing limit (dPassingLevel), one row a voucher.
CREATE TABLE TrnApproval (
  DailyAuto int,
  BranchCode int,
  TrnDate datetime,
  ScrollId int,
  TDBatchNumber int,
  TrnAmount money,
  CurrencyCode varchar(10),
  ApprovedOpr int,
  ApprovedNode int,
  Status smallint,
  ApprovedDateTime datetime
)
GO
-- Documents scanned against a voucher (bTrnDocuments in bTrnImages.vb; dTrnDocuments numbers Auto), passed or rejected with it.
CREATE TABLE TrnDocuments (
  Auto int NOT NULL,
  BranchCode int,
  DailyAuto int,
  TransactionDate datetime,
  FileName varchar(255),
  Description varchar(255),
  EntryOpr int,
  EntryDate datetime,
  EntryTime datetime,
  EntryNode int,
  Document image,
  Status smallint,
  Authorised smallint,
  AuthoOpr int,
  AuthoDate datetime,
  AuthoTime datetime,
  AuthoNode int,
  PRIMARY KEY (Auto)
)
GO
-- Photographs and identity documents of the person at a cash voucher (bTrnImages), numbered by RecNo
-- (dTrnImages.InsertUpdateRecord).
CREATE TABLE TrnImages (
  Auto int,
  TrnDate datetime,
  BranchCode int,
  Acno numeric(18,0),
  personname varchar(100),
  filename varchar(255),
  trntime datetime,
  BirthYear smallint,
  NICNumber varchar(50),
  PassportNo varchar(50),
  RefAutoNo int,
  NicFileName varchar(255),
  PassportFileName varchar(255),
  RecNo int NOT NULL,
  PRIMARY KEY (RecNo)
)
GO
-- Reward points worked out on an account's balance (bTrnPointDetails), numbered by Auto.
CREATE TABLE TrnPointDetails (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  DepositNumber smallint,
  CalcDate datetime,
  CrLineNo int,
  NoOfUnits int,
  Balance money,
  Pointfactor int,
  Status smallint,
  AcType smallint,
  PRIMARY KEY (Auto)
)
GO
-- The purpose code and bank reference of a voucher (dTrnSpl.InsertUpdateTrnPurposeDetails).
CREATE TABLE TrnPurposeDetails (
  DailyAuto int,
  TrnDate datetime,
  TrnBranch int,
  PurposeCode smallint,
  BankRefNo numeric(18,0),
  TDBatchNo int,
  ScrollID int
)
GO
-- GL/PL vouchers approved by an officer beyond a user's passing limit (dPassingLevel), one row a voucher.
CREATE TABLE TrnApprovalForGLPL (
  DailyAuto int,
  BranchCode int,
  TrnDate datetime,
  ScrollId int,
  TDBatchNumber int,
  TrnAmount money,
  CurrencyCode varchar(10),
  ApprovedOpr int,
  ApprovedNode int,
  Status smallint
)
GO
-- Memo remarks entered against a voucher (bTrnMemoDetails), numbered by Auto.
CREATE TABLE TrnMemoDetails (
  Auto int NOT NULL,
  DailyAuto int,
  BranchCode int,
  TrnDate datetime,
  Remarks varchar(255),
  Operator int,
  PRIMARY KEY (Auto)
)
GO
-- The day's vouchers counted per branch, operator and node (bDailyTransactions.WorkingSummary for the
-- working date): branchCode, operator, entrynode and the nine counts in the order dDailytransactions
-- builds them over a month table, here over the day's vouchers.
CREATE VIEW workingsummaryuser AS
  SELECT d.branchCode, d.operator, d.entrynode,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 1 AND dcc.branchcode = d.branchcode) AS crcash,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 2 AND dcc.branchcode = d.branchcode) AS crclg,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 3 AND dcc.branchcode = d.branchcode) AS crtrans,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr IN (1, 2, 3) AND dcc.branchcode = d.branchcode) AS TotalCredit,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 4 AND dcc.branchcode = d.branchcode) AS drcash,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 5 AND dcc.branchcode = d.branchcode) AS drclg,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr = 6 AND dcc.branchcode = d.branchcode) AS drtrans,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.crdr IN (4, 5, 6) AND dcc.branchcode = d.branchcode) AS TotalDebit,
  (SELECT count(dcc.auto) FROM DailyTransactions dcc WHERE dcc.operator = d.operator AND dcc.entrynode = d.entrynode AND dcc.branchcode = d.branchcode) AS Total
  FROM DailyTransactions d
  WHERE d.entrynode IS NOT NULL AND d.operator IS NOT NULL
  GROUP BY d.branchcode, d.operator, d.entrynode
GO

-- Accounts whose balances are applied as a group (bGroupBalanceAccounts / dGroupBalanceAccounts).
CREATE TABLE GroupBalanceAccounts (
  Acno numeric(18,0) NOT NULL,
  BranchCode int,
  ApplyBy varchar(20),
  PRIMARY KEY (Acno)
)
GO
-- Pending vouchers awaiting dual approval with the branch limit they are compared with
-- (dAuthorisation.getListForTrnApproved lists those whose CurrencyAmount reaches CompareAmount; the
-- columns in the order its back-dated union appends by position). Rows, limit and filters as
-- dPassingLevel.IsTrnApproved selects one voucher; a voucher is pending while its approval status is 0.
CREATE VIEW vTrnApproval AS
  SELECT d.Auto, d.TrnDate, d.Acno, d.CurrencyCode, d.Amount, d.BranchCode, d.TransactionCode,
  d.CurrencyAmount, d.CrDr, d.Operator, d.EntryNode, d.CurrencyRate, d.VoucherType, d.VoucherTakenFrom,
  d.ScrollID, d.SystemGenerated,
  CASE d.BranchCode - d.TransactionCode
    WHEN 0 THEN CASE d.CrDr WHEN 1 THEN t.CreditCash WHEN 2 THEN t.CreditClearing WHEN 3 THEN t.CreditTransfer
      WHEN 4 THEN t.DebitCash WHEN 5 THEN t.DebitClearing WHEN 6 THEN t.DebitTransfer END
    ELSE CASE d.CrDr WHEN 1 THEN t.IBCreditCash WHEN 2 THEN t.IBCreditClearing WHEN 3 THEN t.IBCreditTransfer
      WHEN 4 THEN t.IBDebitCash WHEN 5 THEN t.IBDebitClearing WHEN 6 THEN t.IBDebitTransfer END
  END AS CompareAmount,
  d.CashierAuto
  FROM DailyTransactions d
  INNER JOIN BranchTrnLimit t ON d.CurrencyCode = t.CurrencyCode AND d.BranchCode = t.BranchCode
  LEFT OUTER JOIN TrnApproval a ON d.BranchCode = a.BranchCode AND d.TrnDate = a.TrnDate AND d.Auto = a.DailyAuto
  LEFT OUTER JOIN CashierTransactions c ON c.Auto = d.CashierAuto AND c.TrnDate = d.TrnDate AND c.BranchCode = d.BranchCode
  WHERE d.Status = 0 AND d.Authorised = 0 AND d.Type < 26 AND d.VoucherType <> 1041
  AND ISNULL(c.OptionId, 0) NOT IN (5, 8, 13, 14, 15) AND ISNULL(a.Status, 0) = 0
GO
