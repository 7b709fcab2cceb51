-- Organisation masters: bank parameters, branches, calendar and holidays, cities, states,
-- regions, region dates, running numbers, table lists, change history, currency.
-- Plain SQL Server DDL; columns and types as the data classes (008 d*.vb, DataCommon*.vb) and the
-- business classes (007 b*.vb) read and write them. Batches are split on lines holding just GO.
-- A primary key on every table that DataCommon.UpdateDataTable saves (SqlCommandBuilder needs one);
-- IDENTITY where the code leaves Auto at 0 on insert and lets the server number it.

-- Bank-wide settings: one row, read with SELECT TOP 1 * (dBankParameters.GetRecord) and saved
-- through UpdateDataTable. The code names no key; BankNature is fixed per bank.
CREATE TABLE BankParameters (
  YearEndDate datetime,
  QuarterEndingDate datetime,
  HalfYearEndingDate datetime,
  SIChgRecAcno numeric(18,0),
  Chqpg1 smallint,
  Chqpg2 smallint,
  Chqpg3 smallint,
  Chqpg4 smallint,
  Chqpg5 smallint,
  DrBalanceTransferToGL smallint,
  LapseBCTransferToHO smallint,
  NoOfDayForFdToSbTransfer smallint,
  LastBalTransferDate datetime,
  NextBalTransferDate datetime,
  IBRPrinting smallint,
  ScheduleAsperTable smallint,
  IBITAsperTable smallint,
  GenerateCOTTrn smallint,
  SIMinimumCharges money,
  InwardClgRetGLAc numeric(18,0),
  BillsRecvGLAc numeric(18,0),
  ClearingType1GLAc numeric(18,0),
  ClearingType2GLAc numeric(18,0),
  ClearingType3GLAc numeric(18,0),
  ClearingType4GLAc numeric(18,0),
  ClearingType5GLAc numeric(18,0),
  ClearingType6GLAc numeric(18,0),
  HomeClgGLAc numeric(18,0),
  ReturnChgPLAc numeric(18,0),
  HOGLAc numeric(18,0),
  TDCashLimit money,
  LoanRepPattern varchar(20),
  WorkingDate datetime,
  TotalLimitForSanction money,
  PenalCapRate decimal(9,4),
  SystemLock smallint,
  MutipleCreditGLAcForClg numeric(18,0),
  FDStockInventoryInd smallint,
  PANCashAmount money,
  PANNoRequired smallint,
  SeniorCitizenAge smallint,
  PLRAutoPick tinyint,
  abbglaccount numeric(18,0),
  DBBackupPath varchar(255),
  PLInitYearEndGLAcno numeric(18,0),
  DraftInitYearEndGLAcno numeric(18,0),
  BaseCurrency varchar(10),
  TellerGLAcEntryReqd smallint,
  CustGuaranteeLineReqd smallint,
  EbankingPinDuration int,
  SIPriority varchar(50),
  CustomerKYC smallint,
  ShowSecondDate smallint,
  IsTransactionImageRequired smallint,
  CustAditionalInfo smallint,
  BrReqdForHOChqStkIssue smallint,
  BankNature smallint NOT NULL,
  CustAuthoNotReq smallint,
  CustCrLine tinyint,
  OnlineVoucherPrint tinyint,
  DPChkRenewal tinyint,
  ECSMandateReq tinyint,
  AllowTrnWithoutChqNo smallint,
  TellerLimitmaintenance tinyint,
  EmptyCashier tinyint,
  VaultMaintenanceReqd tinyint,
  UserMaxLoginAttempts smallint,
  OtherDepInTDCashLimit tinyint,
  showplintrialbalance tinyint,
  npaonline tinyint,
  InwClgMultipleAcInvalid tinyint,
  AllowCashDepCharge tinyint,
  ExcludeChgVchForMinBalChg tinyint,
  MinBalChgOnDebitOnly tinyint,
  MinBalOnDayBegin tinyint,
  SIExecuteOn tinyint,
  LimitGracePeriod int,
  UseReportServer smallint,
  NotDispIntProVch smallint,
  UseMobileServer smallint,
  AllowInCompleteTrfBatch smallint,
  CalcNPAAcTypeWise tinyint,
  DoNotReverseDeletedChqBook smallint,
  CrPatternCompWithCust smallint,
  RTGSInterfaceBranch int,
  CustLimit money,
  SecurePer decimal(9,4),
  UnSecurePer decimal(9,4),
  NPAIntvoucherNotReq tinyint,
  AcTypeWisechg smallint,
  ChequeAlphaRequired smallint,
  DormantNotAllowed smallint,
  CustDocumentCheck smallint,
  NotDispLimitExp tinyint,
  TreasuryDayEndApplicable smallint,
  TreasurySystemLock smallint,
  ForexDayEndApplicable smallint,
  ForexSystemLock smallint,
  CAMSDayEndApplicable smallint,
  CAMSSystemLock smallint,
  InsuranceDayEndApplicable smallint,
  InsuranceSystemLock smallint,
  ECSFromServiceBr smallint,
  ISMASLive tinyint,
  SigWithCust smallint,
  photosignsizelmt int,
  ValidateBlackListedCust smallint,
  GLPLCashTranDivertReq smallint,
  ScheduleNoAsPerMaster smallint,
  directAcOpen smallint,
  NotUpdMinBalOnChqIss smallint,
  CheckBalForPendChrg smallint,
  AckForTelToTelTrf smallint,
  DualAuthoReq tinyint,
  DualAuthoReqFORGLPLTRF smallint,
  StaticTerminals smallint,
  ALLOWSBForRDPost smallint,
  chqValidPeriod smallint,
  UserDisabPeriod smallint,
  AMLOnline smallint,
  DualauthoReqForSuspTrn tinyint,
  ChangeRiskCategory smallint,
  ChqpgList varchar(100),
  DEAlert smallint,
  DEStatus smallint,
  FirstMthTrnLastTrnDate datetime,
  FirstMthTrnTableName varchar(50),
  OfflineMode smallint,
  SelfBankIBBCode smallint,
  PRIMARY KEY (BankNature)
)
GO

-- Branches: dBranchMaster.GetRecord reads SELECT * ... where code = n; saved through UpdateDataTable.
CREATE TABLE BranchMaster (
  Code int NOT NULL,
  Name varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  City varchar(50),
  StateCode varchar(10),
  State varchar(50),
  Pin varchar(10),
  Phone1 varchar(50),
  Phone2 varchar(50),
  Fax varchar(50),
  Telex varchar(50),
  TelGraph varchar(50),
  email varchar(100),
  IP varchar(50),
  Port varchar(50),
  DDProtectionNo int,
  MTProtection int,
  TTProtection int,
  AdviceNo int,
  COTCredit int,
  COTDebit int,
  DDLimit money,
  AlphaCode varchar(10),
  RegionCode int,
  CityCode int,
  BranchGrade varchar(10),
  RBIClearingCode int,
  MICRStatusCode int,
  Holiday int,
  TimeSting varchar(50),
  ClearingZone int,
  WorkingDate datetime,
  LastTrnDate datetime,
  SystemLock int,
  Terminals int,
  VoucherNumber int,
  MaxSlipWithdraw money,
  ChequeBookStock int,
  NomineeNo int,
  GLAcForHoFloppy int,
  CodeForHoFloppy varchar(50),
  CashierWindowOption int,
  BalanceTransferHO int,
  Ind7IntPrintingFormat int,
  PassBookPrintingFormat int,
  MislaForFriday int,
  TellerLimit money,
  MISBranchCode varchar(50),
  MaintainanceMode int,
  BrWiseClgApplicable int,
  BankCodeDuringClg int,
  SingleChqSlipTotalEntry int,
  InwardClgWithChqNo int,
  FloppyForOutwardClg int,
  ClgFloppyBrCode int,
  HomeClgHODrSchdNo int,
  LocalClgSchFormat int,
  HomeClgSchFormat int,
  ClgPresentationDate datetime,
  SameDayClgPosting int,
  ClgPosting int,
  MICRFloppyBankCode int,
  TrnInLot int,
  FloppyForInwardClg int,
  OutWdHomeClgSubTrCode varchar(50),
  OutWdHomeClgBrCode varchar(50),
  ClgApplNoForHVClg int,
  HighValueClgAmount money,
  OutWdClgRecordAppend int,
  NotAvailLocalClearing smallint,
  RTGSType int,
  ClassIIIExpDate datetime,
  BICCode varchar(50),
  SelfBankClg int,
  SelfBranchClg int,
  MICR int,
  CrClgChqRetPerc decimal(9,4),
  CrClgChqRetMinAmt money,
  CrClgChqRetMaxAmt money,
  LastRemitTransNo numeric(18,0),
  BrType smallint,
  CoreBankingStatus int,
  WANConnected smallint,
  BrServerStatus int,
  RouterIP varchar(50),
  HODesignatedStatus smallint,
  CanExecuteDayEnd int,
  ParentBranch int,
  CanIssueDD int,
  DDCanBeIssueOn int,
  HaveOnSiteATM int,
  CanIssuePO int,
  POCanBeIssueOn int,
  AllowDueDateChange tinyint,
  IsVATApplicable tinyint,
  allowpostingatho smallint,
  allowpostingatbranch smallint,
  NumberofChqsInOnePage int,
  DBBackupPath varchar(255),
  CurrencyCode varchar(10),
  TokenInputReqd int,
  BaseCCyForOthCCy varchar(10),
  BaseCCyGLAcnoForOthCCy numeric(18,0),
  BSRCode varchar(50),
  FIUCode varchar(50),
  CurrencyWiseAutho smallint,
  UserDeptWiseAutho smallint,
  InstrDetEntByTeller smallint,
  LastDenoTallyDate datetime,
  LastChqNo int,
  ServiceBranchCode int,
  MasCode int,
  KeyNo int,
  ClosingTime datetime,
  DualAuthoBrCode int,
  NodalBrType tinyint,
  NodalBrParentcode int,
  AuditFreq smallint,
  LastAuditDate datetime,
  ListerId smallint,
  MaxTransferBatchTrn int,
  BranchType smallint,
  SMSReqCodeList varchar(255),
  SMSRespAddress varchar(100),
  MICRForDisp varchar(50),
  FPDBId varchar(50),
  PRIMARY KEY (Code)
)
GO

-- Holidays per branch (dCalender: GetRecord by BranchCode/HolidayCode/HolidayDate, GetRecordByHolidayDate).
CREATE TABLE Calender (
  BranchCode int NOT NULL,
  HolidayCode smallint NOT NULL,
  HolidayDate datetime NOT NULL,
  HolidayType smallint,
  PRIMARY KEY (BranchCode, HolidayCode, HolidayDate)
)
GO
-- Holiday kinds (bHoliday; dCalender.CheckAndInsertWeeklyHolidayCode adds code 999).
CREATE TABLE Holiday (
  Code smallint NOT NULL,
  Description varchar(50),
  Multiple smallint,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE Cities (
  Code smallint NOT NULL,
  Name varchar(100),
  State smallint,
  Region smallint,
  RefDistCode smallint,
  TeleBankPh1 varchar(50),
  TeleBankPh2 varchar(50),
  TeleBankPh3 varchar(50),
  TeleBankPh4 varchar(50),
  TeleBankPh5 varchar(50),
  MobileBankPh1 varchar(50),
  MobileBankPh2 varchar(50),
  MobileBankPh3 varchar(50),
  MobileBankPh4 varchar(50),
  MobileBankPh5 varchar(50),
  ChqReqDesgBr int,
  DDIssuDesgBr int,
  ClgType1Lotsize smallint,
  ClgType2Lotsize smallint,
  ClgType3Lotsize smallint,
  ClgType4Lotsize smallint,
  ClgType5Lotsize smallint,
  ClgType6Lotsize smallint,
  HOClearingGLAc numeric(18,0),
  ClearingGLAc numeric(18,0),
  BrClgGLAcForServBr numeric(18,0),
  IndBrClgGLAcForServBr numeric(18,0),
  RBIClgGLAc numeric(18,0),
  ClearingSuspenseGLAc numeric(18,0),
  ServiceBrGLAc numeric(18,0),
  InstrAllowedInClgType1 smallint,
  InstrAllowedInClgType2 smallint,
  InstrAllowedInClgType3 smallint,
  InstrAllowedInClgType4 smallint,
  InstrAllowedInClgType5 smallint,
  InstrAllowedInClgType6 smallint,
  NodalBranchCode int,
  PostingByServiceBr smallint,
  CreditByServiceBr smallint,
  InwardClgByServiceBr smallint,
  SelfBankCode smallint,
  PinCode int,
  StdCode varchar(10),
  ECSGLAcNo numeric(18,0),
  ECSSuspenseGLAc numeric(18,0),
  ECSReturnChgPL numeric(18,0),
  SkipServiceGLVoucher smallint,
  NameLocal varchar(100),
  InwardClgReturnGLAc numeric(18,0),
  ECSDrRetGLAccount numeric(18,0),
  HOBranchCode int,
  MICRFileName varchar(100),
  MICRRetFileName varchar(100),
  OutwardClgReturnGLAc numeric(18,0),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE States (
  Code smallint NOT NULL,
  Name varchar(100),
  Countrycode int,
  NameLocal varchar(100),
  ShortName varchar(10),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE Regions (
  Code smallint NOT NULL,
  Name varchar(100),
  Zone smallint,
  PRIMARY KEY (Code)
)
GO
-- Regional calendar: DataCommon.GetRegionDateString reads regionDate where englishdate = date.
CREATE TABLE RegionDateMst (
  EnglishDate datetime NOT NULL,
  RegionDate varchar(10),
  RegionYear varchar(10),
  PRIMARY KEY (EnglishDate)
)
GO
-- Counters: dRunningNumbers.NextNumber reads the row by upper(trim(Name)), adds one to Value and
-- saves it through UpdateDataTable.
CREATE TABLE RunningNumbers (
  Name varchar(50) NOT NULL,
  Value numeric(18,0),
  InitialiseWhen varchar(20),
  PRIMARY KEY (Name)
)
GO
-- Per-branch counters: DataCommon.GetNextBranchRunningNo / AddNextBranchRunningNo / GetNextBatchNumber.
CREATE TABLE BranchRunningNumbers (
  BranchCode int NOT NULL,
  RunningNoCode varchar(20) NOT NULL,
  LastRunningNo int,
  PRIMARY KEY (BranchCode, RunningNoCode)
)
GO
-- Table catalogue as dChangeHistory.GenerateTableFieldsList creates it (code, TableName, type).
CREATE TABLE tableList (
  code smallint NOT NULL,
  TableName varchar(50),
  type char(1),
  PRIMARY KEY (code)
)
GO
-- Field catalogue; GenerateTableFieldsList fills it positionally in this column order.
CREATE TABLE TableAndFieldNames (
  TableNumber smallint NOT NULL,
  FieldNumber smallint NOT NULL,
  FieldName varchar(50),
  FieldType smallint,
  FieldDescription varchar(100),
  TableName varchar(50),
  TableType smallint,
  PRIMARY KEY (TableNumber, FieldNumber)
)
GO
-- Correction log: bChangeHistory.AddChanges / InsertUpdateRecord leave Auto to the server.
CREATE TABLE ChangeHistory (
  Auto bigint IDENTITY(1,1) NOT NULL,
  BranchCode int,
  BatchId int,
  TableCode smallint,
  FieldCode smallint,
  OldValue varchar(255),
  OldDesc varchar(255),
  NewValue varchar(255),
  NewDesc varchar(255),
  Acno numeric(18,0),
  DepositNumber int,
  CorrDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Node smallint,
  EffectiveDate datetime,
  FirstCode numeric(18,0),
  SecondCode numeric(18,0),
  AcProcess smallint,
  CorrSysDate datetime,
  NewRec smallint,
  AuthoNode int,
  AuthoDate datetime,
  VerifyBy int,
  VerifyStatus smallint,
  VerifyDate datetime,
  VerifyRemarks varchar(255),
  PRIMARY KEY (Auto)
)
GO
-- Currencies: dCurrency.GetRecord reads SELECT * where UPPER(code) = UPPER('INR'); the base
-- currency row has IsBaseCurrency = 1 and BankParameters.BaseCurrency names it.
CREATE TABLE Currency (
  InsurancePremiumPaybleGLAcno numeric(18,0),
  FrankingGLAcno numeric(18,0),
  MoneyExchangePoolAcNo numeric(18,0),
  ForexDealPoolAcNo numeric(18,0),
  TreasuryProfitLossAcNo numeric(18,0),
  RobberyGLAcNo numeric(18,0),
  RTGSInAcNo numeric(18,0),
  NumCode smallint,
  Name varchar(50),
  ShortName varchar(10),
  NotRate decimal(15,6),
  CableRate decimal(15,6),
  BuyingRate decimal(15,6),
  SellingRate decimal(15,6),
  InterestDays smallint,
  Operator smallint,
  Supervisor smallint,
  EntryDate datetime,
  AuthoDate datetime,
  Status smallint,
  GovtTrnGLAcno numeric(18,0),
  NostroGLAcno numeric(18,0),
  IsBaseCurrency smallint,
  RoundOff decimal(9,4),
  ForexRoundOff decimal(9,4),
  IsLive int,
  IncomeGLAcno numeric(18,0),
  CommissionPCT decimal(9,4),
  ApplCableRateDate datetime,
  ExchangeAcno numeric(18,0),
  TransferBuyingRate decimal(15,6),
  TransferSellingRate decimal(15,6),
  InitPLGLAcno numeric(18,0),
  PointerCommPLAcno numeric(18,0),
  RTGSOutAcNo numeric(18,0),
  AuctionGLAcNo numeric(18,0),
  TrnPurposeLimit money,
  ECSDepositGLAc numeric(18,0),
  MultiplePOIssueGLAcNo numeric(18,0),
  MultipleDDIssueGLAcNo numeric(18,0),
  CardGLAcNo numeric(18,0),
  realizedgainplac numeric(18,0),
  realizedlossplac numeric(18,0),
  unrealizedgainplac numeric(18,0),
  unrealizedlossplac numeric(18,0),
  AssetLiabilityRevGLAcNo numeric(18,0),
  AssetLiabilityRevPLAcNo numeric(18,0),
  IsVarianceApplicable smallint,
  CashBuyVariancePlus money,
  CashBuyVarianceMinus money,
  CashSellVariancePlus money,
  CashSellVarianceMinus money,
  TrfBuyVariancePlus money,
  TrfBuyVarianceMinus money,
  TrfSellVariancePlus money,
  TrfSellVarianceMinus money,
  NonMonetaryNostroGLAc numeric(18,0),
  DefTDRatePtn int,
  GLAcNoForRangeTB numeric(18,0),
  LCTRCutoffAmount money,
  Code varchar(10) NOT NULL,
  FracName varchar(50),
  IndexKey smallint,
  PRIMARY KEY (Code)
)
GO
-- Zones (dZones: Code from GetNextCodeNo, saved through UpdateDataTable); Regions.Zone names one.
CREATE TABLE Zones (
  Code smallint NOT NULL,
  Name varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Departments of a branch (dBranchDepartments: Code numbered per branch, max(Code) + 1).
CREATE TABLE BranchDepartments (
  Code int NOT NULL,
  BranchCode int NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, BranchCode)
)
GO
-- Program options (dOptionList; bUsers.AllowRun reads UserRights and TermRights by position).
CREATE TABLE OptionList (
  Code int NOT NULL,
  FunctionName varchar(100),
  MenuID smallint,
  SubMenuID smallint,
  UserRights varchar(50),
  TermRights varchar(50),
  ProgId int,
  AllowedByBank smallint,
  AllowOtherBranchDefault smallint,
  AllowOtherBranch smallint,
  AllowOfflineDefault smallint,
  AllowOffiline smallint,
  PRIMARY KEY (Code)
)
GO

-- Branch grades (bBranchGrade; GradeId numbered max + 1).
IF OBJECT_ID('BranchGrade') IS NULL
CREATE TABLE BranchGrade (
  GradeId int NOT NULL,
  GradeDesc varchar(100),
  PRIMARY KEY (GradeId)
)
GO
-- A branch's cash holding limits per currency (the cash position and day-end reports read them).
IF OBJECT_ID('BranchCashLimit') IS NULL
CREATE TABLE BranchCashLimit (
  BranchCode int NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  MinCashLimit money,
  MaxCashLimit money,
  ReqCash money,
  ReqBank money,
  PRIMARY KEY (BranchCode, CurrencyCode)
)
GO
-- A branch's transaction limits per currency, own and inter-branch, by cash, clearing and transfer
-- (bBranchTrnLimit).
IF OBJECT_ID('BranchTrnLimit') IS NULL
CREATE TABLE BranchTrnLimit (
  BranchCode int NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  CreditCash money,
  CreditClearing money,
  CreditTransfer money,
  DebitCash money,
  DebitClearing money,
  DebitTransfer money,
  IBCreditCash money,
  IBCreditClearing money,
  IBCreditTransfer money,
  IBDebitCash money,
  IBDebitClearing money,
  IBDebitTransfer money,
  PRIMARY KEY (BranchCode, CurrencyCode)
)
GO
-- Reminders to users or branches (bBankReminders; dBankReminders numbers Auto, BatchId groups a
-- message sent to many) and the bank's notices shown at login (BankInformations; Status 9 = removed).
IF OBJECT_ID('BankReminders') IS NULL
CREATE TABLE BankReminders (
  Auto int NOT NULL,
  BranchCode int,
  UserID int,
  ReminderType smallint,
  Message varchar(500),
  LevelID smallint,
  RemindDate datetime,
  RemindExpDate datetime,
  EntryDate datetime,
  EntryOpr varchar(20),
  EntryNode int,
  EntryIP varchar(50),
  Status smallint,
  BatchId int,
  RemoveOpr int,
  RemoveDateTime datetime,
  RemoveNode int,
  RemoveIP varchar(50),
  PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('BankInformations') IS NULL
CREATE TABLE BankInformations (
  AutoNo int IDENTITY(1,1) NOT NULL,
  IsLatestUpdate smallint,
  DisplayMessage varchar(1000),
  StartDate datetime,
  EndDate datetime,
  EntryDate datetime,
  EntryTime datetime,
  EntryOpr int,
  EntryNode int,
  EntryIP varchar(50),
  Status smallint,
  RemoveDate datetime,
  RemoveTime datetime,
  RemoveOpr int,
  RemoveNode int,
  RemoveIP varchar(50),
  PRIMARY KEY (AutoNo)
)
GO
-- Messages on a branch's bulletin board for a date (bBulletinBoard; Auto numbered per branch and date).
IF OBJECT_ID('BulletinBoard') IS NULL
CREATE TABLE BulletinBoard (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  Particulars varchar(500),
  NodeID int,
  UserID int,
  MessageID smallint,
  LevelID smallint,
  Counter smallint,
  MaxCount smallint,
  Expired smallint,
  ExpiryDate datetime,
  DailyAuto int,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- Countries per language (customer, CIBIL and report joins on Code and LangId).
CREATE TABLE Country (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), ShortCode varchar(10), PRIMARY KEY (Code, LangId)
)
GO
-- Controlling branches of each branch and their accounts (dControllingBranchMaster); Srno is numbered by the
-- server (the code sets it on Oracle only).
CREATE TABLE ControllingBranchMaster (
  Srno int IDENTITY(1,1) NOT NULL, BranchCode int, BranchName varchar(100), Acno numeric(18,0), IsAcAvailable int,
  ControllingBranchCode int, Status smallint, Opr smallint, EntryNode int, ControllingGroup smallint, PRIMARY KEY (Srno)
)
GO
-- Departments of an organisation (dDepartmentMaster).
CREATE TABLE DepartmentMaster (
  Code int NOT NULL, Descr varchar(100), OrgCode int, Status smallint, PRIMARY KEY (Code)
)
GO
-- External locations (bExternalLocation).
CREATE TABLE ExternalLocation (
  AlphaCode varchar(20) NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (AlphaCode, LangId)
)
GO
-- Districts per language (cities refer to them by RefDistCode).
CREATE TABLE District (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- Errors the program logs (dBankMaster inserts its values by position, in this order).
CREATE TABLE ErrorLog (
  BranchCode int, Errortype smallint, ClassName varchar(100), FunctionName varchar(100), ErrDesc varchar(2000),
  ClientIP varchar(50), UserCode int, AlphaCode varchar(20), EntryTime datetime, EntryDate datetime
)
GO
-- GL accounts counted for CRR (dAccounts).
CREATE TABLE CRRAcno (
  Acno numeric(18,0)
)
GO
-- Teller limits of a branch per currency (dCurrWiseBranchDtl).
CREATE TABLE CurrWiseBranchDtl (
  BranchCode int NOT NULL, CurrencyCode varchar(10) NOT NULL, MinTellerLimit money, MaxTellerLimit money,
  ReceivedGLACNO numeric(18,0), PRIMARY KEY (BranchCode, CurrencyCode)
)
GO

-- Statistics masters (bStatistics / dStatistics.TableName): one row per code and language; bStatistics
-- numbers Code and writes Descr and LangId, saved through UpdateDataTable.
-- Loan purposes (AccountCodes.Purpose); bStatistics writes no LangId for it, so Code alone is the key.
CREATE TABLE Purpose (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10),
  DisplayCode varchar(20),
  RegDescr varchar(100),
  RegDispCode varchar(20),
  StartCode smallint,
  EndCode smallint,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE Occupation (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
-- Relations of nominees, guardians and joint holders (bStatistics writes the two flags for it).
CREATE TABLE Relation (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  RelationWithMinor smallint,
  MultipleRelation smallint,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE Religion (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  ReligionCode smallint,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE ReFinance (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE RiskFactor (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE Referedby (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE RemarkTypes (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE ProfitSharingMst (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
-- Reject reasons (dStatistics reads them by Code alone; bStatistics still writes LangId).
CREATE TABLE RejectReasonMaster (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO
-- NRB codes an account carries (Accounts.NrbCode = ID; dNRBCode numbers ID).
CREATE TABLE NRBCodeMst (
  ID smallint NOT NULL,
  Code varchar(20),
  Descr varchar(100),
  LangId varchar(10),
  NPR tinyint,
  PRIMARY KEY (ID)
)
GO
-- Rate and charge patterns by type (bPatternMaster; PLRRate/RepoRate take Type 2 patterns); bStatistics
-- keeps them too, under Descr and LangId.
CREATE TABLE PatternMaster (
  Type smallint,
  Code smallint NOT NULL,
  Description varchar(100),
  Descr varchar(100),
  LangId varchar(10),
  PRIMARY KEY (Code)
)
GO
-- Organisations (bOrganizationMaster numbers Code).
CREATE TABLE OrganizationMaster (
  Code int NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Process locks (dBankParameters locks a branch's operation, dProcessLock lists and releases them);
-- ProcessLockAuto hands out their numbers through its identity.
CREATE TABLE ProcessLock (
  Auto bigint NOT NULL,
  BranchCode int,
  LockDate datetime,
  OperationCode int,
  OperationDesc varchar(200),
  LockType smallint,
  LockTime datetime,
  LockedBy int,
  Status smallint,
  UnlockTime datetime,
  UnlockType smallint,
  UnlockBy int,
  UnlockReason varchar(200),
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE ProcessLockAuto (
  Auto bigint IDENTITY(1,1) NOT NULL,
  PRIMARY KEY (Auto)
)
GO
-- Messages shown to users (MsgMstData; a message may run over several rows of one MsgNo).
CREATE TABLE MsgMst (
  MsgNo smallint,
  MsgDate datetime,
  MsgTitle varchar(100),
  MsgSubject varchar(500)
)
GO
-- Hamlets of the land-development bank's area (dLDB), one row per code and language.
CREATE TABLE Majhara (
  Code smallint NOT NULL,
  Descr varchar(100),
  GramCode smallint,
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
-- Products switched on per branch and their own day end/begin (bProductStatus).
CREATE TABLE ProductStatus (
  Code int NOT NULL,
  BranchCode int NOT NULL,
  Applicable smallint,
  Dayend smallint,
  DayendDate datetime,
  DayEndNode int,
  DayEndUserID varchar(20),
  DayBegin smallint,
  DayBeginDate datetime,
  DayBeginUserID varchar(20),
  PRIMARY KEY (Code, BranchCode)
)
GO
-- Account closure triggers per account type and currency (bMarkAcCloseParameter).
CREATE TABLE MarkAcCloseParameter (
  AcType int NOT NULL,
  Currency varchar(10) NOT NULL,
  NoofInwardChqRtn int,
  NoofOutwardChqRtn int,
  MinimumBalNotMaitained int,
  PRIMARY KEY (AcType, Currency)
)
GO
-- Government schemes, a statistics list of dStatistics (one row per code and language); bank credit lines name ranges of them.
CREATE TABLE Scheme (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Sectors, a statistics list of dStatistics (per code and language); StartCode/EndCode bound a sector's sub-sectors.
CREATE TABLE Sector (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  StartCode smallint,
  EndCode smallint,
  MrtpCode smallint,
  PRIMARY KEY (Code, LangID)
)
GO
-- Sub-sectors, a statistics list of dStatistics (per code and language); a sector's StartCode/EndCode bound them.
CREATE TABLE SubSector (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Schedule types of inter-branch entries with their originating/responding sides (bScheduleTypeMst).
CREATE TABLE ScheduleTypeMst (
  Code int NOT NULL,
  AlphaCode varchar(20),
  Description varchar(255),
  ORGDR smallint,
  ORGCR smallint,
  RESPDR smallint,
  RESPCR smallint,
  InstrumentType smallint,
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  PRIMARY KEY (Code)
)
GO
-- Sub-purposes, a statistics list of dStatistics (per code and language); a purpose's StartCode/EndCode bound them.
CREATE TABLE SubPurpose (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Share transaction kinds, a statistics list of dStatistics (per code and language).
CREATE TABLE ScriptTransaction (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Segments, a statistics list of dStatistics (per code and language).
CREATE TABLE Segment (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Natures of shares held as security, a statistics list of dStatistics (per code and language).
CREATE TABLE ShareSecurityNature (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Small-scale industry codes, a statistics list of dStatistics (per code and language).
CREATE TABLE SSI (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Tahsils of a district (dLDB), per code and language.
CREATE TABLE Tahsil (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  DistCode smallint,
  PRIMARY KEY (Code, LangID)
)
GO
-- Thanas of a tahsil (dLDB), per code and language.
CREATE TABLE Thana (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  TahsilCode smallint,
  PRIMARY KEY (Code, LangID)
)
GO
-- Tax locations (bTaxLocation; dTaxLocation numbers Code).
CREATE TABLE TaxLocation (
  Code int NOT NULL,
  Descr varchar(100),
  CommCode varchar(20),
  PRIMARY KEY (Code)
)
GO
-- SCC codes, a statistics list of dStatistics (per code and language).
CREATE TABLE SCC (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Twenty-point programme codes, a statistics list of dStatistics (per code and language).
CREATE TABLE TwentyPoint (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangID)
)
GO
-- Purposes of a transaction, a statistics list of dStatistics (per code and language); dTrnSpl reads whether a reference is needed and unique.
CREATE TABLE TrnPurpose (
  Code smallint NOT NULL,
  LangID varchar(20) NOT NULL,
  Descr varchar(100),
  RefNoRequired smallint,
  RefNoUnique smallint,
  PRIMARY KEY (Code, LangID)
)
GO

-- Statistics code tables of the range (bStatistics/dStatistics enter them; the customer, account
-- code and credit-line screens pick from them): a code and its description per language.
CREATE TABLE Industry (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE Health (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE Location (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE LimitNature (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
-- IMF codes that GL heads are reported under (bIMFCode / dIMFCode; Accounts.IMFCode names one).
CREATE TABLE IMFCodeMaster (
  ID int NOT NULL,
  Code varchar(20),
  Descr varchar(100),
  BRLF varchar(5),
  LangId varchar(10),
  PRIMARY KEY (ID)
)
GO
-- More statistics code tables of the range (dStatistics): freezing indicators, investor types, KPI
-- factors, fund supporters, insurance companies (bStatistics writes a company's Name and CompCode,
-- the reports read its Descr by LangId).
CREATE TABLE FreezingInd (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE InvestorType (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE KPIFactorMst (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
CREATE TABLE FundSupporter (
  Code smallint NOT NULL,
  LangId varchar(10),
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE InsuranceCompanyMaster (
  Code smallint NOT NULL,
  LangId varchar(10),
  Descr varchar(100),
  Name varchar(100),
  CompCode smallint,
  PRIMARY KEY (Code)
)
GO
-- The guarantors of loans (a credit guarantee corporation and the like) with the GL head their
-- claims go to (dLoanGuaranteeMast; LoanGuarantee.GuaranteedBy names one).
CREATE TABLE LoanGuaranteeMast (
  Auto int IDENTITY(1,1) NOT NULL,
  Code smallint,
  LangId varchar(10),
  Descr varchar(100),
  GLAccountNo numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- Statistics code lists dStatistics.TableName maps (GradeMst, Supplier, TransferReason), one row per code and
-- language: the account credit grades (AccountCodes.CreditGrade; reports join GetSubQueryForLangDesc("GradeMaster")),
-- the CPCS bill suppliers (CPCSBills.SupplierCode, clsReport4.GetCPCSReg) and the employment a KYC names
-- (ClsReport2.GetCIBILData joins kd.EmployedIn).
IF OBJECT_ID('GradeMaster') IS NULL
CREATE TABLE GradeMaster (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
IF OBJECT_ID('Supplier') IS NULL
CREATE TABLE Supplier (
  Code int NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
IF OBJECT_ID('EmployedIn') IS NULL
CREATE TABLE EmployedIn (
  Code smallint NOT NULL,
  Descr varchar(100),
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
