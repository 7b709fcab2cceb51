-- Lockers and safe custody: locker parameters, lockers and their keys, locker accounts,
-- operations, operation charges, the waiting list and safe-custody receipts. Plain SQL Server DDL;
-- columns and types as the locker classes (007 bLocker*.vb, bSafeCustody.vb) and their data classes
-- (008 dLocker*.vb, dSafeCustody.vb) read and write them. Batches are split on lines holding just GO.

-- The locker account type: accounts of base type Locker (BaseTypeEnum.Locker = 81), which safe
-- custody also takes.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode) VALUES
  (60, 'INR', 81, 'SAFE DEPOSIT LOCKER', 'LK')
GO
-- Bank-wide locker parameters: one row (Auto 1) written by bLockerParameter.
CREATE TABLE LockerParameter (
  Auto int NOT NULL,
  GLAccountNumber numeric(18,0),
  PLAccountNumber numeric(18,0),
  RentRoundOff smallint,
  Swapkey smallint,
  AllowedProposAmtCloAc smallint,
  Nominee smallint,
  AllowedRentReceiveCash smallint,
  AllowAppropriation smallint,
  AllowServiceTaxInput smallint,
  NoOfFreeOpr smallint,
  PRIMARY KEY (Auto)
)
GO
-- Rent and terms per branch and locker type (bLockerBranchParameter).
CREATE TABLE LockerBranchParameter (
  BranchCode int NOT NULL,
  LockerType varchar(10) NOT NULL,
  LockerRent money,
  Period smallint,
  LastAccountNumber int,
  LockerWithAlpha smallint,
  DepsoitAmount money,
  ServiceCode int,
  ServicePatternNo int,
  LockerRentForStaff money,
  LockerSize varchar(20),
  NoOfLocker numeric(10,0),
  NoOfLockersRented numeric(10,0),
  OprAllowWithoutRent smallint,
  LockerRentFor3Years money,
  GracePeriod int,
  PenalRate numeric(9,4),
  PenalPLAcNo numeric(18,0),
  AllowedOperations smallint,
  PenaltyAmount money,
  LastAppropriationDate datetime,
  PenaltyRateAppliedUpto datetime,
  PRIMARY KEY (BranchCode, LockerType)
)
GO
-- Lockers: the server numbers Auto (bLocker leaves it unset).
CREATE TABLE Locker (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  LockerType varchar(10),
  LockerNumber int,
  Description varchar(100),
  AllotedDate datetime,
  PartyKey int,
  BankKey int,
  Status smallint,
  Acno numeric(18,0),
  LockerDate datetime,
  Rent money,
  RentPaid money,
  RentPaidDate datetime,
  RentDueDate datetime,
  LastOperationDate datetime,
  Period smallint,
  Particulars varchar(100),
  AppropriationAmount money,
  AppropriationDate datetime,
  Supervisor int,
  Operator int,
  Authorised smallint,
  PhysicalDimension varchar(50),
  AllotOperator int,
  AllotSupervisor int,
  AllotAuthorised smallint,
  SurrOperator int,
  SurrSupervisor int,
  SurrAuthorised smallint,
  LastAlertDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Locker keys: the server numbers Auto (dLockerKey numbers it only on Oracle).
CREATE TABLE LockerKey (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  PartyKey int,
  BankKey int,
  Description varchar(100),
  LockerType varchar(10),
  LockerNumber int,
  LockerAccount numeric(18,0),
  LockerDate datetime,
  Status smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- One row a locker account (bLockerAccount), keyed by its account number.
CREATE TABLE LockerAccount (
  Acno numeric(18,0) NOT NULL,
  BranchCode int,
  Particulars varchar(100),
  OperationMode smallint,
  Status smallint,
  RefAcNo numeric(18,0),
  RefDepNo smallint,
  DepositAmount money,
  Freezing smallint,
  Password varchar(50),
  LockerType varchar(10),
  LockerNumber int,
  Period smallint,
  LockerRent money,
  RentPaidDate datetime,
  DueDate datetime,
  LastOperationDate datetime,
  LastOperationName varchar(100),
  AppropriationAmount money,
  AppropriationDate datetime,
  Joint smallint,
  ClosingDate datetime,
  OprAllowWithoutRent smallint,
  FreezUnFreezDate datetime,
  FreezUnFreezReason varchar(200),
  OldStatus smallint,
  FreezeAutho smallint,
  FreezeNode int,
  FreezeOpr int,
  FreezeSpr int,
  FreezeAuthoNode int,
  UNFreezeAutho smallint,
  UNFreezeNode int,
  UNFreezeOpr int,
  UNFreezeSpr int,
  UNFreezeAuthoNode int,
  ExpiryDate datetime,
  AdditionalOpr smallint,
  PRIMARY KEY (Acno)
)
GO
-- Visits to the locker room (bLockerOperation); dLockerOperation numbers Auto.
CREATE TABLE LockerOperation (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  LockerType varchar(10),
  LockerNumber int,
  TrnDate datetime,
  OperatedBy varchar(100),
  InTime datetime,
  OutTime datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Rent and extra-operation charges (bLockerOperationCharges); dLockerOperationCharges numbers Auto.
CREATE TABLE LockerOperationCharges (
  Auto int NOT NULL,
  LockerAcno numeric(18,0),
  LockerType varchar(10),
  LockerNumber int,
  DebitAcno numeric(18,0),
  TrnDate datetime,
  BranchCode int,
  PatternNo varchar(10),
  SubPatternNo varchar(10),
  Amount money,
  CrDr smallint,
  TrnType int,
  ChequeNumber int,
  ChequeAlpha varchar(10),
  ChequeDate datetime,
  AdditionalOpr smallint,
  Particulars varchar(200),
  Authorised smallint,
  Status smallint,
  OperatorId int,
  EntryTime datetime,
  EntryNode int,
  Supervisor int,
  AuthoNode int,
  AuthoTime datetime,
  DailyTrnDate datetime,
  DailyTrnAuto int,
  DailyTrnScollId int,
  DailyTrnTDBatchId int,
  PRIMARY KEY (Auto)
)
GO
-- The waiting list (bLockerWaiting), numbered per branch by dLockerWaiting.
CREATE TABLE LockerWaiting (
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  EnterDate datetime,
  IsCustomer smallint,
  TypeOfLocker varchar(10),
  requireUpTo datetime,
  AllocationStatus smallint,
  CustNo int,
  Name varchar(100),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  CityCode int,
  Pin varchar(10),
  Mobile varchar(20),
  rPhone varchar(20),
  oPhone varchar(20),
  fax varchar(20),
  eMail varchar(100),
  allocateOn datetime,
  LockerAcNo int,
  PRIMARY KEY (BranchCode, Auto)
)
GO
-- Safe-custody receipts (bSafeCustody), numbered per branch by dSafeCustody.
CREATE TABLE SafeCustody (
  BranchCode int NOT NULL,
  ReceiptNo int NOT NULL,
  ReceiptDate datetime,
  Acno numeric(18,0),
  ContentType smallint,
  ContentQty int,
  ContentDescr varchar(200),
  ChargesPattern varchar(10),
  ChargesSubPattern varchar(10),
  Charges money,
  Remarks varchar(200),
  Supervisor1 int,
  Supervisor2 int,
  Authorised smallint,
  Operator int,
  Supervisor int,
  Delivered smallint,
  DeliveryDate datetime,
  DeliveredQty int,
  DeliveryRemarks varchar(200),
  DelAuthorised smallint,
  DelSupervisor1 int,
  DelSupervisor2 int,
  DelOperator int,
  DelSupervisor int,
  DeliveredTo varchar(100),
  ServiceTaxVoucherInfo varchar(500),
  SysCalcCharges money,
  PRIMARY KEY (BranchCode, ReceiptNo)
)
GO
-- The charge heads (bChargesMaster); a safe-custody receipt reads its charge's description. No row
-- is needed: without one the receipt carries no charge description.
IF OBJECT_ID('ChargesMaster') IS NULL
CREATE TABLE ChargesMaster (
  ChargesNo int NOT NULL,
  Description varchar(100),
  GroupCode int,
  IsApplicable smallint,
  IsPeriodical smallint,
  FreeMonthsForChg smallint,
  CorrectionNotAllowed smallint,
  Status smallint,
  Operator int,
  Supervisor int,
  IsAuthorised smallint,
  AuthorisationDate datetime,
  PRIMARY KEY (ChargesNo)
)
GO
-- Locker rent taken with a voucher (bTrnLocker): the columns its FillRs/FillProperties name that the day
-- end's TrnLocker lacked, and the key dTrnLocker.GetRecord selects by (branch, date, auto).
ALTER TABLE TrnLocker ADD
  Acno numeric(18,0),
  LockerType varchar(10),
  LockerNumber int,
  Amount money,
  PeriodFrom datetime,
  PeriodTo datetime,
  CurrencyCode varchar(10),
  CurrencyRate decimal(9,4),
  CurrencyAmount money,
  Particulars varchar(255),
  Status tinyint,
  ServiceTaxAmount money,
  RentPeriod smallint
GO
ALTER TABLE TrnLocker ALTER COLUMN BranchCode int NOT NULL
GO
ALTER TABLE TrnLocker ALTER COLUMN TrnDate datetime NOT NULL
GO
ALTER TABLE TrnLocker ALTER COLUMN Auto int NOT NULL
GO
ALTER TABLE TrnLocker ADD PRIMARY KEY (BranchCode, TrnDate, Auto)
GO

-- A locker let to another customer, and a locker moved to another type (dLockerHolderChange,
-- dLockerTypeChange); the rent a type charged before a change (dLockerBranchParameter).
CREATE TABLE LockerHolderChange (
  Auto int IDENTITY(1,1) NOT NULL,
  LockerAuto int,
  OldCustomerNumber int,
  NewCustomerNumber int,
  EntryDate datetime,
  EntryNode varchar(20),
  Operator int,
  AuthoDate datetime,
  AuthoNode varchar(20),
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE LockerTypeChange (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  LockerNumber int,
  LockerType varchar(10),
  NewLockerType varchar(10),
  EntryDate datetime,
  EntryNode varchar(20),
  Operator int,
  AuthoDate datetime,
  AuthoNode varchar(20),
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE LockerRentHistory (
  Auto int NOT NULL,
  BranchCode int,
  LockerType varchar(10),
  TrnDate datetime,
  OldPeriod smallint,
  NewPeriod smallint,
  OldLockerRent money,
  NewLockerRent money,
  Operator int,
  PRIMARY KEY (Auto)
)
GO
-- Locker rent by branch, type and rent period (dLockerBranchSUBPara).
CREATE TABLE LockerBranchSUBPara (
  BranchCode int NOT NULL,
  LockerType varchar(10) NOT NULL,
  RentPeriod smallint NOT NULL,
  LockerRent money,
  StaffRent money,
  EffectiveDate datetime,
  ExpiryDate datetime,
  Opr int,
  EntryNode int,
  CorrOpr int,
  CorrNode int,
  PRIMARY KEY (BranchCode, LockerType, RentPeriod)
)
GO
-- Lockers whose operation is stopped and later released (dLockerAccount; clsReport3 prints them).
CREATE TABLE LockerOprStopHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  AcNo numeric(18,0),
  StopMarkedBy int,
  StopMarkedDate datetime,
  StopMarkedTime datetime,
  MarkReason varchar(200),
  StopUnMarkedBy int,
  StopUnMarkedDate datetime,
  StopUnMarkedTime datetime,
  UnMarkReason varchar(200),
  PRIMARY KEY (Auto)
)
GO
-- Lockers by branch and type counted by status on a date (dLocker.TransferForLockerSummary).
CREATE TABLE LockerHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  TrnDate datetime,
  BranchCode int,
  LockerType varchar(10),
  Vacant int,
  Allotment int,
  Surrenderd int,
  Freezed int,
  Removed int,
  PRIMARY KEY (Auto)
)
GO
-- A locker's rent due date moved (dLockerAccount).
CREATE TABLE LockerDueDateUpdation (
  Auto int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  AcNo numeric(18,0),
  DueDate datetime,
  EnteredBy int,
  EntryDate datetime,
  PRIMARY KEY (Auto)
)
GO
