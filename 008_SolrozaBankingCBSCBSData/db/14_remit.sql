-- Remittances: demand draft parameters, DD/PO stock, paid drafts. Plain SQL Server DDL; columns and
-- types as the remittance classes (bRemitParameters, bRemitBrParameters, bDDPOStock, bDDPaid) and their data
-- classes name them. TrnRemitDetails stands in 07_posting.sql. Batches are split on lines holding just GO.

-- Head-office settings per remittance type and GL account (dRemitParameters: where type = t and accountcode = a).
CREATE TABLE RemitParameters (
  Type smallint NOT NULL,
  AccountCode numeric(18,0) NOT NULL,
  Description varchar(100),
  CommissionPLAC numeric(18,0),
  ExchangePLAC numeric(18,0),
  SubTrCode varchar(5),
  CancelAccountNo numeric(18,0),
  CancelCharges money,
  CancelChargesPLAc numeric(18,0),
  GenerateCancelEntry smallint,
  PANforCashAmount money,
  ProtectionNoApplicable smallint,
  BranchwiselimitCheck smallint,
  HYBaltransferToHO smallint,
  BCLapsePeriod int,
  BCLapseGLAccountNo numeric(18,0),
  CreditSchNo varchar(10),
  DebitSchNo varchar(10),
  DDBCPrintReq smallint,
  TRFLimitForPAN money,
  IsPayslip bit,
  ProtectionNoAtPrint tinyint,
  CheckTrndateForPay tinyint,
  PRIMARY KEY (Type, AccountCode)
)
GO

-- Branch settings of the same type and account (dRemitBrParameters: where branchcode, type, accountcode).
CREATE TABLE RemitBrParameters (
  BranchCode int NOT NULL,
  Type smallint NOT NULL,
  AccountCode numeric(18,0) NOT NULL,
  InstrumentAlpha varchar(6),
  InstrumentNumber int,
  AdviceAlpha varchar(6),
  AdviceNumber int,
  AlpahSeriesEntry smallint,
  MinIssueAmount money,
  MaxIssueAmount money,
  PreviousSoldDate datetime,
  PreviousPaidDate datetime,
  PreviousSoldSummation money,
  PreviousPaidSummation money,
  SoldDate datetime,
  PaidDate datetime,
  SoldSummation money,
  PaidSummation money,
  MaxAmountCashIssue money,
  MaxAmountCashWithdraw money,
  CommencementDate datetime,
  ProtectionNo int,
  HOOpeningBal money,
  HOClosingBal money,
  BalanceDate datetime,
  PRTFileName varchar(100),
  BrInstrIssueAmount money,
  AskInstruNoWhileEntry smallint,
  NoCorrectionAfterPrint smallint,
  PayAbleGLAcNo numeric(18,0),
  AllowIssueSameBranch smallint,
  AllowFewDetails smallint,
  PRIMARY KEY (BranchCode, Type, AccountCode)
)
GO

-- HO stock of DD/PO leaves, one row per series range (dDDPOStock: Auto = next auto number).
CREATE TABLE DDPOStock (
  Auto int NOT NULL PRIMARY KEY,
  DDPOInd smallint,
  Series varchar(6),
  StartingNo int,
  EndingNo int,
  Operator int,
  EntryDate datetime,
  Authorised smallint,
  Status smallint,
  Supervisor int,
  AuthoDate datetime,
  SeriesOver smallint
)
GO

-- Ranges sent from HO stock to a branch (dDDPOBranchStock).
CREATE TABLE DDPOBranchStock (
  Auto int NOT NULL PRIMARY KEY,
  BranchCode int,
  DDPOAuto int,
  DDPOInd smallint,
  Series varchar(6),
  StartingNo int,
  EndingNo int,
  DispatchOpr int,
  DispatchSpr int,
  DispatchEntryDate datetime,
  DispatchAuthoDate datetime,
  DispatchAuthorised smallint,
  ReceivedOpr int,
  ReceivedSpr int,
  ReceivedEntryDate datetime,
  ReceivedAuthoDate datetime,
  ReceivedAuthorised smallint,
  Status smallint,
  SeriesOver smallint
)
GO

-- Drafts paid (dDDPaid: where acno, alphacode, instrumentnumber).
CREATE TABLE DDPaid (
  Acno numeric(18,0) NOT NULL,
  AlphaCode varchar(6) NOT NULL,
  InstrumentNumber int NOT NULL,
  BranchCode int,
  Bank smallint,
  RemitBranchCode int,
  Amount money,
  PaidDate datetime,
  PRIMARY KEY (Acno, AlphaCode, InstrumentNumber)
)
GO

-- Electronic payments: the RTGS/NEFT parameters (one active row, Status 0; a save marks the old one 9),
-- the bank/IFSC master and the message log, as bRTGSParameter, bRTGSBankMaster and bRTGSNEFTMsgLog name them.
-- RTGSTime/NEFTTime hold one 'start-end' window per weekday, Sunday first, joined by ^ (bRTGSOutTransactions.IsValid).
CREATE TABLE RTGSParameter (
  Auto int IDENTITY(1,1) PRIMARY KEY,
  RTGSMinLimit float,
  OtherCustGLAcNo numeric(18,0),
  AllowRTGS bit,
  AllowNEFT bit,
  UpperTimeLimit int,
  ClassIIIExpRemDays int,
  AckReq bit,
  Operator int,
  EntryDate datetime,
  EntryNode int,
  Status int,
  RTGSTime varchar(100),
  NEFTTime varchar(100),
  ParentBankAcNo numeric(18,0),
  AllowRTGSOnHoliday smallint,
  AllowRTGSOverTimeLimit smallint,
  AllowNEFTOnHoliday smallint,
  AllowNEFTOverTimeLimit smallint
)
GO

CREATE TABLE RTGSBankMaster (
  BankCode varchar(11) NOT NULL PRIMARY KEY,
  BankName varchar(100),
  BranchName varchar(100),
  BankAddr varchar(255),
  AllowRTGS smallint,
  AllowNEFT smallint,
  Centre varchar(50),
  District varchar(50),
  State varchar(50),
  Contact1 varchar(50),
  Contact2 varchar(50),
  Contact3 varchar(50)
)
GO

CREATE TABLE RTGSNEFTMsgLog (
  Auto bigint NOT NULL PRIMARY KEY,
  TrnDate datetime,
  Type int,
  sourceType int,
  Message text
)
GO

-- Inward RTGS/NEFT rows of an imported file, as the web service (Service1.sSaveDailyTrn) and the upload
-- report read them: unposted rows (VoucherPosted 0) of a FileID are posted to UpdAcNo and flagged.
IF OBJECT_ID('RTGSNEFTInTrn') IS NULL
CREATE TABLE RTGSNEFTInTrn (
  Auto int IDENTITY(1,1) PRIMARY KEY,
  FileID int,
  FileBatchId varchar(30),
  TrnRefNo varchar(30),
  Acno varchar(35),
  UpdAcNo numeric(18,0),
  Name varchar(100),
  Amount money,
  SenderIFSC varchar(11),
  SenderName varchar(100),
  SenderDate datetime,
  SettlementDate datetime,
  TrnDate datetime,
  VoucherPosted smallint DEFAULT 0,
  TDBatchNumber int
)
GO

-- An account's holders of power of attorney, loan references and sureties, read with the whole account
-- (bAccounts.GetRecordAll, as the web service loads a loan account before splitting an inward credit).
IF OBJECT_ID('PowerOfAttorney') IS NULL
CREATE TABLE PowerOfAttorney (
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  Name varchar(100),
  Limit money,
  Designation varchar(50),
  ExpiryDate datetime,
  EffectiveDate datetime,
  Status smallint,
  PRIMARY KEY (BranchCode, Auto)
)
GO
IF OBJECT_ID('LoanReference') IS NULL
CREATE TABLE LoanReference (
  Auto int NOT NULL PRIMARY KEY,
  AcNo numeric(18,0),
  RefName varchar(100),
  BranchCode int,
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  City varchar(50),
  Pin varchar(10),
  Phone varchar(20),
  Fax varchar(20),
  Status smallint
)
GO
IF OBJECT_ID('SuretyMaster') IS NULL
CREATE TABLE SuretyMaster (
  Auto int NOT NULL PRIMARY KEY,
  CustNo int,
  Amount money
)
GO
IF OBJECT_ID('SuretyAccount') IS NULL
CREATE TABLE SuretyAccount (
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  SuretyCode int,
  Status smallint,
  PRIMARY KEY (BranchCode, Auto)
)
GO

-- Pay orders, one row per pay order voucher (bDailyTransactions writes it when the voucher is passed, keyed
-- on the voucher's Auto of its branch and date; dPayOrderTransactions reads by instrument number).
CREATE TABLE PayOrderTransactions (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Acno numeric(18,0),
  DebitAcno numeric(18,0),
  AlphaSeries varchar(6),
  InstrumentNumber int,
  AccountParticular varchar(100),
  Favouring varchar(100),
  Amount money,
  Commission money,
  CrossingMarking smallint,
  Operator int,
  Supervisor int,
  PaymentDate datetime,
  Status smallint,
  DuplicateAlpha varchar(6),
  DuplicateInstNo int,
  DuplicateDate datetime,
  ProtectionNumber int,
  InstrumentFrom numeric(18,0),
  RemmitterName varchar(100),
  CrDr smallint,
  AuthoSign1 int,
  AuthoSign2 int,
  PrintedStatus smallint,
  PaidOperator int,
  PaidSupervisor int,
  PaidByBranch int,
  CurrencyCode varchar(10),
  CurrencyRate decimal(15,6),
  CurrencyAmount money,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- Outward RTGS/NEFT transfers (RTGSOutTransactions, first made in 06_accounts.sql) as bRTGSOutTransactions
-- writes them: keyed by branch and the branch's reference number (it writes no Auto).
ALTER TABLE RTGSOutTransactions DROP COLUMN Auto
GO
ALTER TABLE RTGSOutTransactions ADD BranchRefNo bigint NOT NULL, Type smallint, UTRNO varchar(22), RefAcNo numeric(18,0),
  TrnDate datetime, ChequeNo int, ChequeAlpha varchar(6), ChequeDate datetime, Particulars1 varchar(100), Particulars2 varchar(100),
  Particulars3 varchar(100), Particulars4 varchar(100), RecBankCode varchar(11), BenfAcno varchar(35), BenfAcType smallint,
  ChargeCode varchar(10), ChargesNo smallint, ChargesAmt money, BenfDetails1 varchar(100), BenfDetails2 varchar(100),
  BenfDetails3 varchar(100), BenfDetails4 varchar(100), BankRemarks1 varchar(100), BankRemarks2 varchar(100),
  BankRemarks3 varchar(100), BankRemarks4 varchar(100), BankRemarks5 varchar(100), BankRemarks6 varchar(100),
  EntryOpr int, EntryNode int, EntryTime datetime, AuthoOpr int, AuthoNode int, AuthoTime datetime, MessageCreated smallint,
  MessageSent smallint, MessageSentTime datetime, MessageSentOpr int, DailyScrollID int, ValueDate datetime,
  CurrencyCode varchar(10), SenderDetails1 varchar(100), SenderDetails2 varchar(100), SenderDetails3 varchar(100),
  SenderDetails4 varchar(100), MessageType smallint, RelatedRef varchar(35), RTGSMsgType varchar(10), OrdAcType smallint,
  StatusDate datetime, Returned smallint, RetDate datetime, RetReason varchar(100), Approved smallint, Prevrefno bigint,
  SenderToRecInfo1 varchar(100), SenderToRecInfo2 varchar(100), SenderToRecInfo3 varchar(100), SenderToRecInfo4 varchar(100),
  SenderToRecInfo5 varchar(100), SenderToRecInfo6 varchar(100), ActualUTRNo varchar(22), PRIMARY KEY (BranchCode, BranchRefNo)
GO

-- RTGS/NEFT holidays and charge patterns by hour, as dRTGSOutTransactions.GetRTGSParameter reads them.
IF OBJECT_ID('RTGSHolidayMaster') IS NULL
CREATE TABLE RTGSHolidayMaster (
  Auto int IDENTITY(1,1) PRIMARY KEY,
  HolidayDate datetime,
  RTGSType smallint,
  Status smallint
)
GO
IF OBJECT_ID('RTGSChargesPattern') IS NULL
CREATE TABLE RTGSChargesPattern (
  Auto int IDENTITY(1,1) PRIMARY KEY,
  ChargesNo smallint,
  ChargeCode varchar(10),
  FromTime int,
  ToTime int,
  Status smallint
)
GO

-- ECS debit mandates on an account (bECSMANDATE; the server numbers Auto, MandateNo runs per account) and
-- the ECS debit rows of a client's file (bECSTransactions; Auto is max + 1).
CREATE TABLE ECSMandate (
  Auto int IDENTITY(1,1) PRIMARY KEY,
  BranchCode int,
  AcNo numeric(18,0),
  MandateNo smallint,
  EffectiveDate datetime,
  ValidUpTo datetime,
  LimitAmount money,
  UserNumber int,
  UserName varchar(100),
  PaymentType smallint,
  ChargesPattern int,
  ChargesAmt money,
  Remarks varchar(255),
  Opr smallint,
  Spr smallint,
  Authorised smallint,
  Status smallint,
  TotalAmtDr money,
  LastDrDate datetime,
  EntryNode smallint,
  AuthoNode smallint,
  ECSFreq smallint,
  ECSExecutionDate datetime,
  DelOpr smallint,
  DelSpr smallint,
  DelAuthorised smallint,
  DelDate datetime
)
GO
CREATE TABLE ECSTransactions (
  Auto int NOT NULL PRIMARY KEY,
  BranchCode int,
  AcNo numeric(18,0),
  ECSClientAuto int,
  SrNo int,
  ECSTrnDate datetime,
  ECSTransAmount money,
  IsCreditGiven tinyint,
  FileCreated tinyint,
  FileCreateDate datetime,
  Status int,
  Opr int,
  Spr int,
  Authorised tinyint,
  CRDr smallint,
  DepNo int
)
GO

-- Lost drafts and stopped pay orders, one row per remittance batch of the branch (bDraftLost; BatchNo from
-- BranchMaster.LastRemitTransNo, TrnIndicator the operation).
CREATE TABLE DraftLost (
  BranchCode int NOT NULL,
  BatchNo int NOT NULL,
  BranchName varchar(100),
  DDMTTT varchar(2),
  subTrCode varchar(5),
  DraftCode numeric(18,0),
  AlphaSeries varchar(6),
  InstrumentNumber int,
  IssueDate datetime,
  TransactionDate datetime,
  LostDate datetime,
  LostBranchCode int,
  Amount money,
  Favouring varchar(100),
  RefNo varchar(30),
  ProtectionNo int,
  NoOfPages smallint,
  DebitAcNo numeric(18,0),
  ChargesAmount money,
  SysChargesAmount money,
  ChgPattern varchar(20),
  ChgSubPattern varchar(20),
  ServiceTaxVoucherInfo varchar(1000),
  Remarks varchar(255),
  Remark1 varchar(255),
  Remark2 varchar(255),
  Operator int,
  Supervisor int,
  TrnIndicator smallint,
  Valid smallint,
  Status smallint,
  isLostDDAuthorised smallint,
  IsReversed smallint,
  IsReverseAuthorised smallint,
  ReversalDate datetime,
  ReversalOperator int,
  ReversalSupervisor int,
  ByBank_Party smallint,
  CashierAuto int,
  PRIMARY KEY (BranchCode, BatchNo)
)
GO

-- Draft and pay-order cancellations, revalidations and duplicates (dRemitTransaction, bRemitTransaction's
-- FillRs/FillProperties); one row per branch and remittance batch (BranchMaster.LastRemitTransNo).
-- Guarded: 26_dayend.sql holds a thin copy for the day end's pending checks.
IF OBJECT_ID('RemitTransaction') IS NULL
CREATE TABLE RemitTransaction (
  BranchCode int NOT NULL,
  BatchNo int NOT NULL,
  DDBC varchar(2),
  DraftCode numeric(18,0),
  NewDraftCode numeric(18,0),
  DraftCodeDesc varchar(100),
  InstrumentAlpha varchar(10),
  InstrumentNumber numeric(18,0),
  InstrumentDate datetime,
  InstrumentStatus smallint,
  NoOfPages smallint,
  TrnType smallint,
  Indicator smallint,
  Crossing smallint,
  Sign1 varchar(50),
  Sign2 varchar(50),
  DrSchNo varchar(10),
  CrSchNo varchar(10),
  TokenNo varchar(20),
  ChargeAmount money,
  ChargeDebitBy smallint,
  DebitAcno numeric(18,0),
  Particulars varchar(200),
  TrnDate datetime,
  Amount money,
  FromTable varchar(50),
  Operator int,
  Supervisor int,
  IsCancelAuthorised tinyint,
  IsRevalidationAuthorised tinyint,
  IsDuplicateAuthorised tinyint,
  IsLostAuthorised tinyint,
  LostBranchCode smallint,
  SysCalculatedCharges money,
  SysPattern varchar(20),
  SysSubPattern varchar(20),
  CurrencyCode varchar(10),
  CurrencyRate float,
  CurrencyAmount money,
  CashierAuto int,
  PRIMARY KEY (BranchCode, BatchNo)
)
GO

-- Banks whose drafts the bank issues or pays as agent (bConstituentBank).
CREATE TABLE ConstituentBank (
  BankCode int NOT NULL, Acno numeric(18,0), Name varchar(100), Address1 varchar(100), Address2 varchar(100),
  Address3 varchar(100), City varchar(50), State varchar(50), Pin varchar(10), Phone1 varchar(50),
  Phone2 varchar(50), Fax varchar(20), Telex varchar(50), Telegraph varchar(50), Email varchar(100),
  AlphaCode varchar(20), CityCode smallint, RBIClgCode int, RBICode int, DDIssueBankLimit money,
  ChargesPatternNo int, GLAcNo numeric(18,0), DDPrint smallint, PrtName varchar(100), AdviceAlpha varchar(6),
  Status tinyint, Authorised tinyint, AdviceNo varchar(20), LastAdviceDate datetime, MinBal money,
  LimitOnSingleDDIssue money, LimitOnSingleDDPay money, OutwardBillsYN smallint, InwardBillsYN smallint,
  TTIssueYN smallint, TTPayYN smallint, LimitOnSingleTTIssue money, LimitOnSingleTTPay money, TTChargesPattern int,
  CommRecPLAc numeric(18,0), CommPayPLAc numeric(18,0), ExchangeRecPLAc numeric(18,0), ExchangePayPLAc numeric(18,0),
  PanToCashAmount money, ProtectionNoYN smallint, BrwiseLimitChkYN smallint, Supervisor int,
  AuthorisationDate datetime, Operator int, DDPrintFile varchar(50), DDAsciiFile varchar(50), IsNodal tinyint,
  PayableAtPar smallint, InstrumentAlpha varchar(6), InstrumentNo varchar(50), DDBCPrintReq smallint,
  ApexBankCode int, IsMas tinyint, PRIMARY KEY (BankCode)
)
GO
-- Branches of a constituent bank (bConstituentBranch).
CREATE TABLE ConstituentBranch (
  CBCode int NOT NULL, CBrCode int NOT NULL, Name varchar(100), Address1 varchar(100), Acno numeric(18,0),
  Address2 varchar(100), Address3 varchar(100), City varchar(50), State varchar(50), Pin varchar(10),
  Phone1 varchar(50), Phone2 varchar(50), Fax varchar(20), Telex varchar(50), Telegraph varchar(50),
  Email varchar(100), AlphaCode varchar(20), CityCode int, RBIClgCode int, RBICode int, InstrumentAlpha varchar(6),
  InstrumentNo varchar(50), AdviceAlpha varchar(6), AdviceNo varchar(20), CommencementDate datetime, Status smallint,
  Supervisor int, Authorised smallint, AuthorisationDate datetime, Operator int, IsMas tinyint, KeyNo int,
  MasCode int, PRIMARY KEY (CBCode, CBrCode)
)
GO
-- External (bulk credit) files taken in (dExternalFileHdr).
CREATE TABLE ExternalFileHdr (
  Auto int NOT NULL, BranchCode int, FileName varchar(200), ImportDate datetime, TotalRecords int,
  TotalCreditAmt money, TotalDebitAmt money, Operator int, Supervisor int, TerminalID int, Authorised smallint,
  Status smallint, ContraAcno numeric(18,0), TDBatchNumber int, PRIMARY KEY (Auto)
)
GO
-- ECS entries refused when a file was taken in (bECSRBIINVALIDTRANS); Auto is numbered by the
-- server (the code leaves it empty on a new row).
CREATE TABLE ECSRBIINVALIDTRANS (
  Auto int IDENTITY(1,1) NOT NULL, ECSFileAuto int, ECSTransDate datetime, ECSTransCode smallint, ECSTransAmount money,
  LedgerNo varchar(20), DestAcHolder varchar(50), DestAcType int, DestAcno varchar(30), DestSortCode varchar(20),
  UserNumber numeric(18,0), UserName varchar(100), UserDebit varchar(50), ItemSeqNo varchar(20),
  CheckSum varchar(50), UserShortName varchar(100), Status smallint, Authorised smallint, Operator int,
  Supervisor int, Reason varchar(100), BranchCode int, Indicator smallint, PRIMARY KEY (Auto)
)
GO
-- The entries of an external file (dExternalFileDtl).
CREATE TABLE ExternalFileDtl (
  ExtFileHdrAuto int NOT NULL, Srno int NOT NULL, BranchCode int, Acno numeric(18,0), ValueDate datetime,
  Amount money, RefNo varchar(30), PartyName varchar(100), Particulars varchar(200), LocationID varchar(20),
  CurrencyCode varchar(10), ImportDate datetime, Authorised smallint, Status smallint, Operator int, Supervisor int,
  ParticularLoc varchar(100), TDBatchNumber int, PRIMARY KEY (ExtFileHdrAuto, Srno)
)
GO
-- Users of a constituent bank (dConstituentUsers).
CREATE TABLE ConstituentUsers (
  BankCode int NOT NULL, UserID varchar(20) NOT NULL, Name varchar(100), Operator int, Supervisor int,
  Authorised smallint, Status smallint, Sign image, Photo image, PRIMARY KEY (BankCode, UserID)
)
GO
-- ECS mandates of a client (dECSClientMaster).
CREATE TABLE ECSClientMaster (
  Auto int NOT NULL, BranchCode int, Acno numeric(18,0), UserNumber numeric(18,0), ECSTransAmount money,
  ECSFirstTrnDate datetime, ECSTotalInst int, LedgerNo varchar(20), UserName varchar(100), UserDebit varchar(50),
  DestAcType int, DestAcno varchar(30), DestSortCode varchar(20), DestAcHolder varchar(50), Status smallint,
  Authorised smallint, Operator int, Supervisor int, PRIMARY KEY (Auto)
)
GO
-- ECS return reasons.
CREATE TABLE ECSReturnReason (
  Code int NOT NULL, Descr varchar(100), PRIMARY KEY (Code)
)
GO
-- ECS files taken in from the clearing house (bECSRBIFileHdr); Auto is numbered by the server
-- (the code leaves it empty on a new row).
CREATE TABLE ECSRBIFileHDR (
  Auto int IDENTITY(1,1) NOT NULL, ClgBranchCode int, FileName varchar(200), ECSTransDate datetime, FileImportDate datetime,
  TotalRecords int, TotalAmount money, IsFileMerged smallint, Status smallint, Authorised smallint, Operator int,
  Supervisor int, BranchCode int, PRIMARY KEY (Auto)
)
GO
-- Draft stock per branch (dDDStock).
CREATE TABLE DDStock (
  BranchCode int NOT NULL, Startingnumber int NOT NULL, Bank smallint, StartingAlphaCode varchar(6), EndingAlphaCode varchar(6),
  EndingNumber int, Year smallint, PRIMARY KEY (BranchCode, Startingnumber)
)
GO
-- Drafts paid and not yet authorised (the draft pick list leaves them out).
CREATE TABLE ddpaidunauthorised (
  BranchCode int, InstrumentAlpha varchar(6), InstrumentNumber int
)
GO
-- The entries of an ECS file taken in (bECSRBIFileDtl, every column its FillRs writes); Auto is numbered by the
-- server (the code leaves it empty on a new row), the key the modify saves by. markECSAuthorised writes
-- Supervisor, EntryGenerated, Reason (an ECSReturnReason code) and ReturnCharge.
CREATE TABLE ECSRBIFileDtl (
  Auto int IDENTITY(1,1) NOT NULL, ECSFileAuto int, ECSTransDate datetime, ECSTransCode smallint, ECSTransAmount money,
  LedgerNo varchar(20), DestAcHolder varchar(100), DestAcType int, DestAcno numeric(18,0), DestSortCode varchar(20),
  UserNumber numeric(18,0), UserName varchar(100), UserDebit varchar(50), ItemSeqNo varchar(20), CheckSum varchar(50),
  UserShortName varchar(100), Status smallint, Authorised smallint, Operator int, Supervisor int, EntryGenerated smallint,
  Reason int, InvalidAcno varchar(30), BranchCode int, ReturnCharge money, PRIMARY KEY (Auto)
)
GO
-- ECS entries of sub-member banks (dInwardClearingFile numbers Auto).
CREATE TABLE ECSRBIFileDtlSubMember (
  Auto int NOT NULL, ECSTransDate datetime, ECSTransCode smallint, PRIMARY KEY (Auto)
)
GO

-- Reasons an RTGS/NEFT message is returned (dRTGSOutTransactions lists Status 1 ones).
CREATE TABLE MessageReason (
  CodeNo smallint NOT NULL,
  Reason varchar(200),
  Status smallint,
  PRIMARY KEY (CodeNo)
)
GO
-- Imported bank/IFSC list before dRTGSBankMaster copies it into RTGSBankMaster.
CREATE TABLE RTGSBankMasterMain (
  Auto int,
  BankCode varchar(11),
  BankName varchar(100),
  BranchName varchar(100),
  BankAddr varchar(255),
  AllowRTGS smallint,
  AllowNEFT smallint,
  Centre varchar(50),
  District varchar(50),
  State varchar(50),
  Contact1 varchar(50),
  Contact2 varchar(50),
  Contact3 varchar(50)
)
GO
-- Inward RTGS/NEFT files taken in (report on RTGSNEFTInTrn by FileId).
CREATE TABLE RTGSNEFTInFileDetails (
  Auto int NOT NULL,
  FileName varchar(255),
  ImpDate datetime,
  TotalRec int,
  ProcessedBy int,
  PRIMARY KEY (Auto)
)
GO
-- Pay orders marked for release (dPickList leaves them out of the list).
CREATE TABLE PayOrderReleaseMarking (
  BranchCode int,
  TrnDate datetime,
  InstrumentNumber int
)
GO
-- Pay orders issued in a batch out of cash received to a GL head (dTrnMultiplePayOrder), numbered by AutoNo.
CREATE TABLE TrnMultiplePayOrders (
  AutoNo int NOT NULL,
  BatchAuto int,
  DailyAuto int,
  TrnDate datetime,
  BranchCode int,
  POAcNo numeric(18,0),
  Favouring varchar(100),
  RemitterName varchar(100),
  Amount money,
  Commission money,
  Exchange money,
  SubTrcode varchar(10),
  isforconstituentBank smallint,
  remConstituentBankCode int,
  remconstituentbranchcode int,
  rembranchcode int,
  DDPODailyAuto int,
  Opr int,
  EntryNode int,
  Spr int,
  AuthoNode int,
  Status smallint,
  PRIMARY KEY (AutoNo)
)
GO
-- Western Union money transfers paid or sent (bWesternUnionTrn), numbered by Auto.
CREATE TABLE WesternUnionTrn (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  AcNo numeric(18,0),
  CrDr int,
  Amount money,
  Particulars varchar(255),
  RefDailyAuto int,
  RefCashierAuto int,
  IWNO varchar(30),
  OWNO varchar(30),
  MCTNNO varchar(30),
  RemmiterName varchar(100),
  BenfName varchar(100),
  Opr int,
  Spr int,
  Authorised int,
  Status int,
  VoucherBrCode int,
  IDDocType varchar(50),
  IDRefNo varchar(50),
  IDProof smallint,
  BenfCode int,
  PRIMARY KEY (Auto)
)
GO
-- File types and sizes allowed for upload per process (dFileUploadValidationControl inserts by position).
CREATE TABLE ValidExtension (
  ProcessType smallint,
  Extension varchar(20),
  Size int
)
GO
-- Parties an account may pay or be paid by through an external file (bThirdPartyMapping), numbered by Auto.
CREATE TABLE ThirdPartyMapping (
  Auto int NOT NULL,
  Acno numeric(18,0),
  PartyName varchar(100),
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Beneficiaries of travellers' cheques (bTCBeneficiaryMaster), by code.
CREATE TABLE TCBeneficiaryMaster (
  BranchCode int,
  Code int NOT NULL,
  Title varchar(20),
  FirstName varchar(100),
  MiddleName varchar(100),
  LastName varchar(100),
  FatherName varchar(100),
  GrandFatherName varchar(100),
  Sex varchar(10),
  Nationality int,
  Passportno varchar(30),
  PassportIssuePlace varchar(50),
  PassportIssueDate datetime,
  PassportExpiryDate datetime,
  EmployerName varchar(100),
  ResAddress1 varchar(255),
  ResAddress2 varchar(255),
  ResAddress3 varchar(255),
  ResCity varchar(50),
  ResCityCode int,
  ResPhone1 varchar(30),
  ResPhone2 varchar(30),
  OffPhone1 varchar(30),
  OffPhone2 varchar(30),
  CellPhone varchar(30),
  Fax varchar(30),
  Email varchar(100),
  Status int,
  Opr int,
  PRIMARY KEY (Code)
)
GO
-- Signature, photograph and proofs of a travellers' cheque beneficiary (bTCBeneficiarySignatures), numbered by AutoNo.
CREATE TABLE TCBeneficiarySignatures (
  AutoNo int NOT NULL,
  BeneficiaryCode int,
  Sign image,
  Photo image,
  Proof1 image,
  Proof2 image,
  ThumbTextFIR text,
  status smallint,
  Authorised smallint,
  PrevAutoNo int,
  PRIMARY KEY (AutoNo)
)
GO

-- Corrections of a remittance's favouring or constituent branch (bHistoryOfRemitCorr / dHistoryOfRemitCorr).
CREATE TABLE HistoryOfRemitCorr (
  AutoNo int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  TrnDate datetime,
  Acno numeric(18,0),
  SubTrCode varchar(20),
  InstAlpha varchar(20),
  InstNo int,
  POTrnAuto int,
  TrnRemDetAuto int,
  OldFavouring varchar(100),
  NewFavouring varchar(100),
  OldRemConstituentBranchCode int,
  NewRemConstituentBranchCode int,
  EntryDate datetime,
  EntryNode int,
  EntryOpr int,
  AuthoDate datetime,
  AuthoNode int,
  AuthoOpr int,
  Authorised int,
  Status int,
  PRIMARY KEY (AutoNo)
)
GO
-- Checks run on a file uploaded for processing (ECS/RTGS and other imports), per process type, and
-- each file's result (dFileUploadValidationControl).
CREATE TABLE FileCheckingParameter (
  ProcessType int NOT NULL,
  FileAccessChecking smallint,
  VirusChecking smallint,
  ExtensionChecking smallint,
  SizeChecking smallint,
  DuplicateChecking smallint,
  ArchivePath varchar(200),
  PRIMARY KEY (ProcessType)
)
GO
CREATE TABLE FileControlHistory (
  SrNo int IDENTITY(1,1) NOT NULL,
  UploadDate datetime,
  FileName varchar(200),
  FileHash varchar(100),
  ProcessType int,
  IsFileAccessChecking smallint,
  IsVirusInfected smallint,
  IsDeleted smallint,
  IsExtensionCheckingFailed smallint,
  IsDuplicate smallint,
  IsSizeCheckingFailed smallint,
  IsProcessed smallint,
  ArchivalPath varchar(200),
  PassingLevel int,
  UserId int,
  IpAddress varchar(50),
  Status int,
  AppServerName varchar(100),
  RefNo varchar(50),
  PRIMARY KEY (SrNo)
)
GO
-- Payee names kept per branch for drafts and cheques (bInstrumentFavouring / dInstrumentFavouring).
CREATE TABLE InstrumentFavouring (
  Auto int NOT NULL,
  BranchCode int,
  InstrumentType int,
  Favouring varchar(100),
  TrnDate datetime,
  Operator int,
  Status int,
  PRIMARY KEY (Auto)
)
GO
-- Receiving banks (BIC) and return types of foreign remittances, read for the RTGS charge
-- patterns (dRTGSChargesPattern).
CREATE TABLE FPayeeBank (
  BICCode varchar(20) NOT NULL,
  Name varchar(100),
  Address varchar(200),
  AuthoInd smallint,
  PRIMARY KEY (BICCode)
)
GO
CREATE TABLE FRReturnMaster (
  RReturnCode varchar(10) NOT NULL,
  Description varchar(100),
  PRIMARY KEY (RReturnCode)
)
GO
