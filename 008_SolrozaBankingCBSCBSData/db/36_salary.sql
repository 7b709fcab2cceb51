-- Stand-in schema for the SQL Server stand-in (not the real server): staff salary batches (J36: bStaffSalary /
-- dStaffSalary), one row per credit of a salary file, numbered by the server; Authorised/Status 1 once
-- passed, Status 9 rejected. AccCheck maps an old account number to its new one (GetNewAcNo).
CREATE TABLE StaffSalary (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  AccountNo numeric(18,0), Name varchar(100), Salary money, TrnDate datetime, FileName nvarchar(200), FileType smallint,
  Operator int, Supervisor int, Authorised smallint, Status smallint, BranchCode int, DebitAcno numeric(18,0),
  TDBatchNumber int, ChequeNumber int, ChequeDate datetime, ModuleType int, ReturnReason int,
  ReturnChgPattern varchar(100), RecurnCharges money
)
GO
IF OBJECT_ID('AccCheck') IS NULL CREATE TABLE AccCheck (OriginalAccNo varchar(30) NOT NULL PRIMARY KEY, NewAccNo varchar(30))
GO
-- The entries of a CMS daily collection batch (J36: bCMSCollectionTrans / dCMSCollectionTrans), one per
-- cash, clearing, transfer or OCC voucher of the batch (TrnType 1, 2, 3, 9); dCMSCollectionTrans numbers
-- Auto. Authorised 1 once the batch is passed (Status 9 rejected); DailyAuto is the posted voucher.
CREATE TABLE CMSCollectionTrans (
  Auto int NOT NULL PRIMARY KEY,
  TrnDate datetime, BranchCode int, BatchId int, CollAgentCode int, TrnType smallint, CrDR smallint,
  AcNo numeric(18,0), Amount money, ChequeNo int, ChequeDate datetime, ClgType smallint, BankCode smallint,
  ClgBranch int, Particulars varchar(200), DrawerName varchar(100), RefNo int, DealerNo int,
  ReceiptPrint smallint, SMSAlert smallint, EMail smallint, TrfAcNo numeric(18,0), Opr int, Spr int,
  Authorised smallint, EntryTime datetime, EntryNode smallint, Status smallint, AuthoNode int,
  AuthoTime datetime, DailyAuto int
)
GO
