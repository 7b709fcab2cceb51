-- Vaults: vault types, vault master, vault operations, vault balances and vault transactions.
-- Plain SQL Server DDL; columns and types as dVaultType/bVaultType, dVaultMaster/bVaultMaster,
-- dVaultBalances/bVaultBalances and dVaultTransactions/bVaultTransactions name them.
-- Batches are split on lines holding just GO.

-- Vault types: one row per language under the same VaultType number (dVaultType.InsertUpdateRecord
-- numbers it with GetNextAutoNo or takes the caller's number for a translation); saved through
-- UpdateDataTable, so the key is the number with its language.
CREATE TABLE VaultType (
  VaultType int NOT NULL,
  BaseType int,
  Description varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (VaultType, LangId)
)
GO

-- Vaults: Code from GetNextAutoNo('VaultMaster', 'Code'); Status 9 marks a deleted vault.
CREATE TABLE VaultMaster (
  Code int NOT NULL,
  VaultType int,
  VaultBaseType smallint,
  CurrencyCode varchar(10),
  BranchCode int,
  GLAcNo numeric(18,0),
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  Authorised smallint,
  Supervisor int,
  OperationEntryDate datetime,
  Operationmode smallint,
  OperationOpr int,
  OperationSpr int,
  PRIMARY KEY (Code)
)
GO

-- Passed vault operations: dVaultMaster.InsertIntoVaultOperation inserts without a column list,
-- in this order (vault, branch, mode, date, operator, supervisor); the code names no column.
CREATE TABLE VaultOperation (
  VaultCode int,
  BranchCode int,
  Operationmode smallint,
  OperationEntryDate datetime,
  EntryOpr int,
  Supervisor int
)
GO

-- One balance row per vault with its notes and coins, today's (C*) and the previous day's (P*).
CREATE TABLE VaultBalances (
  VaultCode int NOT NULL,
  BalanceDate datetime,
  OpeningBalance money,
  Receipt int,
  Credit money,
  Payment int,
  Debit money,
  ClosingBalance money,
  C10000 int, C5000 int, C2000 int, C1000 int, C500 int, C200 int, C100 int,
  C50 int, C25 int, C20 int, C10 int, C5 int, C2 int, C1 int,
  Coins money,
  POpeningBalance money,
  PClosingBalance money,
  PDate datetime,
  P10000 int, P5000 int, P2000 int, P1000 int, P500 int, P200 int, P100 int,
  P50 int, P25 int, P20 int, P10 int, P5 int, P2 int, P1 int,
  PCoins money,
  C250 int, Coin1 int, Coin2 int, Coin5 int, Coin10 int,
  P250 int, PCoin1 int, PCoin2 int, PCoin5 int, PCoin10 int,
  PRIMARY KEY (VaultCode)
)
GO

-- Vault transactions: Auto numbered per branch and date (dVaultTransactions.GetNextVaultTrnAuto).
CREATE TABLE VaultTransactions (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  AcNo numeric(18,0),
  UserID int,
  VaultCode int,
  ScrollId int,
  TDBatchNumber int,
  Amount money,
  C10000 int, C5000 int, C2000 int, C1000 int, C500 int, C200 int, C100 int,
  C50 int, C25 int, C20 int, C10 int, C5 int, C2 int, C1 int,
  Coins money,
  C250 int, Coin1 int, Coin2 int, Coin5 int, Coin10 int,
  OptionId smallint,
  DailyAuto int,
  Status smallint,
  Authorised smallint,
  EntryNode int,
  ToVaultCode int,
  RecdByVault smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(18,6),
  CurrencyAmount money,
  C99 int,
  IsReversed smallint,
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO

-- Field numbers bChangeHistory.GetFieldCode looks up for the fields bVaultType and bVaultMaster log
-- (tables 642 VaultType and 519 VaultMaster stand in tableList).
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (642, 0, 'VaultType', 0, 'VaultType', 'VaultType', 2),
  (642, 1, 'BaseType', 0, 'BaseType', 'VaultType', 2),
  (642, 2, 'Description', 0, 'Description', 'VaultType', 2),
  (642, 3, 'LangId', 0, 'LangId', 'VaultType', 2),
  (519, 0, 'VaultType', 0, 'VaultType', 'VaultMaster', 2),
  (519, 1, 'VaultBaseType', 0, 'VaultBaseType', 'VaultMaster', 2),
  (519, 2, 'CurrencyCode', 0, 'CurrencyCode', 'VaultMaster', 2),
  (519, 3, 'BranchCode', 0, 'BranchCode', 'VaultMaster', 2),
  (519, 4, 'GLAcNo', 0, 'GLAcNo', 'VaultMaster', 2),
  (519, 5, 'EntryDate', 0, 'EntryDate', 'VaultMaster', 2),
  (519, 6, 'EntryOpr', 0, 'EntryOpr', 'VaultMaster', 2),
  (519, 7, 'EntryNode', 0, 'EntryNode', 'VaultMaster', 2)
GO

-- Notes and coins held per currency and denomination (bBimbMaster; Auto numbered by the server; the
-- currency chest adds or takes the chest's notes; Status 9 = removed).
IF OBJECT_ID('BimbMaster') IS NULL
CREATE TABLE BimbMaster (
  Auto int IDENTITY(1,1) NOT NULL,
  Currency varchar(10),
  Description varchar(100),
  Denomination money,
  NoOfNotes int,
  Operator int,
  EntryTime datetime,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO

-- Currency chest entries: one row per chest voucher (bCurrencyChest).
CREATE TABLE CurrencyChestMast (
  ChestAuto int NOT NULL, TrnDate datetime, BranchCode int, Acno numeric(18,0), TrnAmount money, Opr smallint,
  Spr smallint, Authorised smallint, AuthoNode smallint, Status smallint, Indicator smallint, c1 int, c2 int, C5 int,
  C10 int, cOther int, cotherAmt money, OwnOthr smallint, Particulars varchar(200), PRIMARY KEY (ChestAuto)
)
GO
-- The notes of a currency chest entry by denomination (dCurrencyChest).
CREATE TABLE CurrencyChestTrans (
  Auto int NOT NULL, ChestAuto int, BimbNo int, Denomination varchar(50), Notes money, Amount money, PRIMARY KEY (Auto)
)
GO
-- Coins of a currency chest entry (dCurrencyChest).
CREATE TABLE Coinmaster (
  c1 int, c2 int, C5 int, C10 int, cOther int, cothAmt money
)
GO
-- Cash-in-transit alerts (dTrnCashIntransit.InsertAlert writes its values by position, in this order).
CREATE TABLE CashInTransitAlert (
  Auto bigint NOT NULL, BranchCode int, Acno numeric(18,0), TrnType smallint, CashInAmt money, TransactionLimit money,
  InsuranceLimit money, ExcessCashInAmt money, EntryTime datetime, Opr int, CurrencyCode varchar(10),
  CashierTranScrollId int, DailyAuto int, WorkingDate datetime, PRIMARY KEY (Auto)
)
GO
-- Cash-in-transit limits per currency (bCashInTransitParameter); Auto is numbered by the server (the code sets it
-- on Oracle only).
CREATE TABLE CashInTransitParameter (
  Auto int IDENTITY(1,1) NOT NULL, TransactionLimit money, InsuranceLimit money, CurrencyCode varchar(10), PRIMARY KEY (Auto)
)
GO
-- A currency chest's day balance by denomination, notes and coins (bCurrencyChestBalance).
CREATE TABLE CurrencyChestBalance (
  TrnDate datetime NOT NULL, OpBalance money, P1 int, P2 int, P5 int, P10 int, P20 int, P50 int, P100 int,
  P500 int, P1000 int, PC1 int, PC2 int, PC5 int, PC10 int, PCother int, PCOthAmt money, TotalDeposit money,
  TotalWithdrawal money, Closingbalance money, Bal1 int, Bal2 int, Bal5 int, Bal10 int, Bal20 int, Bal50 int,
  Bal100 int, Bal500 int, Bal1000 int, BalC1 int, BalC2 int, BalC5 int, BalC10 int, BalCother int,
  BalCOthAmt money, PRIMARY KEY (TrnDate)
)
GO
-- Cash sent in transit between branches (bTrnCashInTransit), keyed by auto, date and remitting branch.
CREATE TABLE TrnCashInTransit (
  Auto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  RemBrCode int,
  Acno numeric(18,0),
  CrDr smallint,
  Amount money,
  Particulars varchar(255),
  ScrollID int,
  TDBatchNumber int,
  VoucherType smallint,
  VoucherTakenFrom smallint,
  CreditAmount money,
  BeneficiaryName varchar(100),
  ReferenceNumber numeric(18,0),
  Operator int,
  Supervisor int,
  SendToBranch smallint,
  RecdByBranch smallint,
  Status smallint,
  CurrencyCode varchar(10),
  CurrencyRate decimal(9,4),
  CurrencyAmount money,
  RefCashierAuto int,
  RefDailyAutoNo int,
  RefDailyDate datetime,
  CancelRefAuto int,
  CancelRefDate datetime,
  RemitterName varchar(100),
  SendToGateway smallint,
  NameOfPersonSentBy varchar(100),
  VehicleDetails varchar(100),
  SentTime datetime,
  NameOfPersonSentTo varchar(100),
  PRIMARY KEY (Auto, TrnDate, BranchCode)
)
GO
-- A vault's day balances and notes by denomination kept when the date moves on (dNewDate inserts them).
CREATE TABLE VaultBalancesHistory (
  VaultCode int,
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
  PCoins money,
  PCoin1 int,
  PCoin2 int,
  PCoin5 int,
  PCoin10 int
)
GO
