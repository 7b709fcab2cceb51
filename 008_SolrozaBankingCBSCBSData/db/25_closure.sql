-- Stand-in for SQL Server (not the real server): account closure, type transfer and inactive marking
-- (J25). Plain SQL Server DDL; columns as dAcClosing, dAcTypeTransfer and dInActiveAccountHistory name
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
