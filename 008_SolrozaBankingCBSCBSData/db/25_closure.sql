-- Stand-in for SQL Server (not the real server): account closure, type transfer and inactive marking.
-- Plain SQL Server DDL; columns as dAcClosing, dAcTypeTransfer and dInActiveAccountHistory name
-- them. The closing record itself (AcClosing) and the OCC/OBC columns the pending checks read are in
-- 26_dayend.sql. Batches are split on lines holding just GO.

-- The bill types whose calling code the pending OCC/OBC lists show (dAcClosing.IsOCCPending).
IF OBJECT_ID('BillsControl') IS NULL
CREATE TABLE BillsControl (
  Code smallint NOT NULL,
  CallingCode varchar(10),
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO

-- The charges (bChargesMaster), the extra charges marked for a closing account and the charges left
-- pending on it, as the closing's pass (bAcClosing.PassReject, dAcClosing.GetPedingChargesForVchGen)
-- reads them.
IF OBJECT_ID('ChargesMaster') IS NULL
CREATE TABLE ChargesMaster (
  ChargesNo smallint NOT NULL,
  Description varchar(100),
  GroupCode smallint,
  IsApplicable tinyint,
  IsPeriodical varchar(1),
  FreeMonthsForChg smallint,
  CorrectionNotAllowed tinyint,
  Status tinyint,
  IsAuthorised tinyint,
  Operator int,
  Supervisor int,
  AuthorisationDate datetime,
  PRIMARY KEY (ChargesNo)
)
GO
IF OBJECT_ID('AcCloseCharges') IS NULL
CREATE TABLE AcCloseCharges (
  AcNo numeric(18,0) NOT NULL,
  ChargesNo smallint NOT NULL,
  ChargesAmount money,
  Applicable tinyint,
  PRIMARY KEY (AcNo, ChargesNo)
)
GO
IF OBJECT_ID('PendingCharges') IS NULL
CREATE TABLE PendingCharges (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  ChargesNo smallint,
  PLAcNo numeric(18,0),
  PendingAmount money,
  IsCollected tinyint,
  PRIMARY KEY (Auto)
)
GO

-- One row an interest application (dNewDate.GetIntAppDetailsRs; a closing writes one when it pays
-- credit interest), with the columns the closing and the interest calculation (bIntCalc) name.
IF OBJECT_ID('IntAppliedDetails') IS NULL
CREATE TABLE IntAppliedDetails (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  BranchCode int,
  IntApplyDate datetime,
  IntFromDate datetime,
  IntToDate datetime,
  CrInterest money,
  CrInterestInd smallint,
  DrInterest money,
  DrInterestInd smallint,
  PenalInterest money,
  PenalInterestInd smallint,
  AgClgInterest money,
  Ind7Interest money,
  AmountRec money,
  PRIMARY KEY (Auto)
)
GO

-- Cards issued on an account, which a closing marks closed (dCustomerCards.UpdateStatusByAccountNumber): CustomerCards, in 28_cards.sql.

-- Accounts marked inactive for a period, one row a marking (bInActiveAccountHistory): Status 0 pending,
-- 1 held for reversal, 2 rejected; numbered by dInActiveAccountHistory.InsertUpdateRecord.
CREATE TABLE InActiveAccountHistory (
  Auto int NOT NULL,
  Acno numeric(18,0),
  BranchCode int,
  InActiveFrom datetime,
  InActiveUpTo datetime,
  EntryDate datetime,
  Operator int,
  Supervisor int,
  Authorised tinyint,
  Status smallint,
  AuthoDate datetime,
  InActivePattern varchar(20),
  InActiveSubPattern varchar(20),
  InActiveCharges money,
  ServiceTaxVoucherInfo varchar(2000),
  SysCalcInActiveCharges money,
  PRIMARY KEY (Auto)
)
GO

-- One account moved to a new number of another type (bAcTypeTransfer), numbered by the database.
CREATE TABLE AcTypeTransfer (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  FromAcNo numeric(18,0),
  ToAcNo numeric(18,0),
  Amount money,
  Status smallint,
  Authorised tinyint,
  EntryNode smallint,
  Opr int,
  Spr int,
  AuthoNode smallint,
  TransferType smallint,
  PRIMARY KEY (Auto)
)
GO

-- A second savings type (11) an SB account may be moved to; its first entry comes by transfer, and in
-- its new-account period it takes entries of up to 10 lakh each way, as type 10.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, FirstEntryTrfAllowed,
  CrCashTrnsLimit, CrOtherLimit, DrCashTrnsLimit, DrOtherLimit) VALUES
  (11, 'INR', 2, 'SAVINGS BANK STAFF', 'SBS', 1, 1000000, 1000000, 1000000, 1000000)
GO

-- What the transfer repoints from the old number to the new (bAcTypeTransfer.UprateOtherTables, and
-- UpdateBrCodeTables the branch code): the columns other areas' tables lack, and the tables no area
-- has made, with the columns they name.
ALTER TABLE AccountMaster ADD FlexiAcNo numeric(18,0)
GO
ALTER TABLE Customer ADD RefAcno numeric(18,0)
GO
ALTER TABLE SecurityMaster ADD Acno numeric(18,0)
GO
ALTER TABLE TDLink ADD FlexiAcNo numeric(18,0)
GO
IF OBJECT_ID('AdvanceCheques') IS NULL CREATE TABLE AdvanceCheques (Acno numeric(18,0))
GO
IF OBJECT_ID('BuyerLimit') IS NULL CREATE TABLE BuyerLimit (Acno numeric(18,0))
GO
IF OBJECT_ID('CallBackAccountHistory') IS NULL CREATE TABLE CallBackAccountHistory (Acno numeric(18,0))
GO
IF OBJECT_ID('ChequeBookStockTrns') IS NULL CREATE TABLE ChequeBookStockTrns (AcNo numeric(18,0), BranchCode int)
GO
IF OBJECT_ID('DocumentReceiveMaster') IS NULL CREATE TABLE DocumentReceiveMaster (Acno numeric(18,0))
GO
IF OBJECT_ID('FDODActivation') IS NULL CREATE TABLE FDODActivation (Acno numeric(18,0))
GO
IF OBJECT_ID('ForwardBooking') IS NULL CREATE TABLE ForwardBooking (Acno numeric(18,0))
GO
IF OBJECT_ID('ForwardIntChq') IS NULL CREATE TABLE ForwardIntChq (Acno numeric(18,0))
GO
IF OBJECT_ID('GoldSecurity') IS NULL CREATE TABLE GoldSecurity (Acno numeric(18,0))
GO
IF OBJECT_ID('GuaranteeCtrl') IS NULL CREATE TABLE GuaranteeCtrl (LiabilityAcNo numeric(18,0), AssetAcNo numeric(18,0), MarginAcNo numeric(18,0))
GO
IF OBJECT_ID('GuaranteeExtendHistory') IS NULL CREATE TABLE GuaranteeExtendHistory (Acno numeric(18,0))
GO
IF OBJECT_ID('GuaranteeIssue') IS NULL CREATE TABLE GuaranteeIssue (Acno numeric(18,0), OtherBankAcNo numeric(18,0))
GO
IF OBJECT_ID('GuaranteeLimit') IS NULL CREATE TABLE GuaranteeLimit (Acno numeric(18,0))
GO
IF OBJECT_ID('Guardian') IS NULL CREATE TABLE Guardian (Acno numeric(18,0))
GO
IF OBJECT_ID('HIBUserMaster') IS NULL CREATE TABLE HIBUserMaster (AcNo numeric(18,0))
GO
IF OBJECT_ID('HMenuRights') IS NULL CREATE TABLE HMenuRights (AcNo numeric(18,0))
GO
IF OBJECT_ID('HTrnLmtMaster') IS NULL CREATE TABLE HTrnLmtMaster (AcNo numeric(18,0))
GO
IF OBJECT_ID('HypoProduct') IS NULL CREATE TABLE HypoProduct (ACNO numeric(18,0))
GO
IF OBJECT_ID('IBBeneficiaryAccounts') IS NULL CREATE TABLE IBBeneficiaryAccounts (AcNo numeric(18,0))
GO
IF OBJECT_ID('InsuranceMasterEntry') IS NULL CREATE TABLE InsuranceMasterEntry (Acno numeric(18,0))
GO
ALTER TABLE InsuranceMasterEntry ADD BranchCode int
GO
IF OBJECT_ID('InsuranceSlabDtlEntry') IS NULL CREATE TABLE InsuranceSlabDtlEntry (Acno numeric(18,0))
GO
ALTER TABLE InsuranceSlabDtlEntry ADD BranchCode int
GO
IF OBJECT_ID('InterestPaymentDetail') IS NULL CREATE TABLE InterestPaymentDetail (PayToAcno numeric(18,0))
GO
IF OBJECT_ID('ManagerReportMapping') IS NULL CREATE TABLE ManagerReportMapping (AcNo numeric(18,0))
GO
IF OBJECT_ID('OffLineTransactions') IS NULL CREATE TABLE OffLineTransactions (Acno numeric(18,0))
GO
IF OBJECT_ID('QISTransaction') IS NULL CREATE TABLE QISTransaction (Acno numeric(18,0))
GO

-- Documents not received for a loan limit (dDocumentNotRecvLog).
CREATE TABLE DocumentNotRecvLog (
  Auto int NOT NULL, BranchCode int, Acno numeric(18,0), SecurityNature varchar(50), LimitNo smallint,
  DocumentCode int, EntryDate datetime, Reason varchar(100), PRIMARY KEY (Auto)
)
GO

-- Post-dated cheques per account as the account-type transfer moves them (bAcTypeTransfer).
CREATE TABLE PDC (
  Acno numeric(18,0),
  BranchCode int
)
GO
-- Accounts marked for closure by dAcClosing (returns or low balance), Status 0 until closed.
CREATE TABLE MarkForAcClose (
  Acno numeric(18,0),
  TrnDate datetime,
  Status smallint
)
GO
-- What bPendingCharges writes and the closure, day begin and reports read besides the pending amount.
ALTER TABLE PendingCharges ADD BranchCode int, ChargesDate datetime, Amount money, CollectedAmount money,
  CollectionDate datetime, TrnType smallint, Operator int, Supervisor int, CollectOperator int,
  CollectSupervisor int, EntryNode int
GO

-- Account balances drawn for a lottery on the deposits, batch by batch (dLotteryGeneration).
CREATE TABLE LotteryDataExtraction (
  BatchId int,
  BranchCode int,
  AcNo numeric(18,0),
  AcName varchar(100),
  CustomerNumber int,
  CutoffDateBalance money,
  CurrentDateBalance money,
  AcType smallint,
  AlphaCode varchar(20),
  GLAccountNumber numeric(18,0),
  GLAccountName varchar(100),
  ResPhone1 varchar(20),
  ResPhone2 varchar(20),
  OffPhone1 varchar(20),
  OffPhone2 varchar(20),
  CellPhone varchar(20),
  ContactPhoneNo varchar(20),
  CellNo1 varchar(20),
  CellNo2 varchar(20),
  CustCell varchar(20),
  WorkingDate datetime,
  EntryOpr int,
  EntryTime datetime
)
GO
-- A closed loan's repayment record kept for the customer relationship (dAcClosing, by position).
CREATE TABLE LoanCRMDetail (
  Acno numeric(18,0),
  CustomerNumber int,
  BaseType smallint,
  CustomerType smallint,
  AcType smallint,
  Name varchar(100),
  ClosingDate datetime,
  Principle money,
  NumberOfInst int,
  InstalmentAmount money,
  LoanMaturityDate datetime,
  Penal money,
  CloseDelayDays int,
  IrregularInstalment int,
  InterestWaiver money,
  ChargesWaiver money,
  FirstInstDate datetime
)
GO
-- Solvency certificates issued for an account (bSolvencyCertificate through dSolvencyCertificate, numbered on Auto
-- and saved through UpdateDataTable; clsReport5.GetNonFundBusiness counts them by CertificateDate).
CREATE TABLE SolvencyCertificate (
  Auto int NOT NULL, AcNo numeric(18,0), BranchCode int, CertificateDate datetime, Remarks varchar(200),
  SignedBy int, Designation varchar(100), Charges money, ChargesPattern varchar(20), Operator int, Supervisor int,
  Status smallint, IsAuthorised smallint, EntryNode smallint, AuthoriseNode smallint, PRIMARY KEY (Auto)
)
GO
