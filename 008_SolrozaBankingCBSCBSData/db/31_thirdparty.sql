-- Third-party products: insurance types and premium requests, mutual-fund and bullion
-- transactions, bullion rates and commemorative coins. Plain SQL Server DDL, loaded through the SQL
-- Server stand-in (not a real server); columns as bInsuranceType, bInsurancePremiumRequest,
-- bMutualFundTrans, bBullionTrans, bBullionRates and bCommemoRativeMst fill them.

-- An insurance company's schemes (bInsuranceType), numbered by dInsuranceType.
CREATE TABLE InsuranceType (
  Code smallint NOT NULL,
  CompCode int NOT NULL,
  Name varchar(100),
  PRIMARY KEY (Code, CompCode)
)
GO
-- A premium due on a policy and its collection (bInsurancePremiumRequest): Auto left to the server,
-- RecordNo numbered by dInsurancePremiumRequest.
CREATE TABLE InsurancePremiumRequest (
  Auto int IDENTITY(1,1) NOT NULL,
  RecordNo int,
  PolicyNumber numeric(18,0),
  DueDate datetime,
  PremiumAmount money,
  PolicyHolderName varchar(100),
  ValidUpto datetime,
  DebitAccountNo numeric(18,0),
  ModeofPayment numeric(18,0),
  RecDate datetime,
  RecAmount money,
  IsProcess smallint,
  ProcessDate datetime,
  Status smallint,
  DailyAuto int,
  BranchCode int,
  Remarks varchar(255),
  DueFor varchar(50),
  ESCTrnDate datetime,
  ESCAmont money,
  MICRcode int,
  DestAcNo numeric(18,0),
  DestAcType int,
  ESCClientRef int,
  PremiumUpTo datetime,
  InsuranceType smallint,
  Sumassure money,
  InsurancePartyCrAcNo numeric(18,0),
  Premiumtype varchar(5),
  UserID varchar(50),
  UserAddress varchar(255),
  UserEmail varchar(100),
  UserMobileNo varchar(20),
  CartType smallint,
  CardNo numeric(18,0),
  Curreny varchar(5),
  PGRefNo varchar(50),
  PGResponse varchar(255),
  ClgAuto int,
  CreditAcNo numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- Mutual-fund units bought (CRDR 1) or sold for a demat client (bMutualFundTrans); Auto numbered by dMutualFundTrans.
CREATE TABLE MutualFundTrans (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  CRDR smallint,
  DPID varchar(20),
  ClientId numeric(18,0),
  OffMarket smallint,
  SettlementDate datetime,
  SettlementNo varchar(30),
  Fund int,
  Scheme int,
  Status smallint,
  Amount money,
  EntryOpr smallint,
  EntrySpr smallint,
  Authorised smallint,
  EntryNode smallint,
  EntryDate datetime,
  OrgDate datetime,
  Units decimal(19,4),
  Rate decimal(19,4),
  SUnits decimal(19,4),
  PRIMARY KEY (Auto)
)
GO
-- Bullion bought (CRDR 1) or sold (CRDR 2) for a client (bBullionTrans); Auto numbered by dBullionTrans.
CREATE TABLE BullionTrans (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  CRDR smallint,
  DPID varchar(20),
  ClientId numeric(18,0),
  PurchaseDate datetime,
  Quantity decimal(19,4),
  Rate decimal(19,4),
  Status smallint,
  EntryOpr smallint,
  EntrySpr smallint,
  Authorised smallint,
  EntryNode smallint,
  EntryDate datetime,
  Type smallint,
  PRIMARY KEY (Auto)
)
GO
-- A bullion type's rate of a day (bBullionRates).
CREATE TABLE BullionRates (
  BullionType smallint NOT NULL,
  RateDate datetime NOT NULL,
  Rate money,
  EntryTime datetime,
  EntryOpr int,
  EntryNode int,
  CurrencyCode varchar(3),
  BooleanCategory smallint,
  Margin money,
  PRIMARY KEY (BullionType, RateDate)
)
GO
-- Commemorative coins (bCommemoRativeMst) with the GL heads their stock and sale go to.
CREATE TABLE CommemoRativeMst (
  Auto int NOT NULL,
  code varchar(20),
  Currency varchar(3),
  Description varchar(100),
  FaceValue money,
  SellValue money,
  BalanceGlAcno numeric(18,0),
  IncomeGlAcno numeric(18,0),
  Status int,
  Operator int,
  EntryNode int,
  EntryTime datetime,
  CreditGLAcno numeric(18,0),
  LostPLAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO

-- Brokers and their commission accounts (bBrokerMaster).
IF OBJECT_ID('BrokerMaster') IS NULL
CREATE TABLE BrokerMaster (
  Code smallint NOT NULL,
  Descr varchar(100),
  BrokerType smallint,
  BrokerAcno numeric(18,0),
  LastCommApplDate datetime,
  CommApplied money,
  PRIMARY KEY (Code)
)
GO
-- Bullion types per language (BullionType = the metal), a type's stock and rate-difference heads per
-- branch (bBullionParameters) and the day's purchase and current values of the stock (bBullionStocks).
IF OBJECT_ID('BullionTypeMst') IS NULL
CREATE TABLE BullionTypeMst (
  Code smallint NOT NULL,
  Descr varchar(100),
  BullionType smallint,
  LangId varchar(10) NOT NULL,
  PRIMARY KEY (Code, LangId)
)
GO
IF OBJECT_ID('BullionParameters') IS NULL
CREATE TABLE BullionParameters (
  BullionType smallint NOT NULL,
  BranchCode int NOT NULL,
  Descr varchar(100),
  StockGLAcNo numeric(18,0),
  BuRateDiffPLAcNo numeric(18,0),
  CuRateDiffPLAcNo numeric(18,0),
  EntryTime datetime,
  Opr int,
  Node int,
  PRIMARY KEY (BullionType, BranchCode)
)
GO
IF OBJECT_ID('BullionStocks') IS NULL
CREATE TABLE BullionStocks (
  BullionType smallint NOT NULL,
  ValueDate datetime NOT NULL,
  PWeight numeric(18,3),
  PRate money,
  PCuRate money,
  PAmount money,
  CWeight numeric(18,3),
  CRate money,
  CCuRate money,
  CAmount money,
  PRIMARY KEY (BullionType, ValueDate)
)
GO

-- Bids received against a capital note issue (dCapitalNoteBidRec).
CREATE TABLE CapitalNoteBidRec (
  Auto int NOT NULL, CapNoteAuto int, BidderAcno numeric(18,0), Amount1 money, Rate1 decimal(9,4), Amount2 money,
  Rate2 decimal(9,4), RecDate datetime, FinalAmount1 money, Finalrate1 decimal(9,4), FinalAmount2 money,
  FinalRate2 decimal(9,4), FormNo varchar(20), Remarks varchar(255), Status smallint, Operator int, Supervisor int,
  BidEntryDate datetime, Name varchar(100), DepositAcno1 numeric(18,0), Depositacno2 numeric(18,0),
  DepositNo1 smallint, DepositNo2 smallint, PRIMARY KEY (Auto)
)
GO
-- Depository (DP) clients (bDPClientMaster).
CREATE TABLE DPClientMaster (
  Auto int NOT NULL, DPid varchar(20), ClientId int, ClientName varchar(100), JointName1 varchar(100),
  JointName2 varchar(100), UserDeptWiseAutho smallint, ClientType smallint, ClientSubType smallint,
  ActivationDate datetime, Category smallint, FatherName varchar(100), ShortName varchar(10), Add1 varchar(100),
  Add2 varchar(100), Add3 varchar(100), City varchar(50), Pin varchar(10), Gender smallint, Phone1 varchar(50),
  Phone2 varchar(50), CellPhone varchar(30), FaxNo varchar(20), EmailID varchar(100), Pan varchar(20),
  BirthDate datetime, SMSAlert tinyint, OAdd1 varchar(50), OAdd2 varchar(50), OAdd3 varchar(50), OCity varchar(50),
  OPin varchar(50), OPhone varchar(20), OFax varchar(50), Occupation int, IsJoint tinyint, JointCust1 int,
  JointCust2 int, JointBirthDate1 datetime, JointBirthDate2 datetime, IsNominee tinyint, NomName varchar(100),
  NomBirthDate datetime, NomRelation smallint, NAdd1 varchar(50), NAdd2 varchar(50), NAdd3 varchar(50),
  NCity varchar(50), NPin varchar(50), POAGiven tinyint, Password varchar(50), BankAcType smallint,
  BankAcNo varchar(30), BankName varchar(100), BAdd1 varchar(50), BAdd2 varchar(50), BAdd3 varchar(50),
  BCity varchar(50), BPin varchar(50), MICRCode varchar(20), RBIRefNo varchar(30), RBIApprovalDate datetime, SEBIRegNo varchar(30),
  Document1 int, Document2 int, Document3 int, Status smallint, Authorised smallint, EntryOpr smallint,
  EntrySpr smallint, EntryNode smallint, EntryDate datetime, EntryAuthoNode smallint, EntryAuthoDate datetime,
  CorrOpr smallint, CorrSpr smallint, CorrNode smallint, CorrDate datetime, CorrAuthoNode smallint,
  CorrAuthoDate datetime, ClosingOpr smallint, ClosingSpr smallint, ClosingNode smallint, ClosingDate datetime,
  ClosingAuthoNode smallint, ClosingAuthoDate datetime, StatusReason int, StatusChangeDate datetime, CustNo int, PRIMARY KEY (Auto)
)
GO
-- Capital note issues (bCapitalNoteIssue).
CREATE TABLE CapitalNoteIssue (
  Auto int NOT NULL, CurrencyCode varchar(10), AcType smallint, IssueDate datetime, EndDate datetime,
  IssueAmount money, Remarks varchar(255), Status smallint, EntryDate datetime, Opr smallint, IsExpired smallint,
  RateType tinyint, Acno numeric(18,0), Amount money, Rate decimal(9,4), Processed smallint, DiscountAmount money,
  InterestAmount money, AcName varchar(100), PRIMARY KEY (Auto)
)
GO
-- Shares bought and sold under PIS for a customer (dCustPISTransaction).
CREATE TABLE CustPISTransaction (
  Auto int NOT NULL, DailyAuto int, TrnDate datetime, BranchCode int, SelPurc smallint, ScriptCode varchar(20),
  CustomerCode int, LECNo varchar(30), LECDate datetime, RefrenceNo varchar(30), Remarks varchar(255), Qty int, Rate money,
  TransactionCode smallint, Opr smallint, EntryTime datetime, Node smallint, Spr smallint, AuthoTime datetime,
  AuthoNode smallint, Authorised smallint, Status smallint, Amount money, Balance money, PISAuto int,
  PurchaseDate datetime, SellingDate datetime, HoldDays int, PurchaseRate money, SellingRate money, ProfitLoss money, PRIMARY KEY (Auto)
)
GO
-- Commemorative coin stock per branch and teller (dCommemoStockDtl).
CREATE TABLE CommemoStockDtl (
  Auto int NOT NULL, CommemoCode varchar(20), BranchCode int, Received int, Issue int, Balance int, TellerCode int, Lost int, PRIMARY KEY (Auto)
)
GO
-- A customer's PIS (portfolio investment) details (bCustomerPISDetails).
CREATE TABLE CustomerPISDetails (
  CustNo int NOT NULL, BranchCode int, NriOcbCode varchar(20), InvestorType smallint, Broker smallint,
  PlaceIncorporation varchar(50), DateIncorporation datetime, PaidupCapital money, PaidupCurrency varchar(50),
  BankRefNo varchar(30), Remarks varchar(255), Status smallint, Authorised smallint, Operator int, Supervisor int,
  EntryNode int, EntryTime datetime, AuthoNode int, AuthoDateTime datetime, DPType smallint, DPid varchar(20),
  ClientId varchar(20), Acno numeric(18,0), PRIMARY KEY (CustNo)
)
GO
-- DP client holdings per script (dClientStockMaster).
CREATE TABLE ClientStockMaster (
  Auto int NOT NULL, TerminalType int, BranchCode int, DPid varchar(20), ClientId numeric(18,0), Exchange int,
  ScriptCode varchar(20), ISINNo varchar(20), NoofShares int, Status smallint, EntryOpr int, EntrySpr int,
  EntryDate datetime, Authorised smallint, EntryNode int, LockedIn smallint, LockedPeriod smallint,
  LockedFromDate datetime, LockReleaseDate datetime, InvestmentDate datetime, StockType int, FolioNo varchar(30),
  CorrOpr int, CorrSpr int, CorrAuthorised smallint, CorrNode int, Rate numeric(18,2), PRIMARY KEY (Auto)
)
GO
-- DP client sub-types per language.
CREATE TABLE ClientSubType (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), ClientType smallint, PRIMARY KEY (Code, LangId)
)
GO
-- Commemorative coins despatched to a branch (dCommBranchInWard).
CREATE TABLE CommBranchInWard (
  Auto int NOT NULL, CommemoCode varchar(20), BranchCode int, NoOfUnits int, DespatchBy int, DespatchDate datetime,
  EntryTime datetime, EntryNode int, Spr smallint, AuthoTime datetime, AuthoNode int, Authorised smallint,
  Status smallint, TellerCode int, Indicator smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Depository participants (bDPMaster).
CREATE TABLE DPMaster (
  DPid varchar(20) NOT NULL, DPType int, DPName varchar(100), Location smallint, Status smallint, Add1 varchar(100),
  Add2 varchar(100), Add3 varchar(100), Pin varchar(10), LastClientId int, PRIMARY KEY (DPid)
)
GO
-- DP client category types per language.
CREATE TABLE CategoryType (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- Share transfers between DP clients (dClientShareTrans).
CREATE TABLE ClientShareTrans (
  Auto int NOT NULL, TrnDate datetime, BranchCode int, TerminalType smallint, CrDr smallint, SDPID varchar(20),
  SClientId numeric(18,0), OffMarket smallint, SettlementDate datetime, SettlementNo varchar(30), BDPId varchar(20),
  BClientID numeric(18,0), BatchId int, Status smallint, EntryOpr smallint, EntrySpr smallint, Authorised smallint,
  EntryNode smallint, EntryDate datetime, Particulars varchar(200), Dailytrndate datetime, DailyTrnAuto int,
  TDBatchID int, BatchNo int, PRIMARY KEY (Auto)
)
GO
-- Capital note bidders (dCapitalBidderMst).
CREATE TABLE CapitalBidderMst (
  Auto int NOT NULL, Acno numeric(18,0), Status smallint, PRIMARY KEY (Auto)
)
GO
-- Commemorative coins lost (dCommemoStockLost).
CREATE TABLE CommemoStockLost (
  Auto int NOT NULL, CommemoCode varchar(20), BranchCode int, TrnDate datetime, NoOfUnits int, Amount money, Opr smallint,
  EntryTime datetime, EntryNode int, Spr smallint, AuthoTime datetime, AuthoNode int, Authorised smallint,
  Status smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Commemorative coins received (bcommemoStockReceived).
CREATE TABLE commemoStockReceived (
  Auto int NOT NULL, CommemoCode varchar(20), BranchCode int, ReceivedDate datetime, NoOfUnits int, Opr smallint,
  EntryTime datetime, EntryNode int, Spr smallint, AuthoTime datetime, AuthoNode int, Authorised smallint,
  Status smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Commemorative coins returned (dCommemoStockReturn).
CREATE TABLE CommemoStockReturn (
  Auto int NOT NULL, CommemoCode varchar(20), BranchCode int, TrnDate datetime, NoOfUnits int, Amount money, Opr smallint,
  EntryTime datetime, EntryNode int, Spr smallint, AuthoTime datetime, AuthoNode int, Authorised smallint,
  Status smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Insurance companies (reports join InsCompCode).
CREATE TABLE Company (
  Code int NOT NULL, Description varchar(100), PRIMARY KEY (Code)
)
GO
-- Opening DP holdings per client and script (dClientShareTrans).
CREATE TABLE ClientStockOpBal (
  Qty int, ScriptCode varchar(20), DPid varchar(20), ClientId numeric(18,0), TrnDate datetime
)
GO
-- Commemorative coins sold to customers (dCommemoCustIsuueTrn).
CREATE TABLE CommemoCustIsuueTrn (
  Auto int NOT NULL, DailyAuto int, CommemoCode varchar(20), BranchCode int, TrnDate datetime, NoOfUnits int,
  FaceValue money, SellValue money, Amount money, InComeAmount money, Opr smallint, EntryTime datetime,
  EntryNode int, Spr smallint, AuthoTime datetime, AuthoNode int, Authorised smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
-- A customer's PIS holding per script (dCustScriptBalanceMst).
CREATE TABLE CustScriptBalanceMst (
  Auto int NOT NULL, PISAuto int, CustomerCode int, TrnDate datetime, ScriptCode varchar(20), Qty int,
  PurchaseRate money, Balance money, PRIMARY KEY (Auto)
)
GO
-- A stock exchange's parking and brokerage heads and buying brokerage rate (bClientShareTrans).
CREATE TABLE ExchangeDetails (
  ExchangeCode int NOT NULL, ExchangeParkingGLAcno numeric(18,0), ExchangeBrokeragePLAcno numeric(18,0),
  BuyBrokerageRate decimal(9,4), PRIMARY KEY (ExchangeCode)
)
GO
-- The scripts of a share transfer (dClientShareTrans).
CREATE TABLE ClientShareTransDet (
  Auto int NOT NULL, Srno int, TransAuto int, TrnDate datetime, BranchCode int, ScriptCode varchar(20),
  ISINNo varchar(20), Qty int, Status smallint, EntryOpr smallint, EntrySpr smallint, BatchId int,
  TriggerPrice numeric(18,2), LimitPrice numeric(18,2), PRIMARY KEY (Auto)
)
GO
-- DP client types per language.
CREATE TABLE ClientType (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO

-- Mutual fund schemes under a fund (MFMaster code in SubType); the column is spelt Descriptioin in all the code's SQL.
CREATE TABLE MFScheme (
  Code int NOT NULL,
  Descriptioin varchar(100),
  SubType int,
  PRIMARY KEY (Code)
)
GO
-- Portfolio management clients (bPMMaster, numbered by Auto).
CREATE TABLE PMMaster (
  Auto int NOT NULL,
  PMID bigint,
  CustNo int,
  AcNo numeric(18,0),
  DPID varchar(20),
  ClientID bigint,
  RegistrationDate datetime,
  Amount money,
  Utilised money,
  ReturnOpt smallint,
  InvestmentOpt smallint,
  AssignTo int,
  EntryDate datetime,
  LastUtilisedDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Portfolio management orders per client and day (dPMTransaction, numbered by Auto).
CREATE TABLE PMTransaction (
  Auto int NOT NULL,
  SrNo int,
  TrnDate datetime,
  PMID bigint,
  Type int,
  SubType varchar(20),
  Suggested money,
  Approved money,
  Sell money,
  MinPrice money,
  MaxPrice money,
  ExecutionAmount money,
  NoofUnits decimal(18,4),
  PurchaseAuto bigint,
  EntryDate datetime,
  LastUpdatedDate datetime,
  ExecutionDate datetime,
  Executed smallint,
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO
-- Bullion types portfolio orders name under Type 4.
CREATE TABLE MFBullionTypes (
  Code int NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Share scripts (companies) the DP/share trading deals in (bShareScriptMaster), numbered by Auto.
CREATE TABLE ShareScriptMaster (
  Auto int NOT NULL,
  ScriptCode varchar(50),
  CompanyName varchar(100),
  ShareNature varchar(50),
  StockExchg smallint,
  LastPrice money,
  LastPriceDate datetime,
  FaceValue money,
  Margin decimal(9,4),
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PaidCapital money,
  FIIWarning money,
  NRIwarning money,
  FIIOver money,
  NRIOver money,
  Contact varchar(100),
  ISIMCode varchar(50),
  Address1 varchar(255),
  Address2 varchar(255),
  Address3 varchar(255),
  City int,
  Pin varchar(20),
  SecNature int,
  CorrectionOpr int,
  CorrectionSpr int,
  TrnBase int,
  TrnNature int,
  BuyingMargin decimal(9,4),
  SellingMargin decimal(9,4),
  PRIMARY KEY (Auto)
)
GO
-- Transporters (bTransportMaster), per code and branch.
CREATE TABLE TransportMaster (
  Code int NOT NULL,
  TransportName varchar(100),
  Address1 varchar(255),
  Address2 varchar(255),
  Address3 varchar(255),
  City varchar(50),
  branchCode int NOT NULL,
  Status smallint,
  Operator smallint,
  supervisor smallint,
  PRIMARY KEY (Code, branchCode)
)
GO
-- Market prices of a share script by date (bShareRateHistory), numbered by Auto.
CREATE TABLE ShareRateHistory (
  Auto int NOT NULL,
  ScriptCode varchar(50),
  EffectiveDate datetime,
  Price money,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Insurance sold with a voucher (bTppInsuranceTrn), one row a voucher.
CREATE TABLE TppInsuranceTrn (
  TrnDate datetime NOT NULL,
  Acno numeric(18,0),
  DailyAuto int NOT NULL,
  TPPAuto int,
  IsCustomer smallint,
  CustNo int,
  AgentCode int,
  InsuCompany int,
  InsuranceType int,
  InsurancePeriod int,
  InsuranceDate datetime,
  InsuranceAmount money,
  InsuRenewalDate datetime,
  InsuMaturityAmt money,
  PremiumFreq int,
  PremiumAmount money,
  Opr int,
  Spr int,
  Status tinyint,
  Authorised tinyint,
  PRIMARY KEY (TrnDate, DailyAuto)
)
GO
-- Vendors paid through other payments (bVendorMaster), by code.
CREATE TABLE VendorMaster (
  Code int NOT NULL,
  SelfBankAcNo numeric(18,0),
  OtherBankAcNo numeric(18,0),
  OtherBankAcDetail varchar(255),
  Name varchar(100),
  VendorAddress1 varchar(255),
  VendorAddress2 varchar(255),
  VendorAddress3 varchar(255),
  VendorCity varchar(50),
  VendorPin varchar(20),
  Phone1 varchar(30),
  Phone2 varchar(30),
  ContactPerson varchar(100),
  WithholdingChgPerc decimal(9,4),
  EntyOpr int,
  EntryNode int,
  EntryDate datetime,
  Entrytime datetime,
  Status smallint,
  DefaultTaxPattern varchar(20),
  PRIMARY KEY (Code)
)
GO
-- Mutual fund units sold with a voucher (bTPPMutualFundTrn), one row a voucher.
CREATE TABLE TppMutualFundTrn (
  TrnDate datetime NOT NULL,
  Acno numeric(18,0),
  DailyAuto int NOT NULL,
  TPPAuto int,
  IsCustomer smallint,
  CustNo int,
  AgentCode int,
  Company int,
  FundScheme int,
  FundDate datetime,
  Amount money,
  NoofUnits decimal(18,4),
  NAVPRICE decimal(18,4),
  YieldBenchMark decimal(9,4),
  ActualYield decimal(9,4),
  EntryLoadChg money,
  ExitLoadChg money,
  Opr int,
  Spr int,
  Status tinyint,
  Authorised tinyint,
  PRIMARY KEY (TrnDate, DailyAuto)
)
GO
-- Third-party products (bonds, deposits of others) sold at a branch (bTrnThirdPartyProduct), keyed by branch, date and auto.
CREATE TABLE TrnThirdPartyProduct (
  BranchCode int NOT NULL,
  TrnDate datetime NOT NULL,
  Auto int NOT NULL,
  ProductCode int,
  ApplicantName varchar(100),
  ApplicantAdd1 varchar(100),
  ApplicantAdd2 varchar(100),
  ApplicantAdd3 varchar(100),
  ApplicantCity varchar(100),
  ApplicantPin varchar(20),
  FormNumber varchar(30),
  ApplicationDate datetime,
  PrincipalAmount money,
  AmountReceive money,
  PeriodYear smallint,
  PeriodMonth smallint,
  PeriodDays smallint,
  Rate decimal(9,4),
  Units decimal(18,4),
  Status varchar(10),
  BrokerCode smallint,
  PRIMARY KEY (BranchCode, TrnDate, Auto)
)
GO

-- The GL heads an insurance scheme's premiums go to at a branch and its nodal branch
-- (bInsuranceAcMapping / dInsuranceAcMapping).
CREATE TABLE InsuranceAcMapping (
  Auto int NOT NULL,
  BranchCode int,
  InsScheme smallint,
  InsGLAcno numeric(18,0),
  InsNodalBrGLAcno numeric(18,0),
  InsNodalLinkBrGLAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- The products themselves (bThirdPartyProductMaster through dThirdPartyProductMaster, numbered on Code and saved
-- through UpdateDataTable; its GetList filters on SubType), with the Acno the account closure's transfer repoints.
CREATE TABLE ThirdPartyProductMaster (
  Acno numeric(18,0),
  Code int NOT NULL,
  Descriptioin varchar(100),
  ShortName varchar(20),
  MinPrinAmt money,
  MaxPrinAmt money,
  PrinInMultiple money,
  MinRecAmt money,
  MaxRecAmt money,
  RecInMultiple money,
  MinRate decimal(9,4),
  MaxRate decimal(9,4),
  RateInMultiple decimal(9,4),
  MinUnit int,
  MaxUnit int,
  UnitInMultiple int,
  PeriodID smallint,
  MinPeriod int,
  MaxPeriod int,
  PeriodInMultiple int,
  UserId int,
  Status smallint,
  Authorised smallint,
  TppType smallint,
  BrokerRequired smallint,
  BrokerCommRate decimal(9,4),
  BrokerCommPLAcNo numeric(18,0),
  SubType smallint,
  PRIMARY KEY (Code)
)
GO
-- Bullion categories (dBullionRates.GetBullionCategoryList by BullionType; ClsReport2 looks a purity
-- description up by Code).
CREATE TABLE BullionCategories (
  BullionType smallint,
  Code smallint,
  PurityDescr varchar(100)
)
GO
-- Lottery tickets generated for the accounts holding the minimum balance over a period (bLotteryGeneration through
-- dLotteryGeneration, numbered on Auto, TicketNumber = Auto, saved through UpdateDataTable; ClsReportHO.GetLotteryReport).
CREATE TABLE LotteryGeneration (
  Auto int NOT NULL, Acno numeric(18,0), BatchID int, FromDate datetime, ToDate datetime, GenerateDate datetime,
  MinBalance money, TotalUnits int, TicketNumber int, AmountPerUnit money, CurrencyForAmtPerUnit varchar(10),
  ConvRateForUnitCCy numeric(18,6), ConvRateForAcnoCCy varchar(20), IsPrinted smallint, PrintDate datetime,
  Status smallint, Operator int, Supervisor int, PRIMARY KEY (Auto)
)
GO
