-- Cards and delivery channels: debit-card requests, the card bureau's responses, the cards
-- issued and their account access, delivery-channel rights per account and the bank-wide (HO) rights,
-- channel logins per customer, internet-banking users and their transaction limits. Plain SQL Server
-- DDL; columns and types as the card and channel classes (007 bCustomerCard*.vb, bDeliveryChannelRights,
-- bDelCnlHoRights, bCustomerDelChnls, bIBUserMaster, bIBTrnLmtMaster) read and write them. Batches are
-- split on lines holding just GO.

-- Card requests (bCustomerCardRequest); dCustomerCardRequest numbers Auto.
CREATE TABLE CustomerCardRequest (
  Auto int NOT NULL,
  BranchCode int,
  CustNo int,
  AcNo numeric(20,0),
  RecordDate datetime,
  InstitutionNumber bigint,
  EmbossLine1 varchar(100),
  EmbossLine2 varchar(100),
  IDNumber float,
  BirthPlace varchar(100),
  ClientLanguage int,
  EmploymentStatus int,
  ServiceContactID int,
  ConditionSet int,
  ClientLimit money,
  LimitCurrency int,
  SettlementMethod int,
  ClientLevel int,
  BillingLevel int,
  ParentApllNumber float,
  ContractReference varchar(100),
  InstitutionAccountOfficer varchar(100),
  ProviderAccountOfficer varchar(100),
  CardNumber numeric(20,0),
  ExpiryDate datetime,
  NewCardNumber numeric(20,0),
  NewExpiryDate datetime,
  Charge varchar(100),
  CardProdStatus int,
  NewEmbossName varchar(100),
  Operator int,
  EntryTime datetime,
  EntryNode int,
  Authorised smallint,
  Supervisor int,
  AuthorisedTime datetime,
  AuthoNode int,
  Status smallint,
  ResponseAuto int,
  ChannelID int,
  CardCategory smallint,
  MotherMaidenName varchar(100),
  ResidentStatus int,
  CompanyName varchar(100),
  Occupation int,
  TimeWithEmployer int,
  Income int,
  DateOfApplication datetime,
  Memo varchar(100),
  OtherAdr1 varchar(100),
  OtherAdr2 varchar(100),
  OtherAdr3 varchar(100),
  OtherAdr4 varchar(100),
  OtherAdr5 varchar(100),
  OtherPostCode varchar(100),
  OtherClientCity varchar(100),
  OtherEmail varchar(100),
  IsSupplementReq smallint,
  SupplementName varchar(100),
  SupplementRelation int,
  SupplementEmbossLine1 varchar(100),
  SupplementEmbossLine2 varchar(100),
  FreezeAmt money,
  AcNo2 numeric(20,0),
  AcNo3 numeric(20,0),
  AcNo4 numeric(20,0),
  AcNo5 numeric(20,0),
  AcNo6 numeric(20,0),
  PRIMARY KEY (Auto)
)
GO
-- The card bureau's answers (bCustomerCardResponse); passing one issues the card.
CREATE TABLE CustomerCardResponse (
  Auto int NOT NULL,
  RecordDate datetime,
  AccountNumber numeric(20,0),
  BankAcNo numeric(20,0),
  CardNumber numeric(20,0),
  LastName varchar(100),
  FirstName varchar(100),
  EmbossLine1 varchar(100),
  ExpiryDate datetime,
  CardStatus int,
  InstitutionNumber bigint,
  CardEvent int,
  ParentClientNo float,
  ContractReference varchar(100),
  IDNumber float,
  EventTime datetime,
  Filler varchar(100),
  DrivingLicence varchar(100),
  Operator int,
  EntryTime datetime,
  EntryNode int,
  Authorised smallint,
  Supervisor int,
  AuthorisedTime datetime,
  AuthoNode int,
  Status smallint,
  AcNo numeric(20,0),
  PRIMARY KEY (Auto)
)
GO
-- Cards issued, one row a card and account (bCustomerCards); other areas read it too.
IF OBJECT_ID('CustomerCards') IS NULL
CREATE TABLE CustomerCards (
  ReqAuto int,
  BranchCode int,
  CustNo int,
  AcNo numeric(20,0) NOT NULL,
  ReqRecordDate datetime,
  InstitutionNumber bigint,
  EmbossLine1 varchar(100),
  EmbossLine2 varchar(100),
  BirthPlace varchar(100),
  ClientLanguage int,
  EmploymentStatus int,
  ServiceContactID int,
  ConditionSet int,
  ClientLimit money,
  LimitCurrency int,
  SettlementMethod int,
  ClientLevel int,
  BillingLevel int,
  ParentApllNumber float,
  ContractReference varchar(100),
  InstitutionAccountOfficer varchar(100),
  ProviderAccountOfficer varchar(100),
  CardNumber numeric(20,0) NOT NULL,
  ExpiryDate datetime,
  CardProdStatus int,
  ReqOperator int,
  ReqEntryTime datetime,
  ReqEntryNode int,
  ReqAuthorised smallint,
  ReqSupervisor int,
  ReqAuthorisedTime datetime,
  ReqAuthoNode int,
  ReqStatus smallint,
  RespAuto int,
  RespRecordDate datetime,
  RespAccountNumber numeric(20,0),
  RespEmbossLine1 varchar(100),
  RespCardStatus int,
  RespCardEvent int,
  RespParentClientNo float,
  RespEventTime datetime,
  RespFiller varchar(100),
  RespOperator int,
  RespEntryTime datetime,
  RespEntryNode int,
  RespAuthorised smallint,
  RespSupervisor int,
  RespAuthorisedTime datetime,
  RespAuthoNode int,
  RespStatus smallint,
  CardCategory smallint,
  PRIMARY KEY (CardNumber, AcNo)
)
GO
-- Accounts a card reaches (bCustomerCardAccess).
CREATE TABLE CustomerCardAccess (
  Auto int NOT NULL,
  BranchCode int,
  RecordDate datetime,
  CardNumber numeric(20,0),
  AcNo numeric(20,0),
  NewAccount float,
  OARType varchar(100),
  Withdrawals varchar(100),
  Deposits varchar(100),
  Inquiries varchar(100),
  PaymentsTo varchar(100),
  PaymentsFrom varchar(100),
  TransfersTo varchar(100),
  TransfersFrom varchar(100),
  Purchases varchar(100),
  ThirdPartyPaymt varchar(100),
  AccountLevel varchar(100),
  AccountType varchar(100),
  AccountDescr varchar(100),
  EventCode int,
  Filler varchar(100),
  Operator int,
  EntryNode int,
  Entrytime datetime,
  Status smallint,
  Authorised smallint,
  Supervisor int,
  AuthoNode int,
  Authorisetime datetime,
  NewCardReqAuto int,
  PRIMARY KEY (Auto)
)
GO
-- Channel rights, levels and limits per account (bDeliveryChannelRights).
CREATE TABLE DeliveryChannelRights (
  CustNo int,
  AcNo numeric(20,0) NOT NULL,
  TouchScreen smallint,
  CallCentre smallint,
  eBanking smallint,
  RAT smallint,
  TeleBanking smallint,
  MobileBanking smallint,
  POS smallint,
  ATM smallint,
  Trn2GroupAcs smallint,
  Trn2GroupLimit money,
  Trn2GroupLevel smallint,
  Trn2OtherAcs smallint,
  Trn2OtherLimit money,
  Trn2OtherLevel smallint,
  Trn2UtililtyAcs smallint,
  Trn2UtililtyLimit money,
  Trn2UtililtyLevel smallint,
  Trn2GovtAcs smallint,
  Trn2GovtLimit money,
  Trn2GovtLevel smallint,
  Trn2RDAcs smallint,
  Trn2RDLimit money,
  Trn2RDLevel smallint,
  Trn2FDAcs smallint,
  Trn2FDLimit money,
  Trn2FDLevel smallint,
  TDIntTransfer smallint,
  TDIntTransferLevel smallint,
  TDRenew smallint,
  TDRenewLevel smallint,
  DDIssue smallint,
  DDIssueLimit money,
  DDIssueLevel smallint,
  LockerRent smallint,
  LockerRentLevel smallint,
  StopPayment smallint,
  StopPaymentLevel smallint,
  ChqIssue smallint,
  ChqIssueLevel smallint,
  PartyStmt smallint,
  PartyStmtLevel smallint,
  FileDownLoad smallint,
  FileDownLoadLevel smallint,
  FileUpload smallint,
  FileUploadLevel smallint,
  PRIMARY KEY (AcNo)
)
GO
-- The bank-wide channel rights (bDelCnlHoRights): one row, read without a key; Code numbered by the server.
CREATE TABLE DelCnlHORights (
  Code int IDENTITY(1,1) NOT NULL,
  TouchScreen smallint,
  CallCentre smallint,
  eBanking smallint,
  RAT smallint,
  TeleBanking smallint,
  MobileBanking smallint,
  POS smallint,
  ATM smallint,
  Trn2GroupAcs smallint,
  Trn2GroupLimit money,
  Trn2GroupLevel smallint,
  Trn2OtherAcs smallint,
  Trn2OtherLimit money,
  Trn2OtherLevel smallint,
  Trn2UtililtyAcs smallint,
  Trn2UtililtyLimit money,
  Trn2UtililtyLevel smallint,
  Trn2GovtAcs smallint,
  Trn2GovtLimit money,
  Trn2GovtLevel smallint,
  Trn2RDAcs smallint,
  Trn2RDLimit money,
  Trn2RDLevel smallint,
  Trn2FDAcs smallint,
  Trn2FDLimit money,
  Trn2FDLevel smallint,
  TDIntTransfer smallint,
  TDIntTransferLevel smallint,
  TDRenew smallint,
  TDRenewLevel smallint,
  DDIssue smallint,
  DDIssueLimit money,
  DDIssueLevel smallint,
  LockerRent smallint,
  LockerRentLevel smallint,
  StopPayment smallint,
  StopPaymentLevel smallint,
  ChqIssue smallint,
  ChqIssueLevel smallint,
  PartyStmt smallint,
  PartyStmtLevel smallint,
  FileDownLoad smallint,
  FileDownLoadLevel smallint,
  FileUpload smallint,
  FileUploadLevel smallint,
  PRIMARY KEY (Code)
)
GO
-- Channel logins per customer, three levels (bCustomerDelChnls).
CREATE TABLE CustomerDelChnls (
  Code int NOT NULL,
  ActivationDate datetime,
  Level1 varchar(100),
  Password1 varchar(100),
  AccessDate1 datetime,
  Level2 varchar(100),
  Password2 varchar(100),
  AccessDate2 datetime,
  Level3 varchar(100),
  Password3 varchar(100),
  AccessDate3 datetime,
  PRIMARY KEY (Code)
)
GO
-- Internet-banking users (bIBUserMaster).
CREATE TABLE IBUserMaster (
  AcNo numeric(20,0),
  BranchCode varchar(100),
  FName varchar(100),
  LName varchar(100),
  Name varchar(100),
  AlphaUserId varchar(100),
  NumUserId float,
  UserId varchar(100) NOT NULL,
  CustId float,
  RunningCustId float,
  House varchar(100),
  Street varchar(100),
  Area varchar(100),
  City varchar(100),
  State varchar(100),
  PinCode varchar(100),
  Mobile varchar(100),
  Email varchar(100),
  IsPinChange varchar(100),
  UsrType varchar(100),
  IsActive varchar(100),
  PrimUser varchar(100),
  EntryOperator int,
  AuthOperator int,
  IsPinGenerated smallint,
  IsPinPrinted smallint,
  NoofTimesPinPrinted smallint,
  Status smallint,
  LastLogin varchar(100),
  EntryDateTime datetime,
  AuthDateTime datetime,
  Authorised smallint,
  PinGeneratedOpr int,
  PinGeneratedDateTime datetime,
  PinPrintedOpr int,
  PinPrintedDateTime datetime,
  MName varchar(100),
  Pin varchar(100),
  IsTPinChange varchar(100),
  IsTPinGenerated int,
  TPinGeneratedOpr bigint,
  TPinGeneratedDateTime datetime,
  IsTPinPrinted int,
  NoofTimesTPinPrinted int,
  TPinPrintedOpr bigint,
  TPinPrintedDateTime datetime,
  TPin varchar(100),
  OldTPin varchar(100),
  EmailPwdRequired smallint,
  IsTPin2Change varchar(100),
  IsTPin2Generated int,
  TPin2GeneratedOpr bigint,
  TPin2GeneratedDateTime datetime,
  IsTPin2Printed int,
  NoofTimesTPin2Printed int,
  TPin2PrintedOpr bigint,
  TPin2PrintedDateTime datetime,
  TPin2 varchar(100),
  OldTPin2 varchar(100),
  IsMobPinChange smallint,
  IsMobPinGenerated smallint,
  MobPinGeneratedOpr int,
  MobPinGeneratedDateTime datetime,
  IsMobPinPrinted smallint,
  NoofTimesMobPinPrinted int,
  MobPinPrintedOpr int,
  MobPinPrintedDateTime datetime,
  MobPin varchar(100),
  MobOldPin varchar(100),
  IsMobTPinChange smallint,
  IsMobTPinGenerated smallint,
  MobTPinGeneratedOpr int,
  MobTPinGeneratedDateTime datetime,
  IsMobTPinPrinted smallint,
  NoofTimesMobTPinPrinted int,
  MobTPinPrintedOpr int,
  MobTPinPrintedDateTime datetime,
  MobTPin varchar(100),
  MobOldTPin varchar(100),
  IsMobTPin2Change smallint,
  IsMobTPin2Generated smallint,
  MobTPin2GeneratedOpr int,
  MobTPin2GeneratedDateTime datetime,
  IsMobTPin2Printed smallint,
  NoofTimesMobTPin2Printed int,
  MobTPin2PrintedOpr int,
  MobTPin2PrintedDateTime datetime,
  MobTPin2 varchar(100),
  MobOldTPin2 varchar(100),
  CellProviderId smallint,
  SMSPwdRequired smallint,
  ThumbTextFIR varchar(100),
  ThumbImpressionReq smallint,
  ImageCaptchaReq smallint,
  DueDate datetime,
  SecurityQuestionReq smallint,
  VerifiedImageCode int,
  VerifiedImageText varchar(100),
  AddressType smallint,
  OldUserId varchar(100),
  OldPIN varchar(100),
  PRIMARY KEY (UserId)
)
GO
-- Internet-banking limits per user and account (bIBTrnLmtMaster).
CREATE TABLE IBTrnLmtMaster (
  UserId varchar(100) NOT NULL,
  AcNo varchar(20) NOT NULL,
  TrnLimit1 money,
  DayLimit1 money,
  MonthLimit1 money,
  TrnLimit2 money,
  DayLimit2 money,
  MonthLimit2 money,
  TrnLimit3 money,
  DayLimit3 money,
  MonthLimit3 money,
  TrnLimit4 money,
  DayLimit4 money,
  MonthLimit4 money,
  TrnLimit5 money,
  DayLimit5 money,
  MonthLimit5 money,
  TrnLimit6 money,
  DayLimit6 money,
  MonthLimit6 money,
  TrnLimit7 money,
  DayLimit7 money,
  MonthLimit7 money,
  TrnLimit8 money,
  DayLimit8 money,
  MonthLimit8 money,
  TrnLimit9 money,
  DayLimit9 money,
  MonthLimit9 money,
  TrnLimit10 money,
  DayLimit10 money,
  MonthLimit10 money,
  PRIMARY KEY (UserId, AcNo)
)
GO

-- ATMs: their addresses (dATMMaster) and their cash GL head per currency and SMS settings (bATMDetails).
IF OBJECT_ID('ATMMaster') IS NULL
CREATE TABLE ATMMaster (
  ATMId varchar(20) NOT NULL,
  Name varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  City varchar(50),
  State varchar(50),
  Pin varchar(10),
  CityCode int,
  PRIMARY KEY (ATMId)
)
GO
IF OBJECT_ID('ATMDetails') IS NULL
CREATE TABLE ATMDetails (
  ATMID varchar(20) NOT NULL,
  CurrencyType varchar(10) NOT NULL,
  BranchCode int,
  UserID int,
  GLACNO numeric(18,0),
  SMSReqCodeList varchar(255),
  SMSRespAddress varchar(255),
  PRIMARY KEY (ATMID, CurrencyType)
)
GO
-- Fields of the switch message of an ATM transaction (clsReport4 joins TrnAudit on Auto).
IF OBJECT_ID('ATMSwitchMsgDetails') IS NULL
CREATE TABLE ATMSwitchMsgDetails (
  Auto int NOT NULL,
  Field15 varchar(50),
  Field32 varchar(50),
  Field49 varchar(50),
  PRIMARY KEY (Auto)
)
GO

-- Card transactions read from a card switch file (dCardTrnDetailFile).
CREATE TABLE CardTrnDetailFile (
  AutoNo int NOT NULL, HeaderAutoNo int, ClientBranch varchar(20), CounterBankAccount int, InstitutionNumber bigint,
  AccountNumber numeric(20,0), RecordDate datetime, TransactionSlip int, AuthorizationNo int,
  CardNumber numeric(20,0), TransactionDate datetime, DB_Cr_Indicator int, MerchantName varchar(100),
  MerchantCity varchar(50), MerchantCountry varchar(20), TransactionType int, TransactionClass int, TransactionCategory int,
  TransactionSource int, TRansactionAmount money, TransactionCurrency int, AccountingAmount money,
  AccountCurrency int, ScrollID int, TDBatchNumber int, TrnDate datetime, Status smallint, Supervisor int,
  AuthoNode int, AuthorisedTime datetime, Remarks varchar(255), IsProcessed smallint, ProcessDate datetime,
  ProcessBy int, Processtime datetime, ProcessNode int, AuditAuto int, PRIMARY KEY (AutoNo)
)
GO
-- Code tables of the card request file (dCustomerCardRequest).
CREATE TABLE CustomerCardTables (
  Description varchar(100), TableCode smallint, Code int, TableName varchar(50), CBSTableName varchar(100),
  CBSFieldName varchar(100), CBSTableCode int
)
GO
-- Card switch files taken in (dCardTrnHeaderFile).
CREATE TABLE CardTrnHeaderFile (
  AutoNo int NOT NULL, FileLabel varchar(50), SequenceNumber int, NoOfTransactions int, RecordDate datetime,
  Identifier varchar(50), TotalAmount money, TrnDate datetime, FileName varchar(200), EntryOpr int,
  EntryTime datetime, EntryNode int, FileCategory smallint, PRIMARY KEY (AutoNo)
)
GO
-- Card types per language.
CREATE TABLE CardType (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- A customer's cards (dCustomerCardMaster).
CREATE TABLE CustomerCardMaster (
  CustNo int NOT NULL, Code smallint NOT NULL, BranchCode int, CardNature smallint, CardType smallint,
  BankType smallint, CardNumber varchar(20), CardIssueDate datetime, CardExpiryDate datetime, CreditLimit money,
  CashLimit money, Operator int, Supervisor int, Authorised smallint, Status smallint, UserDeptWiseAutho smallint, PRIMARY KEY (CustNo, Code)
)
GO
-- Card request files made (dCustomerCardReqFiles).
CREATE TABLE CustomerCardReqFiles (
  Auto int NOT NULL, CardCategory smallint, RequestType smallint, CreatedFileName varchar(100), FromCustNo int,
  ToCustNo int, FromDate datetime, ToDate datetime, FromRecNo int, ToRecNo int, CreationOpr int,
  CreationTime datetime, WorkingDate datetime, SequenceNo int, PRIMARY KEY (Auto)
)
GO
-- Internet and mobile banking limits (bCustNetBankLimits).
CREATE TABLE CustNetBankLimits (
  BaseType smallint NOT NULL, Description varchar(100) NOT NULL, CurrencyCode varchar(10) NOT NULL,
  DailyTrnLimit int, DailyAmountLimit money, MobDailyTrnLimit int, MobDailyAmountLimit money,
  WeeklyAmountLimit money, MonthlyAmountLimit money, YearlyAmountLimit money, MobWeeklyAmountLimit money,
  MobMonthlyAmountLimit money, MobYearlyAmountLimit money, PRIMARY KEY (BaseType, Description, CurrencyCode)
)
GO
-- Cards reported lost (dCustomerCardLostDetails); Auto is numbered by the server (the code sets it on Oracle only).
CREATE TABLE CustomerCardLostDetails (
  Auto int IDENTITY(1,1) NOT NULL, TrnDate datetime, CustNo int, BranchCode int, Acno numeric(18,0), CardNo numeric(20,0),
  PrimaryAddOn smallint, BasicCardNo numeric(20,0), VIPFlag smallint, OwnerCode smallint, StartDate datetime,
  ExpiryDate datetime, EmbossedName varchar(100), CardType smallint, ProductCode smallint, DeliveryDate datetime,
  LostDate datetime, LostReasion smallint, Particulars varchar(200), Operator int, EntryTime datetime, EntryNode int,
  Authorised smallint, Supervisor int, AuthorisedTime datetime, AuthoNode int, Status smallint, PRIMARY KEY (Auto)
)
GO
-- First activation dates of a customer's (AcNo 0) or an account's (CustNo 0) channels (dCustomerCards);
-- AutoNo is numbered by the server (the code sets it on Oracle only).
CREATE TABLE CustAlertActivationDetails (
  AutoNo bigint IDENTITY(1,1) NOT NULL, CustNo int, AcNo numeric(18,0), LastModifyOpr int, SelfModified smallint,
  PullSMSActDate datetime, MobileBankWAPActDate datetime, PushSMSActDate datetime, KioskActDate datetime,
  NetBankingActDate datetime, PRIMARY KEY (AutoNo)
)
GO

-- Card BIN series and their settlement accounts (dMasters, saved by BIN series).
CREATE TABLE MasterCardAccounts (
  BinSeries varchar(8) NOT NULL,
  CurrencyCode varchar(10),
  AccountCode numeric(18,0),
  ProductName varchar(100),
  CardType smallint,
  PRIMARY KEY (BinSeries)
)
GO
-- Mobile banking users by customer (bMBUserMaster).
CREATE TABLE MBUserMaster (
  CustID int NOT NULL,
  Pin varchar(100),
  IsPinGenerated smallint,
  IsPinPrinted smallint,
  NoofTimesPinPrinted smallint,
  NoofTimesPinChanged smallint,
  Status smallint,
  Authorised smallint,
  PinGeneratedOpr int,
  PinGeneratedDateTime datetime,
  PinPrintedOpr int,
  PinPrintedDateTime datetime,
  PinChangeDateTime datetime,
  GroupTrfAllow smallint,
  ThirdPartyTrfAllow smallint,
  UtilityPayAllow smallint,
  PRIMARY KEY (CustID)
)
GO
-- SMS banking requests and replies (bMobileLog, numbered by Auto).
CREATE TABLE MobileLog (
  Auto int NOT NULL,
  StartDate datetime,
  AcNo numeric(18,0),
  MobileNo varchar(20),
  SMSRec varchar(500),
  SMSSend varchar(500),
  EndDate datetime,
  Status smallint,
  Balance money,
  ProviderID smallint,
  PRIMARY KEY (Auto)
)
GO
-- Which messages of an SMS request went to which customer account (dMobileLog).
CREATE TABLE MobileLogDetails (
  AutoNo int NOT NULL,
  MobileLogAuto int,
  CustNo int,
  AcNo numeric(18,0),
  MobileNo varchar(20),
  SentStatus smallint,
  PRIMARY KEY (AutoNo)
)
GO
-- Mobile banking registrations by mobile number (bMobile).
CREATE TABLE MBMaster (
  MobileNo varchar(20) NOT NULL,
  PrimaryAcNo numeric(18,0),
  SecondaryAcNo1 numeric(18,0),
  SecondaryAcNo2 numeric(18,0),
  SecondaryAcNo3 numeric(18,0),
  SecondaryAcNo4 numeric(18,0),
  SecondaryAcNo5 numeric(18,0),
  ActivationDate datetime,
  ActivationRemarks varchar(255),
  DeActivationDate datetime,
  DeActivationRemarks varchar(255),
  Status smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  EntryTime datetime,
  EntryNode int,
  AuthorisationTime datetime,
  AuthorisationNode int,
  PRIMARY KEY (MobileNo)
)
GO
-- ATM/POS switch transactions audited against the vouchers (bTrnAudit), keyed by audit serial and message type.
CREATE TABLE TrnAudit (
  TrnDate datetime,
  Auto int,
  AuditSrNo numeric(18,0) NOT NULL,
  Status int,
  BusinessDate datetime,
  OurAcType int,
  OurAcNo numeric(18,0),
  Acno varchar(35),
  CrDr varchar(5),
  Amount money,
  Code int,
  ChannelName varchar(50),
  TerminalType varchar(20),
  Descr varchar(255),
  CardNo varchar(30),
  ActionCode int,
  MsgIDCode int NOT NULL,
  TrnOption int,
  RetrievalRefNo varchar(50),
  CardTrnFileAuto int,
  TrnMode smallint,
  PRIMARY KEY (AuditSrNo, MsgIDCode)
)
GO
-- Bills paid through the delivery channels (dTrnDABSBillPayment), found by UniqueID.
CREATE TABLE TrnDABSBillPayment (
  auto int,
  UniqueID numeric(18,0),
  TrnDate datetime,
  TDBatchNumber int,
  ScrollID int,
  DebitAcNo numeric(18,0),
  CreditAcno numeric(18,0),
  Amount money,
  Particulars varchar(255),
  PaymentRefNo varchar(50),
  CustomerName varchar(100),
  Opr varchar(20),
  EntryTime datetime
)
GO
-- Transfers through the financial-inclusion agents' devices (dTrnFinInc; the server numbers Auto), found by UTN and agent.
CREATE TABLE TrnFinInc (
  Auto int IDENTITY(1,1) NOT NULL,
  TrnDate datetime,
  UTN numeric(18,0),
  AgentCode int,
  DeviceId varchar(50),
  TDBatchNumber int,
  ScrollId int,
  Amount money,
  OrgCRDR tinyint,
  OrgUser int,
  EntryTime datetime,
  Status tinyint,
  PRIMARY KEY (Auto)
)
GO
-- Mobile and other service charges paid through the channels (dTrnMobileCharge).
CREATE TABLE TrnServices (
  UniqueID numeric(18,0),
  TrnDate datetime,
  TDBatchNumber int,
  ScrollID int,
  DebitAcNo numeric(18,0),
  CreditAcno numeric(18,0),
  Amount money,
  Particulars varchar(255),
  RefNo varchar(50),
  Opr varchar(20),
  ServiceType varchar(20),
  CompanyType varchar(20),
  CustomerName varchar(100)
)
GO
-- Tickets booked through the channels (dTrnTicketBook).
CREATE TABLE TrnTicketBook (
  UniqueBookID numeric(18,0),
  TrnDate datetime,
  TDBatchNumber int,
  ScrollID int,
  DebitAcNo numeric(18,0),
  CreditAcno numeric(18,0),
  Amount money,
  Particulars varchar(255),
  BookingRefNo varchar(50),
  CustomerName varchar(100),
  BookingOpr varchar(20),
  EntryTime datetime
)
GO
-- DTH recharges paid through internet banking (dTrnIBPayments), one row a voucher.
CREATE TABLE TrnDTHRecharge (
  DailiyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  TDBatchNumber int,
  DebitAcNo numeric(18,0),
  CreditAcno numeric(18,0),
  Amount money,
  Particulars varchar(255),
  RefNo varchar(50),
  ProviderId int,
  ProviderName varchar(100),
  entrytime datetime,
  PRIMARY KEY (DailiyAuto, TrnDate, BranchCode)
)
GO
-- Bills paid through internet banking (dTrnIBPayments), one row a voucher.
CREATE TABLE TrnIBBillPresentmentPay (
  DailiyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  CompanyCode varchar(20),
  ServiceNumber varchar(50),
  BillNumber varchar(50),
  PRIMARY KEY (DailiyAuto, TrnDate, BranchCode)
)
GO
-- Insurance premiums paid through internet banking (dTrnIBPayments), one row a voucher.
CREATE TABLE TrnIBInsuPremiumPayment (
  DailiyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  InsuCompanyCode varchar(20),
  PolicyNo varchar(50),
  PRIMARY KEY (DailiyAuto, TrnDate, BranchCode)
)
GO
-- Donations to a pilgrim place paid through internet banking (dTrnIBPayments), one row a voucher.
CREATE TABLE TrnIBPilgrimDonation (
  DailiyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  PilgrimCode varchar(20),
  NameoftheDonor varchar(100),
  AddressOfDonor varchar(255),
  TelephoneNo varchar(30),
  EmailId varchar(100),
  TypeofDonation smallint,
  PRIMARY KEY (DailiyAuto, TrnDate, BranchCode)
)
GO
-- Students' fees paid through internet banking (dTrnIBPayments), one row a voucher.
CREATE TABLE TrnIBStudentFeesPay (
  DailiyAuto int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  InstitutionCode varchar(20),
  StudentRegNo varchar(50),
  StudentDOB datetime,
  PRIMARY KEY (DailiyAuto, TrnDate, BranchCode)
)
GO

-- Internet-banking activations entered for a customer, waiting to be passed (dUsers).
CREATE TABLE IBUserActivationEntry (
  Auto int IDENTITY(1,1) NOT NULL,
  Custno int,
  FinalString varchar(500),
  PrefUserid varchar(50),
  Operator int,
  CustEmailId varchar(100),
  TransEmailId varchar(100),
  EmailPwdReq smallint,
  MobileNumber varchar(20),
  CellProviderId smallint,
  SMSPwdReq smallint,
  BranchCode int,
  EBankingAllowed smallint,
  ThumbImpressionReq smallint,
  SecurityQuestionReq smallint,
  ImageCaptchaReq smallint,
  AddressType varchar(20),
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Internet-banking menu rights of a user on an account (dIBMenuRights).
CREATE TABLE IBMenuRights (
  UserId varchar(50) NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  AccessRights varchar(100),
  PRIMARY KEY (UserId, AcNo)
)
GO
-- Credit cards issued through the mobile (GPRS) channel (dGPRSCreditCardMaster).
CREATE TABLE GPRSCreditCardMaster (
  Auto int NOT NULL,
  BranchCode int,
  CustNo int,
  CardNumber varchar(20),
  CardType smallint,
  Currency varchar(5),
  EmbossLine1 varchar(100),
  BirthPlace varchar(100),
  ActivationDate datetime,
  ExpiryDate datetime,
  CreditLimit money,
  CashLimit money,
  AvailableCreditLimit money,
  AvailableCashLimit money,
  BilledAmount money,
  MinimumAmountDue money,
  PaymentDueDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Financial-inclusion cards of daily-deposit accounts, exported to the card maker and their numbers
-- imported back; a lost card's number moved to FiCardLostDetails (dCustomer).
CREATE TABLE FICardDetails (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  CardNo numeric(18,0),
  Exported smallint,
  ExportBy int,
  ExpDate datetime,
  ImpBy int,
  ImpDate datetime,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE FiCardLostDetails (
  Auto int IDENTITY(1,1) NOT NULL,
  RefAuto int,
  AcNo numeric(18,0),
  CardNo numeric(18,0),
  LostDate datetime,
  LostRemark varchar(200),
  LostBy int,
  ReValidDate datetime,
  ReValidRemark varchar(200),
  ReValidBy int,
  PRIMARY KEY (Auto)
)
GO
-- Nominee changes asked for through internet banking, waiting to be taken up (dNominees).
CREATE TABLE IBNominees (
  IBAuto int IDENTITY(1,1) NOT NULL,
  NomineeAuto int,
  BranchCode int,
  Acno numeric(18,0),
  Name varchar(100),
  RelationCode smallint,
  BirthDate datetime,
  NomineeNo smallint,
  Percentage decimal(9,4),
  Status smallint,
  ReqRecDate datetime,
  ReqStatus smallint,
  ReqSupervisor int,
  ReqProcessTime datetime,
  PRIMARY KEY (IBAuto)
)
GO
-- Internet/mobile banking PINs generated and printed for a customer (dIBUserMaster, dMBUserMaster).
CREATE TABLE IBPinGenerateHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  PinType varchar(10),
  CustId int,
  UserID varchar(50),
  OldPin varchar(100),
  NewPin varchar(100),
  GenerateTime datetime,
  WorkingDate datetime,
  Oprerator int,
  TerminalID int,
  ClientIP varchar(50),
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE IBPinPrintHistory (
  Auto int IDENTITY(1,1) NOT NULL,
  PinType varchar(10),
  CustId int,
  UserID varchar(50),
  PrintTime datetime,
  WorkingDate datetime,
  Oprerator int,
  TerminalID int,
  ClientIP varchar(50),
  PRIMARY KEY (Auto)
)
GO
-- Payments to and purchases on a mobile-channel credit card (dTrnIBPayments, dGPRSCreditCardTrn).
CREATE TABLE GPRSCreditCardTrn (
  Auto int NOT NULL,
  CardNumber varchar(20),
  TrnDate datetime,
  CrDr smallint,
  Amount money,
  DebitAcNo numeric(18,0),
  POSNO varchar(20),
  Particulars varchar(200),
  Scrollid int,
  Billed smallint,
  PRIMARY KEY (Auto)
)
GO
-- Transfers made through internet banking, leg by leg (dIBUserMaster reads them for its reports).
CREATE TABLE IBTrnLog (
  TrnDate datetime,
  TScrollId int,
  Acno numeric(18,0),
  CrDr varchar(2),
  Amount money,
  CurrencyCode varchar(10),
  Particulars varchar(200),
  ModuleType smallint,
  Status smallint
)
GO
-- Payees offered through internet banking, each with the GL head paid into: bill-pay companies, fee
-- institutes, insurance companies, pilgrimage operators, third-party product companies and their
-- schemes (dTrnIBPayments; statistics code tables of dStatistics).
CREATE TABLE IBBillPayCompanyMaster (
  Code smallint NOT NULL,
  CompanyName varchar(100),
  GLAccountNo numeric(18,0),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE IBFeesPayInstituteMaster (
  Code smallint NOT NULL,
  InstitutionName varchar(100),
  GLAccountNo numeric(18,0),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE IBInsuranceCompanyMaster (
  Code smallint NOT NULL,
  CompanyName varchar(100),
  GLAccountNo numeric(18,0),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE IBPilgrimMaster (
  Code smallint NOT NULL,
  PilgrimName varchar(100),
  GLAccountNo numeric(18,0),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE IBTPPCompanyMaster (
  Code smallint NOT NULL,
  CompanyName varchar(100),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE IBTPPScheme (
  CompanyCode smallint NOT NULL,
  ProductCode varchar(20) NOT NULL,
  ProductName varchar(100),
  ProductType smallint,
  UnitAmount money,
  UnitCurrency varchar(10),
  PeriodMonths int,
  PRIMARY KEY (CompanyCode, ProductCode)
)
GO
-- Internet-banking sessions open now (customers', administrators') and the log-ins behind them
-- (dIBUserMaster lists the users logged in).
CREATE TABLE IBLoginDetails (
  UniqueId varchar(100) NOT NULL,
  UserId varchar(50),
  IpAddress varchar(50),
  LogIn datetime,
  LogOut datetime,
  PRIMARY KEY (UniqueId)
)
GO
CREATE TABLE IBCurrentSessions (
  UniqueId varchar(100) NOT NULL,
  UserId varchar(50),
  PRIMARY KEY (UniqueId)
)
GO
CREATE TABLE IBAdminCurrentSessions (
  UniqueId varchar(100) NOT NULL,
  AdminUserId varchar(50),
  PRIMARY KEY (UniqueId)
)
GO
-- Tax payees an internet-banking user has registered (dTaxLocation).
CREATE TABLE IBTaxPayee (
  Code int NOT NULL,
  UserId varchar(50) NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  IsActive smallint,
  Status smallint,
  PRIMARY KEY (Code, UserId, AcNo)
)
GO
-- A mobile-channel customer's saved payees (bGPRSFavourites / dGPRSFavourites).
CREATE TABLE GPRSFavourites (
  Code int NOT NULL,
  CustId int,
  FunctionId int,
  CreditAcNo numeric(18,0),
  RecBankCode varchar(20),
  Particulars varchar(200),
  EntryTime datetime,
  PRIMARY KEY (Code)
)
GO
-- Customers' enquiries sent by SMS, taken up by the branches of their city (dCashDepoScrollMst;
-- clsReportHO lists them).
CREATE TABLE GeneralEnquriyMessage (
  Auto int IDENTITY(1,1) NOT NULL,
  CustId int,
  CityName varchar(50),
  IsProcessed smallint,
  ProcessDate datetime,
  ProcessBy int,
  ProcessTime datetime,
  ProcessNode int,
  ProcessRemarks varchar(200),
  PRIMARY KEY (Auto)
)
GO
-- Delivery channel parameters: the GL accounts, crossing, schedule type and commission patterns of drafts and
-- pay orders the channels issue, one row (bDelChnlParameters saves it through UpdateDataTable;
-- ClsReportHO.ShowDeliveryChallan lists it).
IF OBJECT_ID('DelChnlParameters') IS NULL
CREATE TABLE DelChnlParameters (
  Auto int NOT NULL,
  DDIssuAcno numeric(18,0),
  DDCrossing smallint,
  DDSchdType varchar(20),
  DDCommPattern smallint,
  POIssuAcNo numeric(18,0),
  POCrossing smallint,
  POCommPattern smallint,
  PRIMARY KEY (Auto)
)
GO
