-- Budget, KPI, CMS collections and passbook printing: the masters these jobs keep.
-- Plain SQL Server DDL (this file is loaded through the SQL Server stand-in, not a real server);
-- columns and types as the business classes (007 b*.vb) and data classes (008 d*.vb) name them.
-- A primary key on every table that DataCommon.UpdateDataTable saves; IDENTITY where FillRs never
-- writes the key and leaves the numbering to the server.

-- Budget groups (bBudgetGroupMaster): FillRs leaves BudgetGroupId alone; Status 9 = deleted.
CREATE TABLE BudgetGroupMaster (
  BudgetGroupId int IDENTITY(1,1) NOT NULL,
  BudgetGroupName varchar(100),
  BalanceSheetType smallint,
  BudgetMainGrpcode int,
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetGroupId)
)
GO
-- Budget heads of a group (bBudgetMaster): FillRs leaves BudgetId alone; Status 9 = deleted.
CREATE TABLE BudgetMaster (
  BudgetId int IDENTITY(1,1) NOT NULL,
  BudgetGroupId int,
  BudgetName varchar(100),
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetId)
)
GO
-- A branch's budget for a year per head (bBudgetPraposal); the client numbers BudgetDetailId
-- with GetNextAutoNo. PlusMinus 0 = increase, 1 = decrease.
CREATE TABLE BudgetDetails (
  BudgetDetailId int NOT NULL,
  BranchCode int,
  BudgetYear int,
  BudgetId int,
  PrevYearBudget money,
  CurrYearApprovedBudget money,
  CurrYearUtilizedBudgetMonth smallint,
  CurrYearUtilizedBudget money,
  CurrYearRemainingMonths smallint,
  CurrYearRemainingMonthsBudget money,
  CurrYearActualBudget money,
  IncreaseDecrease money,
  IncreaseDecreaseReason varchar(255),
  NextYearEstimatedBudget money,
  NextYearApprovedBudget money,
  ApprovalRemarks varchar(255),
  PlusMinus int,
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (BudgetDetailId)
)
GO
-- Performance indicators (bKPIMst); dKPIMst numbers Code; Status 9 = deleted.
CREATE TABLE KPIMst (
  Code int NOT NULL,
  Description varchar(100),
  Frequency smallint,
  IndustryDate datetime,
  LastUpToDate datetime,
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  PRIMARY KEY (Code)
)
GO
-- Values of an indicator per factor (bKPIEntry); dKPIEntry numbers Code.
CREATE TABLE KPIEntry (
  Code bigint NOT NULL,
  KPIMstCode int,
  KPIFactor int,
  Desirable smallint,
  Unit smallint,
  Industryvalue decimal(18,4),
  Ourvalue decimal(18,4),
  Status smallint,
  EntryDate datetime,
  EntryOpr int,
  EntryNode int,
  PRIMARY KEY (Code)
)
GO
-- CMS collection agents (bCMSCollAgentMast): the client numbers CollectionAgentCode with AutoNo;
-- Authorised 1 once passed, Status 9 = rejected/deleted.
CREATE TABLE CMSCollAgentMst (
  CollectionAgentCode int NOT NULL,
  CustomerNumber int,
  CommissionCreditAcno numeric(18,0),
  CommissionCurrency varchar(10),
  Remark varchar(255),
  OpenDate datetime,
  Operator int,
  Supervisor int,
  EntryNode int,
  EntryTime datetime,
  AuthoNode int,
  AuthoTime datetime,
  Authorised smallint,
  Status smallint,
  CorrectionOpr int,
  CorrectionSpr int,
  PRIMARY KEY (CollectionAgentCode)
)
GO
-- CMS pickup points (bCMSPickupPointMst): the client numbers Code with AutoNo.
CREATE TABLE CMSPickupPointMst (
  Code int NOT NULL,
  Name varchar(100),
  Add1 varchar(100),
  Add2 varchar(100),
  Add3 varchar(100),
  City int,
  FromTime datetime,
  ToTime datetime,
  PickUpCash int,
  PickUpClg int,
  PickUpTrf int,
  ContactName varchar(100),
  ContactPhone varchar(30),
  ContactMobile varchar(30),
  ContactEmail varchar(100),
  ContactFax varchar(30),
  Operator int,
  Supervisor int,
  EntryNode int,
  EntryTime datetime,
  AuthoNode int,
  AuthoTime datetime,
  Authorised smallint,
  Status smallint,
  CorrectionOpr int,
  CorrectionSpr int,
  PRIMARY KEY (Code)
)
GO
-- A day's collection of an agent at a pickup point (bCMSDailyCollection); the data layer numbers
-- BatchID. The *Status columns follow the posting of each kind (dCMSCollectionTrans).
CREATE TABLE CMSDailyCollection (
  BatchID int NOT NULL,
  BranchCode int,
  CurrencyCode varchar(10),
  CollAgentCode int,
  PickupPointCode int,
  CollDate datetime,
  CashVouchers int,
  CashAmount money,
  CashStatus smallint,
  ClgVouchers int,
  ClgAmount money,
  ClgStatus smallint,
  TrfVouchers int,
  TrfAmount money,
  TrfStatus smallint,
  OCCVouchers int,
  OCCAmount money,
  OCCStatus smallint,
  Authorised smallint,
  Status smallint,
  EntryOpr int,
  EntrySpr int,
  EntryNode int,
  EntryDate datetime,
  EntryAuthoNode int,
  EntryAuthoDate datetime,
  PRIMARY KEY (BatchID)
)
GO
-- Passbook issued for an account (bPassBook): pages, lines printed, last printing.
CREATE TABLE PassBook (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  DepositNumber smallint NOT NULL,
  PassBookType varchar(10),
  PassBookIssued smallint,
  TotalPassBookIssued smallint,
  PassBookFormat smallint,
  PassBookPages smallint,
  CurrentPage smallint,
  LinesPrinted smallint,
  LastPrintedDate datetime,
  PRIMARY KEY (Acno, DepositNumber)
)
GO
-- Reprints of a voucher (bVoucherRePrintHistory); dVoucherRePrintHistory numbers Auto.
CREATE TABLE VoucherRePrintHistory (
  Auto int NOT NULL,
  Acno numeric(18,0),
  Type int,
  Opr int,
  EntryNode int,
  EntryTime datetime,
  PRIMARY KEY (Auto)
)
GO
-- Special particulars of a voucher (bTrnSPL), joined by the party statement for the cheque number.
CREATE TABLE TrnSpl (
  TrnNo int NOT NULL,
  TrnDate datetime NOT NULL,
  BranchCode int NOT NULL,
  ScrollID int,
  Particulars varchar(2000),
  Status smallint,
  CorrAcNo numeric(18,0),
  MOFParticulars varchar(255),
  CorrAcName varchar(100),
  CorrBranchCode int,
  CorrBranchName varchar(100),
  ChequeNo int,
  MOFCurrencyCode varchar(10),
  MOFAmount money,
  MOFDiffAmt money,
  PRIMARY KEY (TrnNo, TrnDate, BranchCode)
)
GO

-- ALM (bALM / dALM): a report master numbered max + 1, its mapping lines (EntryFlag 3 = from the
-- accounts' balances, 2 = formula; BaseType 6/5/4/7 = deposits/loans/CC-OD/bills, else an AcNo range
-- "from:to;"), with the bucket percentages; AlmReport = the buckets the code works out (in lakhs).
CREATE TABLE AlmRepMaster (ALMRepNo int NOT NULL PRIMARY KEY, RepName varchar(60), Title varchar(100))
GO
CREATE TABLE AlmMasterMaping (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY, ALMRepNo int, ALMNo int, Description varchar(100), EntryFlag smallint,
  FormulaField varchar(200), BaseType smallint, AcNo varchar(500), DepositAmount smallint, InterestDue smallint,
  InterestPaid smallint, PartWithdrawal smallint, TDS smallint, MaturityAmount smallint,
  B1_15 float, B16_30 float, B31_60 float, B61_90 float, B91_180 float, B181_365 float, B1_2 float, B2_3 float,
  B3_4 float, B4_5 float, B5above float, Dummy1 varchar(50), Dummy2 varchar(50), Dummy3 varchar(50), Per float
)
GO
CREATE TABLE AlmReport (
  ALMRepNo int NOT NULL, ALMNo int NOT NULL, Description varchar(100), B0_15 money, B16_30 money, B31_60 money,
  B61_90 money, B91_180 money, B181_365 money, B1_2 money, B2_3 money, B3_4 money, B4_5 money, B5above money,
  PRIMARY KEY (ALMRepNo, ALMNo)
)
GO
CREATE TABLE AlmNote (ALMRepNo int NOT NULL, No int NOT NULL, Description varchar(200), PRIMARY KEY (ALMRepNo, No))
GO
-- Day balances of each deposit, written with the accounts' balances at day end (dBalances.BalTransferFromAccounts).
IF OBJECT_ID('FDBalances') IS NULL CREATE TABLE FDBalances (
  Acno numeric(18,0) NOT NULL, DepositNumber int NOT NULL, TrnDate datetime NOT NULL, BranchCode int, DepositAmount money,
  InterestAmount money, InterestPaid money, ClosingBalance money, NetInterest money, NetTax money, PartWithdrawal money,
  PartWithdrawalDue money, PartWithdrawalPaid money, PartWithdrawalTax money, CummulativeTax money,
  PRIMARY KEY (Acno, DepositNumber, TrnDate)
)
GO

-- Budget main groups (bBUDGETMAINGROUPMASTER): the client numbers Code (GetNextAutoNo); Status 9 = deleted.
IF OBJECT_ID('BudgetMainGroupMaster') IS NULL
CREATE TABLE BudgetMainGroupMaster (
  Code int NOT NULL,
  MainGroupNAME varchar(100),
  Opr smallint,
  Status smallint,
  EntryDate datetime,
  PRIMARY KEY (Code)
)
GO
-- The GL heads booked against a budget head (bBudgetAccounts); Status 9 = left out.
IF OBJECT_ID('BudgetAccounts') IS NULL
CREATE TABLE BudgetAccounts (
  BudgetId int NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  Status smallint,
  PRIMARY KEY (BudgetId, AcNo)
)
GO
-- A budget detail's split into halves, quarters and months (bBudgetAppropriation); FillRs leaves
-- AppropriationId to the server when it is 0.
IF OBJECT_ID('BudgetAppropriation') IS NULL
CREATE TABLE BudgetAppropriation (
  AppropriationId int IDENTITY(1,1) NOT NULL,
  BudgetDetailId int,
  FirstHalf money,
  SecondHalf money,
  FirstQuarter money,
  SecondQuarter money,
  ThirdQuarter money,
  FourthQuarter money,
  FirstMonth money,
  SecondMonth money,
  ThirdMonth money,
  ForthMonth money,
  FifthMonth money,
  SixthMonth money,
  SeventhMonth money,
  EighthMonth money,
  NinthMonth money,
  TenthMonth money,
  EleventhMonth money,
  TwelfthMonth money,
  Opr smallint,
  Spr smallint,
  Status smallint,
  Authorised smallint,
  EntryDate datetime,
  PRIMARY KEY (AppropriationId)
)
GO
-- A GL head's budget for a branch and year (bBudget), its monthly split (bBudgetData) and the
-- year's allocation and actuals (bYearwiseBudget).
IF OBJECT_ID('Budget') IS NULL
CREATE TABLE Budget (
  AcNo numeric(18,0) NOT NULL,
  BranchCode int NOT NULL,
  FinancialYear int NOT NULL,
  Freq smallint,
  Balance money,
  Particulars varchar(255),
  Status int,
  EntryOpr int,
  EntryTime datetime,
  PRIMARY KEY (AcNo, BranchCode, FinancialYear)
)
GO
IF OBJECT_ID('BudgetData') IS NULL
CREATE TABLE BudgetData (
  AcNo numeric(18,0) NOT NULL,
  BranchCode int NOT NULL,
  FinancialYear int NOT NULL,
  MonthNo smallint NOT NULL,
  Percentage numeric(18,2),
  ABSAmount money,
  Formula varchar(255),
  BudgetAmount money,
  PRIMARY KEY (AcNo, BranchCode, FinancialYear, MonthNo)
)
GO
IF OBJECT_ID('BudgetYearWise') IS NULL
CREATE TABLE BudgetYearWise (
  BranchCode int NOT NULL,
  FinancialYear int NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  AllocatedAmt money,
  ActualAmount money,
  AmtForNextMonth money,
  TotalAmount money,
  EntryOpr int,
  EntryNode int,
  EntryTime datetime,
  Status int,
  CorrOpr int,
  CorrNode int,
  PRIMARY KEY (BranchCode, FinancialYear, AcNo)
)
GO
-- The actual expense of a budget detail that dBudgetAccounts adds up from its heads' debits.
ALTER TABLE BudgetDetails ADD CurrYrActualExpense money
GO

-- Cash flow parameters (bcashflowparameter).
CREATE TABLE cashflowparameter (
  Code int NOT NULL, Auto int, CodeType tinyint, January money, February money, March money, April money, May money,
  June money, July money, August money, September money, October money, November money, December money,
  Account1 numeric(18,0), Account2 numeric(18,0), Account3 numeric(18,0), Account4 numeric(18,0),
  Account5 numeric(18,0), ReceiptPayment smallint, JanuaryAmt money, FebruaryAmt money, MarchAmt money,
  AprilAmt money, MayAmt money, JuneAmt money, JulyAmt money, AugustAmt money, SeptemberAmt money, OctoberAmt money,
  NovemberAmt money, DecemberAmt money, Description varchar(100), PRIMARY KEY (Code)
)
GO

-- GL heads taken into the ratio analysis, by ratio code (bRatioAnalysisAccounts; Status 9 = removed).
CREATE TABLE RatioAnalysisAccounts (
  Auto int NOT NULL,
  Acno numeric(18,0),
  Percentage decimal(9,4),
  Code smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Statistical return working figures (dGLStatisticRep; dates held as yyyyMMdd numbers).
CREATE TABLE NDTLData (
  ANNX1NO int,
  Descr varchar(255),
  ANNX1DT int,
  Amount money,
  ANNX1FLAG varchar(10),
  AmountWORnd money,
  AmountInHN money,
  AmountInTH money,
  AmountInLac money,
  AmountInCr money
)
GO
CREATE TABLE RptGLPLSt (
  RepNo smallint NOT NULL,
  RptFormat smallint,
  PRIMARY KEY (RepNo)
)
GO
CREATE TABLE RptGLStatistic (
  RepNo smallint,
  RepDate int,
  RoundOff smallint,
  WithDecimal smallint,
  RepDate2 int,
  RepDate3 int,
  RepDate4 int,
  RepDate5 int,
  RepDate6 int,
  RepDate7 int,
  RepDate8 int,
  RepDate9 int,
  RepDate10 int
)
GO
CREATE TABLE RptGLStManual (
  RepNo smallint,
  RepDate int,
  ALMNo int,
  Amount money
)
GO
-- When the MIS extracts run and when each last ran (bMisFrequency; one row).
CREATE TABLE MisFrequency (
  MisEnable smallint,
  WeekOfDay smallint,
  GLPL smallint,
  GLPLFreq smallint,
  GLPLExportDate datetime,
  Saving smallint,
  SavingFreq smallint,
  SavingExportDate datetime,
  Currents smallint,
  CurrentFreq smallint,
  CurrentExportDate datetime,
  Advances smallint,
  AdvancesFreq smallint,
  AdvancesExportDate datetime,
  Loan smallint,
  LoanFreq smallint,
  LoanExportDate datetime,
  Deposit smallint,
  DepositFreq smallint,
  DepositExportDate datetime,
  Transactions int,
  TransactionsFreq int,
  TransactionsExportDate datetime,
  Opr int,
  EntryTime datetime,
  EntryNode int
)
GO
-- The accounts whose balances make up a line of a statistical return (dGLStatisticRep).
CREATE TABLE STMAPACNO (
  REPNO int,
  ALMNO int,
  ACNOS varchar(1000),
  ACPERCN decimal(9,4),
  BALCRDR smallint
)
GO
-- Statistical returns built from GL balances (dGLStatisticRep), one row a return.
CREATE TABLE STREPORTMST (
  REPNO int NOT NULL,
  TITLE varchar(200),
  DESCR varchar(255),
  REPHEADER varchar(1000),
  REPFOOTER varchar(1000),
  FORALLBRANCHES smallint,
  REPMERGE smallint,
  PRIMARY KEY (REPNO)
)
GO
-- The lines of a statistical return and how each is worked out (dGLStatisticRep), per return and line.
CREATE TABLE STMAP (
  REPNO int NOT NULL,
  ALMNO int NOT NULL,
  ALMDESC varchar(255),
  ALMFLAG varchar(10),
  FLAGVALUE varchar(100),
  ISPRINT smallint,
  ENTUSERID varchar(20),
  ENTRYDT datetime,
  MODUSERID varchar(20),
  MODIFYDT datetime,
  NETFIGAS varchar(10),
  NEWPAGEBEF smallint,
  SPECIALFLD varchar(100),
  AUTOBRWISE smallint,
  REFNO int,
  BRANCHCODE varchar(100),
  RISKPER decimal(9,4),
  CONVFCT decimal(15,6),
  STDRATIO decimal(9,4),
  SHOWWODECIMAL smallint,
  SHOWWORND smallint,
  RNDEFFECT smallint,
  REFREPNO int,
  CHKRNDFORNO1 int,
  CHKRNDFORNO2 int,
  CRIND varchar(10),
  DRIND varchar(10),
  SHOWLR smallint,
  PRIMARY KEY (REPNO, ALMNO)
)
GO

-- The weekly (Friday) return: its parameters per report and the lines of each report with the GL
-- ranges summed into them (dFriday; dALM and dGLStatisticRep read the return's dates).
CREATE TABLE FridayParameters (
  ReportCode int NOT NULL,
  PreviousDate datetime,
  CurrentDate datetime,
  TypeOfReport smallint,
  PrintingFormat smallint,
  StatmentFrequency smallint,
  DaysForUpdation smallint,
  AmountRoundOff smallint,
  CreateAsciiFile smallint,
  PRIMARY KEY (ReportCode)
)
GO
CREATE TABLE FridayMaster (
  ReportCode int NOT NULL,
  RecordType smallint,
  AcNo int NOT NULL,
  Description varchar(100),
  HeadOfficeCode varchar(20),
  Coloumn smallint,
  TotalItem smallint,
  TotalLevel smallint,
  AccountNature smallint,
  PreviousAmount money,
  CurrentAmount money,
  AmountPercentage decimal(9,4),
  SGlAcno1 numeric(18,0), EGlAcno1 numeric(18,0),
  SGlAcno2 numeric(18,0), EGlAcno2 numeric(18,0),
  SGlAcno3 numeric(18,0), EGlAcno3 numeric(18,0),
  SGlAcno4 numeric(18,0), EGlAcno4 numeric(18,0),
  SGlAcno5 numeric(18,0), EGlAcno5 numeric(18,0),
  SGlAcno6 numeric(18,0), EGlAcno6 numeric(18,0),
  SGlAcno7 numeric(18,0), EGlAcno7 numeric(18,0),
  SGlAcno8 numeric(18,0), EGlAcno8 numeric(18,0),
  SGlAcno9 numeric(18,0), EGlAcno9 numeric(18,0),
  SGlAcno10 numeric(18,0), EGlAcno10 numeric(18,0),
  SGlAcno11 numeric(18,0), EGlAcno11 numeric(18,0),
  SGlAcno12 numeric(18,0), EGlAcno12 numeric(18,0),
  PreviousAccountTotal smallint,
  CurrentAccountTotal smallint,
  Indicator smallint,
  PRIMARY KEY (ReportCode, AcNo)
)
GO
-- Amounts of a base date spread over date buckets for the ALM statements (dALM, dGLStatisticRep).
CREATE TABLE FridayDate (
  BaseDt datetime,
  FromDt datetime,
  ToDate datetime,
  Amount money
)
GO

-- The bank's own investments that the ALM statements spread over their buckets (dALM): deposits
-- placed with correspondent banks, and securities bought, with their type and security masters.
CREATE TABLE IB_CorrBankMaster (
  TranId int NOT NULL,
  BankCode varchar(20),
  BankName varchar(100),
  PRIMARY KEY (TranId)
)
GO
CREATE TABLE IB_BankDeposit (
  Docno int NOT NULL,
  Series varchar(20),
  FDReceiptNo varchar(20),
  CorrBankTranId int,
  Amount money,
  DepositDate datetime,
  MaturityDate datetime,
  WithdrawalDate datetime,
  Authoind smallint,
  Status smallint,
  PRIMARY KEY (Docno)
)
GO
CREATE TABLE IB_SecTypeMaster (
  TranId int NOT NULL,
  TypeCode varchar(20),
  TypeName varchar(100),
  PRIMARY KEY (TranId)
)
GO
CREATE TABLE IB_SecurityMaster (
  SecurityCode int NOT NULL,
  SecurityName varchar(100),
  MaturityDate datetime,
  PRIMARY KEY (SecurityCode)
)
GO
CREATE TABLE IB_SecPurchase (
  TranId int NOT NULL,
  Docno int,
  PurchaseDate datetime,
  WithdrawalDate datetime,
  Authoind smallint,
  Status smallint,
  PRIMARY KEY (TranId)
)
GO
CREATE TABLE IB_SecPurchaseDet (
  TranId int,
  SecurityCode int,
  SecType varchar(20),
  BalAmt money
)
GO
-- Statistical statement lines per report, date and branch (dGLStatisticRep.FillGLPLStBrwise/InsertGLPLSt;
-- ValidateFields reads it by REPDATE and REPNO; dates held as yyyyMMdd numbers, branch "HO" when none).
CREATE TABLE GLPLStData (
  RepNo smallint,
  ALMNo int,
  ALMDesc varchar(255),
  RepDate int,
  Amount money,
  AmountInHN money,
  AmountInTH money,
  AmountInLac money,
  AmountInCr money,
  RefNo int,
  BranchCode varchar(10)
)
GO
-- Print logs of the KYC form and of documents (dVoucherRePrintHistory.GetRecordPrintLog/AddRecordToPrintLog,
-- numbered on AutoNo and saved through UpdateDataTable; clsReport5.GetKYCVoucherPrintHistoryReport).
IF OBJECT_ID('KYCPrintHistory') IS NULL
CREATE TABLE KYCPrintHistory (
  AutoNo int NOT NULL,
  AcNo numeric(18,0),
  OprID int,
  PrintDate datetime,
  PRIMARY KEY (AutoNo)
)
GO
IF OBJECT_ID('VoucherPrintHistory') IS NULL
CREATE TABLE VoucherPrintHistory (
  AutoNo int NOT NULL,
  AcNo numeric(18,0),
  OprID int,
  FunctionID int,
  PrintDate datetime,
  PRIMARY KEY (AutoNo)
)
GO
