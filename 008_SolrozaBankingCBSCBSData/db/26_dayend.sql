-- Day begin, branch day end and system lock: what the day-end checks and the day begin read
-- and write. Plain SQL Server DDL; columns and types as the data classes (dBranchDayEnd*.vb,
-- dDayBegin.vb and the d-classes they call) name them. Batches are split on lines holding just GO.

-- The vouchers waiting for authorisation, one row a voucher, as the authorisation lists
-- (dAuthorisation.GetList) and the day-end counts (dBranchDayEnd) read them; no code creates it.
CREATE VIEW AuthoTrnList AS
  SELECT d.Auto AS RecNo, d.Acno, a.Name, t.Name AS TrnType, d.ChequeNumber, d.Amount, d.CrDr,
  u.AlphaCode AS Opr, d.EntryNode, d.EntryTime, d.Type, d.VoucherType, d.VoucherTakenFrom,
  a.CurrencyCode AS AcCurrency, d.Operator, d.CurrencyCode, d.CurrencyRate, d.CurrencyAmount,
  d.TDBatchNumber, d.ScrollID, d.BranchCode, d.DepositNumber, d.TransactionCode, d.Particulars
  FROM DailyTransactions d INNER JOIN Accounts a ON a.Acno = d.Acno
  LEFT OUTER JOIN TransactionType t ON t.Code = d.Type
  LEFT OUTER JOIN Users u ON u.Code = d.Operator
  WHERE d.Authorised = 0 AND ISNULL(d.Status, 0) = 0
GO

-- What the day-end list of unauthorised entries (dBranchDayEnd.GetUnAuthorisedListForDayEnd) counts
-- in other areas' tables: each made here, with the columns the counts name, only where no area file
-- loaded before this one made it (TrnSpl is 34_budget.sql's).
IF OBJECT_ID('TrnLocker') IS NULL
CREATE TABLE TrnLocker (
  Auto int,
  TrnDate datetime,
  BranchCode int,
  PenalAmount money
)
GO
IF OBJECT_ID('TrfBatchInComplete') IS NULL
CREATE TABLE TrfBatchInComplete (
  TrfBatchId int NOT NULL,
  PRIMARY KEY (TrfBatchId)
)
GO
IF OBJECT_ID('StandingInstruction') IS NULL
CREATE TABLE StandingInstruction (
  Code int,
  BranchCode int,
  DebitAcNo numeric(18,0),
  CreditAcNo numeric(18,0),
  Authorised tinyint,
  Indicator smallint
)
GO
IF OBJECT_ID('CustomerInwardChqTrn') IS NULL
CREATE TABLE CustomerInwardChqTrn (
  BranchCode int,
  Authorised tinyint,
  Status tinyint,
  EntryFrom varchar(10)
)
GO
IF OBJECT_ID('OCC') IS NULL
CREATE TABLE OCC (
  BranchCode int,
  AcNo numeric(18,0),
  Type smallint,
  OCCNo int,
  Year smallint,
  Status tinyint,
  EntryAuthorised tinyint,
  IsPurchased tinyint,
  PurchaseAuthorised tinyint,
  Realised tinyint
)
GO
IF OBJECT_ID('OBC') IS NULL
CREATE TABLE OBC (
  BranchCode int,
  AcNo numeric(18,0),
  Type smallint,
  OBCNo int,
  Year smallint,
  Status tinyint,
  EntryAuthorised tinyint,
  IsPurchased tinyint,
  PurchaseAuthorised tinyint,
  IsDiscounted tinyint,
  DiscountAuthorised tinyint
)
GO
IF OBJECT_ID('IBC') IS NULL
CREATE TABLE IBC (
  BranchCode int,
  Status tinyint,
  IsBookingAuthorised tinyint,
  BookingAuthorised tinyint,
  IsChqReceived tinyint,
  IsChqReceivedAuthorised tinyint,
  IsChqCanceled tinyint
)
GO
IF OBJECT_ID('OCCOBCReceive') IS NULL
-- Columns in the order bOCCOBCReceive.FillRs writes them: bOCCOBCRecDtlCol.FillCollection reads the
-- bill rows of a batch by position (0 BatchNo, 3-16 BaseType..ReturnCode, 37 ReturnCharges).
CREATE TABLE OCCOBCReceive (
  BatchNo int NOT NULL, ReceiveBy smallint, ReceiveDate datetime, BaseType smallint, BranchCode int NOT NULL,
  BillType smallint NOT NULL, OccObcNo int NOT NULL, ReceiveYear smallint NOT NULL, OCCAmount money, Commission money,
  Postage money, Exchange money, Rebate money, ODInterest money, CreditAmount money, Returned tinyint,
  ReturnCode int, ReceiveAmount money, Operator int, Supervisor int, ReceiveAuthorised tinyint, Realised tinyint,
  Status tinyint, AdviceDate datetime, ScheduleNumber int, ScheduleType varchar(20), SubTrnCode varchar(20),
  GLAccount float, SendingBranchCode int, SendingBranchName varchar(100), BankCode int, Particulars varchar(200),
  ChequeNumber int, ChequeDate datetime, ClearingType varchar(20), chequereference varchar(50), RealiseDate datetime,
  ReturnCharges money, ClgBankCode int, ClgBranchCode int, ReturnPostage money, isrealised tinyint, iscanceled tinyint,
  PRIMARY KEY (BranchCode, BatchNo, BillType, OccObcNo, ReceiveYear)
)
GO
IF OBJECT_ID('RemitTransaction') IS NULL
CREATE TABLE RemitTransaction (
  BranchCode int,
  DDBC varchar(2),
  TrnType smallint,
  Indicator smallint,
  IsCancelAuthorised tinyint
)
GO
IF OBJECT_ID('BankCreditLine') IS NULL
CREATE TABLE BankCreditLine (
  Auto int NOT NULL,
  CurrencyCode varchar(10),
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('CustomerCreditLine') IS NULL
CREATE TABLE CustomerCreditLine (
  CrLineNo int NOT NULL,
  CustNo int,
  BankCrLineNo int,
  BranchCode int,
  Amount money,
  NonFundAmount money,
  UsedAmount money,
  UsedNonFundAmt money,
  StartDate datetime,
  EndDate datetime,
  GuaranteeMode tinyint,
  Operator int,
  Status tinyint,
  Authorised tinyint,
  PRIMARY KEY (CrLineNo)
)
GO
IF OBJECT_ID('TrnFixedDeposit') IS NULL
CREATE TABLE TrnFixedDeposit (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  AcNo numeric(18,0),
  DepositNumber smallint,
  OptionType smallint,
  NewPeriodDays int,
  NewPeriodMonths int,
  RenewalAmount money,
  TrnAmount money,
  ExtMaturityAmount money,
  ExtMaturityDate datetime,
  RatePattern int,
  InterestRate decimal(9,4),
  Scheme smallint,
  MaturityAcNo numeric(18,0),
  TDSAcNo numeric(18,0),
  CrIntAcNo numeric(18,0),
  Operator int,
  ExtensionOperator int,
  ExtensionAuthorised tinyint,
  Authorised tinyint,
  PRIMARY KEY (Auto)
)
GO

-- Account closing: one row a closing, numbered by dAcClosing.InsertUpdateRecord (GetNextAutoNo)
-- and saved through UpdateDataTable; bAcClosing.FillRs/FillProperties name the columns.
CREATE TABLE AcClosing (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  ClosingBranch int,
  ClosingDate datetime,
  ClosingAmount money,
  ClosingCrDr tinyint,
  ClosingChequeNo int,
  ClosingChequeDate datetime,
  ClosingChequeAlpha varchar(6),
  ClosingTrsfAcNo numeric(18,0),
  ClosingOperator int,
  ClosingSupervisor int,
  IsClosingAuthorised tinyint,
  OptionType smallint,
  OldStatus smallint,
  Status smallint,
  DailyTrnNo int,
  TokenNo varchar(40),
  ClosingPeriodChg money,
  ClosingCharges money,
  IsBCPO tinyint,
  CloseChgPatt varchar(20),
  CloseChgSubPatt varchar(20),
  BCAuto int,
  BCAcno numeric(18,0),
  BCSubTrCode varchar(20),
  BCFavouring varchar(100),
  BCRemarks varchar(255),
  BCProtectionNumber int,
  BCCrossMarking smallint,
  BCRemmiterName varchar(100),
  BCAuthoriseSign1 int,
  BCAuthoriseSign2 int,
  BCRePrintReason smallint,
  ServiceTaxVoucherInfo varchar(2000),
  MinBalChg money,
  AvgBalChg money,
  CashierAuto int,
  PendingCharges money,
  TrnType smallint,
  Particulars varchar(2000),
  closereason int,
  GroupId int,
  PRIMARY KEY (Auto)
)
GO

-- One row a branch day end (dBranchMaster.GenDataForBranchDayend; branch 9999 the bank's own), as the
-- day-end marking report reads it.
CREATE TABLE BranchDayEnd (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  TrnDate datetime,
  EntryTime datetime,
  Opr int,
  PRIMARY KEY (Auto)
)
GO

-- Accounts marked inoperative or dormant at day begin and back to operative
-- (dDayBegin.UpdateAcnoStatusToInOprFrmOpr / UpdateAcnoStatusToOprFrmInOpr).
CREATE TABLE InOperativeAcHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  BranchCode int,
  InOperativeSince datetime,
  InOperativeMarkedOn datetime,
  InOperativeMarkedBy int,
  InOperativeUpto datetime,
  OperativeMarkdOn datetime,
  OperativeMarkedBy int,
  IsDormant tinyint,
  FromDayBegin tinyint,
  PRIMARY KEY (Auto)
)
GO
-- The day-end steps; dDayBegin.InitialiseRunningNumbers clears their Indicator each day.
CREATE TABLE DayEndProcessMst (
  Code int NOT NULL,
  Name varchar(100),
  Indicator tinyint,
  PRIMARY KEY (Code)
)
GO
-- Yesterday's vouchers, copied from DailyTransactions column for column at day begin.
SELECT * INTO PreviousDayTransactions FROM DailyTransactions WHERE 1 = 0
GO
-- Tables the day begin empties (RunningNumbers.TableName lists more, InitialiseRunningNumbersFromTables).
ALTER TABLE RunningNumbers ADD TableName varchar(50)
GO
-- The current balance due, in the day begin's balance snapshot.
ALTER TABLE AccountMaster ADD CurrentBD money
GO
-- What the day begin clears in other areas' tables, made here only where no area file did.
IF OBJECT_ID('ClearingTransactions') IS NULL
CREATE TABLE ClearingTransactions (
  Auto int,
  BranchCode int,
  Status tinyint
)
GO
IF OBJECT_ID('DepositTrn') IS NULL
CREATE TABLE DepositTrn (
  AcNo numeric(18,0),
  DepositNumber smallint
)
GO
IF OBJECT_ID('TokenMaster') IS NULL
CREATE TABLE TokenMaster (
  BranchCode int,
  TokenNo int,
  Status tinyint
)
GO

-- Starting data: the bank's first month voucher table, TrnDec2026, column for column as DailyTransactions
-- (the day begin copies the day's vouchers into it by position); dDayBegin.CreateMonthTrnTable makes the
-- next months' and builds the MonthlyTransactions view from this first one onward (with no first month
-- named it walks every month from the year 1).
SELECT * INTO TrnDec2026 FROM DailyTransactions WHERE 1 = 0
GO
UPDATE BankParameters SET FirstMthTrnTableName = 'TrnDec2026', FirstMthTrnLastTrnDate = '20261231'
GO

-- The year ends done, one row a year end (dBranchDayEnd.BranchPLBalUpdateForYearEnd), numbered by the database.
CREATE TABLE YearEndDates (
  Auto int IDENTITY(1,1) NOT NULL,
  WorkingDate datetime,
  YearEndDate datetime,
  PRIMARY KEY (Auto)
)
GO

-- The day-end balance check: per account and deposit the opening balance, the day's credits and debits,
-- the balance they make and the master's balance, where they differ (dBalCheck inserts the columns in
-- this order; the twelfth is the difference).
IF OBJECT_ID('BalCheck') IS NULL
CREATE TABLE BalCheck (
  AcNo numeric(18,0),
  TrnDate datetime,
  DepositNumber smallint,
  Status smallint,
  Particulars varchar(100),
  BranchCode int,
  OpeningBalance money,
  TotalCredit money,
  TotalDebit money,
  CalculateBalance money,
  ClosingBalance money,
  Difference money
)
GO
-- Database backups taken (bBackUpDetails; Auto numbered by the server) and the backup settings
-- (bBackupParameters, one row).
IF OBJECT_ID('BackUpDetails') IS NULL
CREATE TABLE BackUpDetails (
  Auto int IDENTITY(1,1) NOT NULL,
  BackupDate datetime,
  BackupType smallint,
  BackupLabel varchar(100),
  FullPath varchar(255),
  BackupTakenBy int,
  EnterBy int,
  EntryNode int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('BackupParameters') IS NULL
CREATE TABLE BackupParameters (
  AutoBackUp smallint,
  PasswordReq smallint,
  BackupPath varchar(255),
  RestorePath varchar(255),
  EntryOpr int,
  CorrOpr int,
  CompressBackup smallint,
  DailySShotAtDE smallint,
  SSPath varchar(255),
  SSDBName varchar(100),
  ReportingFromSS smallint,
  IBDiffReq smallint,
  DEBackUpFreq smallint,
  BackUpDay smallint,
  FullBackupDone smallint,
  AddVoucherPrintLog smallint
)
GO

-- Foreign currency sold (dFriTrans): Auto is numbered by the server (the code sets it on Oracle only).
CREATE TABLE CurrencySales (
  Auto int IDENTITY(1,1) NOT NULL, DailyAuto int, TrnDate datetime, BranchCode int, TransactionCode int,
  TDBatchNumber int, ScrollID int, CrDr smallint, CurrencyCode varchar(10), Amount money, Rate decimal(15,6),
  BalAmount money, ToCurrency varchar(10), ToRate decimal(15,6), ToAmount money, Remarks varchar(100),
  RefAuto varchar(255), ProfitLoss money, BaseBalance money, VoucherPosting smallint, NotRate decimal(15,6),
  ApplCableRateDate datetime, PRIMARY KEY (Auto)
)
GO
-- Foreign currency bought (dFriTrans): Auto is numbered by the server (the code sets it on Oracle only).
CREATE TABLE CurrencyPurchase (
  Auto int IDENTITY(1,1) NOT NULL, DailyAuto int, TrnDate datetime, BranchCode int, TransactionCode int,
  TDBatchNumber int, ScrollID int, CrDr smallint, CurrencyCode varchar(10), Amount money, Rate decimal(15,6),
  BalAmount money, IsBoxBalance smallint, ToCurrency varchar(10), ToRate decimal(15,6), ToAmount money,
  Remarks varchar(100), ProfitLoss money, VoucherPosting smallint, NotRate decimal(15,6), ApplCableRateDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Foreign currency sales matched against purchases (dFriTrans).
CREATE TABLE CurrencyPurSaleMapping (
  PurAmount money, SalAmount money, SalAuto int, PurchaseRate decimal(15,6), SalesRate decimal(15,6), PurAuto int
)
GO
-- The batch number of the day begin vouchers per date (dBankParameters).
CREATE TABLE DayBeginTDBatchNumber (
  TrnDate datetime, TDBatchNumber int
)
GO
-- Day book totals saved at the branch day end, and head office's figures for them (dBranchDayEnd).
CREATE TABLE DayBookTotals (
  BranchCode int NOT NULL, TransactionDate datetime NOT NULL, OpeningCash money, CreditCash money,
  CreditClearing money, CreditTransfer money, DebitCash money, DebitClearing money, DebitTransfer money,
  HOCreditCash money, HOCreditClearing money, HOCreditTransfer money, HODebitCash money, HODebitClearing money,
  HODebitTransfer money, PRIMARY KEY (BranchCode, TransactionDate)
)
GO
-- Foreign currency purchases still holding a balance, copied each working date (dFriTrans inserts
-- its values by position: WorkingDate, PurAuto, then CurrencyPurchase's columns; Auto, last, is numbered
-- by the server, which the code sets on Oracle only).
CREATE TABLE CurrPurPosition (
  WorkingDate datetime, PurAuto int, DailyAuto int, TrnDate datetime, BranchCode int, TransactionCode int,
  TDBatchNumber int, ScrollID int, CrDr smallint, CurrencyCode varchar(10), Amount money, Rate decimal(15,6),
  BalAmount money, IsBoxBalance smallint, ToCurrency varchar(10), ToRate decimal(15,6), ToAmount money,
  Remarks varchar(100), Auto int IDENTITY(1,1) NOT NULL, PRIMARY KEY (Auto)
)
GO
-- Clearing items the day begin moves out of ClearingTransactions (dDayBegin inserts SELECT * of it),
-- so its columns are ClearingTransactions' own.
SELECT * INTO ClearingTrnHistory FROM ClearingTransactions WHERE 1 = 0
GO
-- Old (TBA) account types and the core banking account type and base type they map to (dTBACBSBalance).
CREATE TABLE cbstbaactype (
  BranchCode int, TbaCode int, Scheme smallint, BaseType smallint, AcType smallint
)
GO

-- Vouchers taken while the bank was in day-end mode (DataCommon's offline posting numbers them through
-- OfflineDailyAuto's identity); dDayBegin posts them into DailyTransactions and marks them updated.
CREATE TABLE OfflineTrn (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  DepositNumber smallint,
  Status smallint,
  Type smallint,
  CrDr smallint,
  Amount money,
  WorkingBalance money,
  Particulars varchar(255),
  AcType smallint,
  LedgerNumber smallint,
  ChequeNumber int,
  ChequeAlpha varchar(10),
  ChequeDate datetime,
  PassingIndicator smallint,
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
  AdviceFlag smallint,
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
  EntryNode int,
  AuthorisationTime datetime,
  AuthorisationNode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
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
  UpdateStatus smallint,
  UpdateDate datetime,
  UpdateUserID int,
  DlyAuto int,
  DlyTrnDate datetime,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
CREATE TABLE OfflineDailyAuto (
  Auto int IDENTITY(1,1) NOT NULL,
  PRIMARY KEY (Auto)
)
GO
-- Day-end copies of the branch-wise special deposit report's work tables (dBranchDayEnd builds MWBReport,
-- MWBReportSPL and MWDReportOver with SELECT INTO and ALTER, then inserts select * with TrnDate last,
-- so each history holds its work table's columns in that order).
CREATE TABLE MWBReportHistory (
  BranchCode int,
  TotalAc int,
  AfaAccount int,
  USDAc int,
  OPBal money,
  OpBalConv money,
  DrAFA money,
  CrAFA money,
  AFATotalBal money,
  AFAConvTotalBal money,
  USDOPBal money,
  DrUSD money,
  CrUSD money,
  USDTotalBal money,
  TrnDate datetime
)
GO
CREATE TABLE MWBReportSPLHistory (
  BranchCode int,
  TotalAc int,
  AfaAccount int,
  USDAc int,
  OPBal money,
  OpBalConv money,
  DrAFA money,
  CrAFA money,
  AFATotalBal money,
  AFAConvTotalBal money,
  USDOPBal money,
  DrUSD money,
  CrUSD money,
  USDTotalBal money,
  TrnDate datetime
)
GO
CREATE TABLE MWDReportOverHistory (
  BranchCode int,
  TotalAc int,
  NewAc int,
  OLDBal money,
  TodayBal money,
  DrCashTot int,
  CrCashTot int,
  DrTransferTot int,
  CrTransferTot int,
  DrTot int,
  CrTot int,
  TrnDate datetime
)
GO
-- Accounts whose statement falls due today (dBranchDayEnd.GetTodayStmtPrnAcs fills it, in this column order, from Accounts).
CREATE TABLE TodayStmtPrnAcs (
  custid int,
  acno numeric(18,0),
  status smallint
)
GO
-- Balances taken over from the earlier system beside the balances here (bTBACBSBalance), for checking the migration.
CREATE TABLE TBACBSBalance (
  BranchCode int,
  TrnDate datetime,
  AcNo numeric(18,0),
  AcType varchar(20),
  Status smallint,
  Scheme smallint,
  DepositNumber smallint,
  AcName varchar(100),
  Balance money,
  DueInterest money,
  PaidInterest money,
  TaxAmount money,
  Ind7Interest money,
  CBSACNo numeric(18,0),
  CBSBalance money,
  CBSAcName varchar(100),
  CBSDueInterest money,
  CBSPaidInterest money,
  CBSTaxAmount money,
  CBSInd7Interest money,
  BaseType smallint,
  CBSActype int,
  CurrencyCode varchar(10)
)
GO
-- Whether a cross-currency or currency-conversion entry has gone into the currency purchase/sale export
-- (dFriTrans reads the earliest entry not yet exported).
ALTER TABLE TrnCrossCurrency ADD ExportedInCurrPurSales smallint
GO
ALTER TABLE TrnCurrencyConversion ADD ExportedInCurrPurSales smallint
GO
-- Quarter-end interest-in-suspense balances of loan accounts (dBalances.BalTransferFromAccounts inserts eight
-- values by position: acno, date, interestind7, penalinterestind7, 0, pending charges, insurance, NPA interest;
-- GetQuarterEndInterestInd7Bal sums them by acno and trndate). The fifth value is always 0 and no code names
-- or reads it.
CREATE TABLE Interest7Balances (
  Acno numeric(18,0),
  TrnDate datetime,
  InterestInd7 money,
  InterestInd7Penal money,
  Value5 money,
  PendingCharges money,
  Insurance money,
  NPAInt money
)
GO
