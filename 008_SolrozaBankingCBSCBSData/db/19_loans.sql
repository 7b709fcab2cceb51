-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Loans: loan details, repayment schedule and disbursement schedule, as bLoanDetails,
-- bLoanRepaymentsSchedule and bDisbursementSchedule (007) fill and read them and the data classes
-- dLoanDetails, dLoanRepaymentsSchedule and dDisbursementSchedule (008) select and save them.
-- Batches are split on lines holding just GO.

-- One row per loan account (dLoanDetails.GetRecord ... WHERE Acno = n; saved through UpdateDataTable).
CREATE TABLE LoanDetails (
  BranchCode int,
  Acno numeric(18,0) NOT NULL PRIMARY KEY,
  InstalmentAmount money,
  Principle money,
  DuePrinciple money,
  DueInterest money,
  DueCharges money,
  RecPrinciple money,
  RecInterest money,
  RecCharges money,
  OverDue1 money,
  OverDue2 money,
  OverDue3 money,
  Overdue4 money,
  Overdue5 money,
  FirstInstDate datetime,
  NextInstDate datetime,
  LastDisbDate datetime,
  NumberOfInst int,
  DueInstalment int,
  PaidInstalment int,
  InstFrequency smallint,
  InstallmentType smallint,
  DueSilentInterest money,
  RecSilentInterest money,
  DueSilentPenal money,
  DueSilentCharges money,
  DuePenal money,
  RecPenal money,
  LoanMaturityDate datetime,
  LoanRepPattern varchar(50),
  ShadowPrinciple money,
  ShadowInterest money,
  ShadowPenal money,
  ShadowCharges money,
  LoanType smallint,
  gracePeriodReq bit,
  GracePeriod int,
  SlabReq bit,
  Inst1 int, Inst2 int, Inst3 int, Inst4 int, Inst5 int,
  InstAmt1 money, InstAmt2 money, InstAmt3 money, InstAmt4 money, InstAmt5 money,
  LateIntDue money,
  LateIntRec money,
  SubsidyAmount money,
  InitialPayment money,
  TerminalValue money,
  AMSAllotementNo varchar(50),
  AMSStatus smallint,
  OwnedBy smallint,
  ServiceChgPer decimal(9,4),
  ProcessingChgPattern int,
  ProcessingCharges money,
  ModeofProcessChg smallint,
  processingChgAcNo numeric(18,0),
  IntFreq smallint,
  IntRevers tinyint,
  LoanDepCode smallint,
  DepAmount money,
  isConsortium bit,
  TotalLoanAmt money,
  RespStatus smallint,
  BalloonPercAmt smallint,
  BalloonValue money,
  NoOfBalloonPayments int,
  UnEarnedProfitRebat money,
  BankProfitShare money,
  CustomerProfitShare money,
  ProfitCollectionFreq smallint,
  ConsortiumRefAcNo numeric(18,0),
  LastPenalCalcDate datetime
)
GO

-- One row per instalment (SerialNo from 1); PaymentDate/CreditAmount mark what has been repaid.
CREATE TABLE LoanRepaymentsSchedule (
  BranchCode int,
  AcNo numeric(18,0) NOT NULL,
  SerialNo int NOT NULL,
  InstalmentDate datetime,
  Amount money,
  BalancePrincipal money,
  OverdueOnDueDate money,
  PaymentDate datetime,
  InstalmentType smallint,
  ActiveIndicator smallint,
  Operator int,
  Interest money,
  CreditAmount money,
  Status smallint,
  RepaySchdNo smallint,
  PrincipleBreakUp money,
  IntAppAmt money,
  InterestRecv money,
  PrincipleRecv money,
  PRIMARY KEY (AcNo, SerialNo)
)
GO

-- One row per planned disbursement; ActualDate/ActualAmount once paid out.
CREATE TABLE DisbursementSchedule (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  DisbNo smallint NOT NULL,
  DisbDate datetime,
  DisbAmount money,
  ActualDate datetime,
  ActualAmount money,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  UsedAmount money,
  NoFurtherDisb smallint,
  PRIMARY KEY (Acno, DisbNo)
)
GO

-- Interest rates of an account by rate type (bIntRateMaster; the loan schedule reads the loan rate,
-- RateType 17, in force on the working date); up to 10 amount slabs with their rates.
CREATE TABLE IntRateMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  RateType smallint NOT NULL,
  Auto int NOT NULL,
  CreationDate datetime,
  StartingDate datetime,
  EndingDate datetime,
  Amount1 money,
  Rate1 decimal(9,4),
  Amount2 money,
  Rate2 decimal(9,4),
  Amount3 money,
  Rate3 decimal(9,4),
  Amount4 money,
  Rate4 decimal(9,4),
  Amount5 money,
  Rate5 decimal(9,4),
  Amount6 money,
  Rate6 decimal(9,4),
  Amount7 money,
  Rate7 decimal(9,4),
  Amount8 money,
  Rate8 decimal(9,4),
  Amount9 money,
  Rate9 decimal(9,4),
  Amount10 money,
  Rate10 decimal(9,4),
  ModifiedDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  PRIMARY KEY (Auto)
)
GO

-- Starting rows: a term-loan account type (BaseType 5, loans), which no loan job enters itself.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode) VALUES
  (50, 'INR', 5, 'TERM LOAN', 'TL')
GO

-- Cross-currency legs of a voucher (dTrnCrossCurrency); a voucher read back whose amount differs
-- from its currency amount (the disbursement voucher sets no currency amount) looks its leg up here.
IF OBJECT_ID('TrnCrossCurrency') IS NULL
CREATE TABLE TrnCrossCurrency (
  BranchCode int,
  TrnDate datetime,
  DailyAuto int,
  ScrollID int,
  TDBatchNumber int,
  AcNo numeric(18,0),
  AcNoCurrencyCode varchar(3),
  CurrencyCode varchar(3),
  CrDr smallint,
  Amount money,
  CurrencyAmount money,
  OrigAmount money,
  BuyingRate decimal(18,8),
  SellingRate decimal(18,8),
  OrigBuyingRate decimal(18,8),
  OrigSellingRate decimal(18,8),
  AdjAmount money,
  AdjInd smallint,
  AdjRate decimal(18,8),
  AdjSelPurInd smallint,
  TransactionCode int,
  Particulars varchar(200),
  Status smallint
)
GO

-- Loan parameters of an account type and currency (bLoanAccountTypePara / dLoanAccountTypePara: where
-- actype = n); a limit's check reads the joint-member limit here.
IF OBJECT_ID('AccountTypeLoan') IS NULL
CREATE TABLE AccountTypeLoan (
  AcType smallint NOT NULL,
  CurrencyCode varchar(3) NOT NULL,
  LoanType smallint,
  InstFrequency smallint,
  InstallmentType smallint,
  PeriodOfLoanYear smallint,
  PeriodOfLoanMonth smallint,
  MorotoriumPeriodYear smallint,
  MorotoriumPeriodMonth smallint,
  RatePer decimal(9,4),
  Purpose smallint,
  SubPurpose smallint,
  SubSector smallint,
  PrioritySector smallint,
  SSI smallint,
  GovtGuarantee smallint,
  Refinance smallint,
  AllowChanges smallint,
  BadDebtPareReq smallint,
  CreditGLAc numeric(18,0),
  DebitPLAc numeric(18,0),
  DrIntApplyPeriod smallint,
  ProvFreq smallint,
  ProvDate datetime,
  NextProvDate datetime,
  IsOnlyforMarried smallint,
  IsReceivablePartyDebit smallint,
  IsGoldMaxplus smallint,
  LimitforJointMember money,
  RestrictUnAuthoCrEntry smallint,
  Opr int,
  PRIMARY KEY (AcType, CurrencyCode)
)
GO

-- Pre-closure entries of a loan (bLoanPrecloser / dLoanPreCloser; Auto is the next number).
IF OBJECT_ID('LoanPreCloser') IS NULL
CREATE TABLE LoanPreCloser (
  Auto int NOT NULL PRIMARY KEY,
  BranchCode int,
  AcNo numeric(18,0),
  TrnDate datetime,
  AdjustmentType smallint,
  Amount money,
  Charges money,
  SysCalcCharges money,
  PrecloserCharges money,
  ChargesCommPattern int,
  ChargesCommSubPattern int,
  STChargesVoucherInfo varchar(255),
  NewNoOfInstalment int,
  NewInstAmt money,
  RefDailyAutoNo int,
  RefCashierAutoNo int,
  RefClgAuto int,
  RefClgTrnDate datetime,
  ScrollID int,
  TDBatchNumber int,
  Operator int,
  Supervisor int,
  EntryDate datetime,
  AuthoriseDate datetime,
  EntryNode int,
  AuthorisedNode int,
  Authorised smallint,
  PostingStatus smallint,
  Status smallint
)
GO

-- Loan recovery assigned to an employee (bAccountRecoveryAssign; Auto given by the client).
IF OBJECT_ID('AccountRecoveryMst') IS NULL
CREATE TABLE AccountRecoveryMst (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  EmployeeCode varchar(20),
  EmployeeName varchar(100),
  ClearingBalance money,
  Remarks varchar(255),
  AssignDate datetime,
  Operator int,
  EntryDateTime datetime,
  PRIMARY KEY (Auto)
)
GO
-- Overdue loans put on the day's lists for a caller, field officer or collector (AssignTo = the user)
-- or for the first, second and third notice (dNewDate; Auto numbered by the server; Status 9 = done).
IF OBJECT_ID('AssignmentListCaller') IS NULL
CREATE TABLE AssignmentListCaller (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, AssignTo int, Status smallint, PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AssignmentListFieldOfficer') IS NULL
CREATE TABLE AssignmentListFieldOfficer (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, AssignTo int, Status smallint, PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AssignmentListCollector') IS NULL
CREATE TABLE AssignmentListCollector (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, AssignTo int, Status smallint, PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AssignmentListNotice1') IS NULL
CREATE TABLE AssignmentListNotice1 (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AssignmentListNotice2') IS NULL
CREATE TABLE AssignmentListNotice2 (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
IF OBJECT_ID('AssignmentListNotice3') IS NULL
CREATE TABLE AssignmentListNotice3 (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), TrnDate datetime, Balance money, OverdueAmt money,
  DueDate datetime, DueInst int, AssignFor smallint, Status smallint, PRIMARY KEY (Auto)
)
GO

-- Member banks of a consortium loan (dConsortiumLoanDtl; Auto numbered on the server, as the class
-- sets it on Oracle only).
CREATE TABLE ConsortiumLoanDtl (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), Authorised smallint, BankName varchar(100), Address1 varchar(100),
  Address2 varchar(100), City varchar(50), PinCode varchar(10), ContactPerson varchar(50), EmailID varchar(100),
  ContactNo varchar(30), LoanGiven money, Opr smallint, EntryNode int, Spr smallint, AuthoNode int, Status smallint, PRIMARY KEY (Auto)
)
GO
-- Meetings on a consortium loan (dConsortiumMeetingDtl; Auto numbered on the server, as the class
-- sets it on Oracle only).
CREATE TABLE ConsortiumMeetingDtl (
  Auto int IDENTITY(1,1) NOT NULL, Acno numeric(18,0), Meetingdate datetime, MeetingBy varchar(50), Remarks varchar(255),
  NextMeetingdate datetime, Opr smallint, EntryNode int, PRIMARY KEY (Auto)
)
GO
-- Recovery calls on a loan account and the promises taken (dCallerWorkDetail).
CREATE TABLE CallerWorkDetail (
  Callid int NOT NULL, BatchId int, PhoneNo varchar(30), CallTo varchar(50), CallDate datetime, Acno numeric(18,0),
  Calltime datetime, IsPromise smallint, NotContacted smallint, Promise1 varchar(50), Date1 datetime,
  PromiseAmt1 money, Promise2 varchar(50), Date2 datetime, PromiseAmt2 money, Promise3 varchar(50), Date3 datetime,
  PromiseAmt3 money, NextContactDate datetime, Remarks varchar(255), Status smallint, Opr smallint, EntryNode int,
  PRIMARY KEY (Callid)
)
GO

-- Day-end snapshot of every loan's dues and recoveries (dLoanDetails.TransferToLoanOverDueHistory deletes
-- the day's rows and inserts them again); loan and society reports read it by TrnDate.
CREATE TABLE OverDueHistory (
  TrnDate datetime,
  Acno numeric(18,0),
  DrawingPower money,
  LimitAmount money,
  LimitRenDate datetime,
  DocRenDate datetime,
  StockRenDate datetime,
  InstalmentAmount money,
  Principle money,
  DuePrinciple money,
  DueInterest money,
  DueCharges money,
  RecPrinciple money,
  RecInterest money,
  RecCharges money,
  FirstInstDate datetime,
  NextInstDate datetime,
  LastDisbDate datetime,
  NumberOfInst int,
  DueInstalment int,
  PaidInstalment int,
  InstFrequency smallint,
  InstallmentType smallint,
  DueSilentInterest money,
  RecSilentInterest money,
  DueSilentPenal money,
  DueSilentCharges money,
  DuePenal money,
  RecPenal money,
  LoanMaturityDate datetime,
  LoanRepPattern varchar(20),
  ShadowPrinciple money,
  ShadowInterest money,
  ShadowPenal money,
  ShadowCharges money,
  CustomerNumber numeric(18,0),
  AcStatus smallint,
  OpeningDate datetime,
  ClosingDate datetime,
  OpeningBalance money,
  ClearBalance money,
  PendingClg money,
  NPA smallint,
  NPACode smallint,
  NPAInterest money,
  Overdue money
)
GO
-- Monthly recovery targets given to employees (recovery report).
CREATE TABLE RecoveryAllotment (
  EmpCode int,
  Acno numeric(18,0),
  RecMonth smallint,
  RecYear int,
  Balance money,
  RecoveryTarget money
)
GO
-- Repayment extensions (dRepaymentExtension numbers Auto; the code names no other column).
CREATE TABLE RepaymentExtension (
  Auto int NOT NULL,
  PRIMARY KEY (Auto)
)
GO
-- The principal, interest, penal and charges a loan voucher recovers and leaves due (dDailytransactions.
-- MakeEntryInTrnLoanDetails, bTrnLoanDetails), one row a voucher: keyed by date, voucher auto and branch.
CREATE TABLE TrnLoanDetails (
  TrnDate datetime NOT NULL,
  DailyAuto int NOT NULL,
  BranchCode int NOT NULL,
  Acno numeric(18,0),
  Principle money,
  RecPrinciple money,
  RecInterest money,
  RecPenal money,
  RecCharges money,
  DuePrinciple money,
  DueInterest money,
  DuePenal money,
  DueCharges money,
  DueSilentInterest money,
  DueSilentPenal money,
  DueSilentCharges money,
  Status smallint,
  LateIntDue money,
  LateIntRec money,
  InsuranceChg money,
  AppraisalCharges money,
  RiskFundAmount money,
  PRIMARY KEY (TrnDate, DailyAuto, BranchCode)
)
GO
-- Subsidy on a loan account under a subsidy scheme (bSubsidyDetails), with its forfeiture and inspection.
CREATE TABLE SubsidyDetails (
  AcNo numeric(18,0) NOT NULL,
  BranchCode int,
  SubsidyScheme smallint NOT NULL,
  Amount money,
  AmountCrInd smallint,
  SubsidyAdjDate datetime,
  RefDepositNo varchar(50),
  InterestRate decimal(9,4),
  InterestType smallint,
  StartDate datetime,
  DueDate datetime,
  Remarks varchar(255),
  Status smallint,
  ReceiveAmount money,
  Authorised smallint,
  Operator int,
  Supervisor int,
  EntryNode int,
  EntryDate datetime,
  CorrOpr int,
  CorrSpr int,
  CorrNode int,
  CorrDate datetime,
  ForFeightAmount money,
  ForfeightDate datetime,
  ForfeightRemarks varchar(255),
  FFAuthorised smallint,
  FFOperator int,
  FFSupervisor int,
  FFAuthoNode int,
  FFEntryDate datetime,
  InspectionDate datetime,
  InspectionBy varchar(100),
  InspectionRemarks varchar(255),
  InspAuthorised smallint,
  InspOpr int,
  InspSpr int,
  InspNode int,
  InspDate datetime,
  NonTDRefAcNo numeric(18,0),
  PRIMARY KEY (AcNo, SubsidyScheme)
)
GO
-- Subsidy schemes with their heads and rates (dSubsidyScheme numbers Code).
CREATE TABLE SubsidySchemes (
  Code smallint NOT NULL,
  SchemeName varchar(100),
  Nature varchar(10),
  Percentage decimal(9,4),
  MaxAmount money,
  StartDate datetime,
  EndDate datetime,
  GLReceivable numeric(18,0),
  GLContra numeric(18,0),
  GLSuspense numeric(18,0),
  RefAcType smallint,
  FDIntRate decimal(9,4),
  RatePattern int,
  PRIMARY KEY (Code)
)
GO
-- Subsidy received against a loan account (bSubsidyRecDetails), keyed by account, branch and serial.
CREATE TABLE SubsidyRecDetails (
  AcNo numeric(18,0) NOT NULL,
  BranchCode int NOT NULL,
  SrNo int NOT NULL,
  RecAmount money,
  RecDate datetime,
  EffectInAc smallint,
  TDAcNo numeric(18,0),
  TDDepNo smallint,
  Authorised smallint,
  Operator int,
  Supervisor int,
  NodeId int,
  EntryDate datetime,
  Status smallint,
  AuthoNode int,
  PRIMARY KEY (AcNo, BranchCode, SrNo)
)
GO
-- Late and silent interest and charges a loan voucher recovers (bTrnAdvanceDetails), one row a voucher.
CREATE TABLE TrnAdvanceDetails (
  TrnDate datetime NOT NULL,
  DailyAuto int NOT NULL,
  BranchCode int NOT NULL,
  AcNo numeric(18,0),
  LateIntDue money,
  LateIntRec money,
  SilentIntRec money,
  Silentcharges money,
  SilentPenal money,
  PRIMARY KEY (TrnDate, DailyAuto, BranchCode)
)
GO
-- Murabaha (cost-plus) loan postings with their principal and profit parts (bTrnLoanMurabaha), numbered by Auto.
CREATE TABLE TrnLoanMurabaha (
  Auto int NOT NULL,
  BranchCode int,
  AcNo numeric(18,0),
  DrAcNo numeric(18,0),
  TrnDate datetime,
  Amount money,
  PrincipleAmt money,
  IntAmt money,
  Particulars varchar(255),
  Opr int,
  EntryNode smallint,
  Spr int,
  Authorised smallint,
  AuthoNode smallint,
  Status smallint,
  TDBatchNumber int,
  PRIMARY KEY (Auto)
)
GO

-- Interest rebate worked out on a regularly paid loan (dLoanRebate; bLoanRebate passes it and
-- bAcTypeTransfer repoints it).
CREATE TABLE LoanRebate (
  BranchCode int NOT NULL,
  AcNo numeric(18,0) NOT NULL,
  CalcDate datetime NOT NULL,
  IntApplyDate datetime,
  Amount money,
  AmountRec money,
  LastDtRec datetime,
  InstalmentDate datetime,
  PaymentDate datetime,
  InstRegular smallint,
  InterestPaidRegular money,
  RebatePer decimal(9,4),
  PRIMARY KEY (AcNo, BranchCode, CalcDate)
)
GO
-- Recoveries of a loan's advance (bAcTypeTransfer / dLoanAdvRecovery).
CREATE TABLE LoanAdvRecovery (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  TrnDate datetime,
  AdjustmentType smallint,
  Amount money,
  Charges money,
  SysCalcCharges money,
  ChargesCommPattern int,
  ChargesCommSubPattern int,
  STChargesVoucherInfo varchar(200),
  NewInstAmt money,
  NewNoOfInstalment int,
  ScrollID int,
  TDBatchNumber int,
  RefDailyAutoNo int,
  RefCashierAutoNo int,
  EntryDate datetime,
  EntryNode int,
  Operator int,
  Supervisor int,
  Authorised smallint,
  AuthoriseDate datetime,
  AuthorisedNode int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Guarantee cover of a loan (a credit guarantee scheme) and its claims (dLoanGuarantee).
CREATE TABLE LoanGuarantee (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  TrnDate datetime,
  GuaranteedBy int,
  GuaranteeAmount money,
  BankCode smallint,
  CBCode int,
  CBrCode int,
  ClaimAmount money,
  ClaimDate datetime,
  ClaimRemarks varchar(200),
  MarkBy int,
  MarkDate datetime,
  MarkNode int,
  MarkStatus smallint,
  DailyAuto int,
  TDBatchNumber int,
  EntryNode int,
  Opr int,
  Spr int,
  AuthoNode int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Loans whose recovery notice stops withdrawals (dNewDate marks the loan and its service-charge
-- account at day begin and restores their statuses when unmarked).
CREATE TABLE LoanCollectionWithdrawalStop (
  LoanAcNo numeric(18,0),
  DrServiceChgAcno numeric(18,0),
  MarkDate datetime,
  UnMarkDate datetime,
  Notice1RerNo int,
  LoanAcStatus smallint,
  DrAcStatus smallint
)
GO
-- Loan term codes of the account types (AccountType.LoanTerm; a statistics code table).
CREATE TABLE LoanTerm (
  Code smallint NOT NULL,
  LangId varchar(10) NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code, LangId)
)
GO
-- Charges raised on an overdue loan for a period (bLoanODChargesHistory / dLoanODChargesHistory).
CREATE TABLE LoanODChargesHistory (
  Auto int NOT NULL,
  Acno numeric(18,0),
  FromDate datetime,
  ToDate datetime,
  LastApplyDate datetime,
  DueInstalment int,
  NetDue money,
  Percentage decimal(9,4),
  Charges money,
  Operator int,
  Supervisor int,
  EntryNode int,
  PRIMARY KEY (Auto)
)
GO
-- Fixed-then-floating rate patterns of loans: up to ten periods in months from the first
-- instalment, each with its rate (bLoanRatePatternFixedFloat / dLoanRatePatternFixedFloat).
CREATE TABLE LoanRatePatternFixedFloat (
  Code int NOT NULL,
  Auto int,
  Description varchar(100),
  Month int,
  Upto1 int, Rate1 decimal(9,4),
  Upto2 int, Rate2 decimal(9,4),
  Upto3 int, Rate3 decimal(9,4),
  Upto4 int, Rate4 decimal(9,4),
  Upto5 int, Rate5 decimal(9,4),
  Upto6 int, Rate6 decimal(9,4),
  Upto7 int, Rate7 decimal(9,4),
  Upto8 int, Rate8 decimal(9,4),
  Upto9 int, Rate9 decimal(9,4),
  Upto10 int, Rate10 decimal(9,4),
  Status smallint,
  PRIMARY KEY (Code)
)
GO
-- Charges on an overdue loan by instalments overdue, per account type (bLoanChargePattern / dLoanChargePattern).
CREATE TABLE LoanChargePattern (
  Auto int IDENTITY(1,1) NOT NULL,
  SrNo int NOT NULL,
  AcType smallint NOT NULL,
  FromInst smallint,
  ToInst smallint,
  Percentage decimal(9,4),
  PRIMARY KEY (AcType, SrNo)
)
GO
-- A correction of a loan's details and repayment schedule held until a second user passes it:
-- copies of the LoanDetails and LoanRepaymentsSchedule rows under a correction batch (dLoanDetails).
CREATE TABLE LoanDetailsAuthQueue (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  InstalmentAmount money,
  Principle money,
  DuePrinciple money,
  DueInterest money,
  DueCharges money,
  RecPrinciple money,
  RecInterest money,
  RecCharges money,
  OverDue1 money,
  OverDue2 money,
  OverDue3 money,
  Overdue4 money,
  Overdue5 money,
  FirstInstDate datetime,
  NextInstDate datetime,
  LastDisbDate datetime,
  NumberOfInst int,
  DueInstalment int,
  PaidInstalment int,
  InstFrequency smallint,
  InstallmentType smallint,
  DueSilentInterest money,
  RecSilentInterest money,
  DueSilentPenal money,
  DueSilentCharges money,
  DuePenal money,
  RecPenal money,
  LoanMaturityDate datetime,
  LoanRepPattern varchar(50),
  ShadowPrinciple money,
  ShadowInterest money,
  ShadowPenal money,
  ShadowCharges money,
  LoanType smallint,
  gracePeriodReq bit,
  GracePeriod int,
  SlabReq bit,
  Inst1 int,
  Inst2 int,
  Inst3 int,
  Inst4 int,
  Inst5 int,
  InstAmt1 money,
  InstAmt2 money,
  InstAmt3 money,
  InstAmt4 money,
  InstAmt5 money,
  LateIntDue money,
  LateIntRec money,
  SubsidyAmount money,
  InitialPayment money,
  TerminalValue money,
  AMSAllotementNo varchar(50),
  AMSStatus smallint,
  OwnedBy smallint,
  ServiceChgPer decimal(9,4),
  ProcessingChgPattern int,
  ProcessingCharges money,
  ModeofProcessChg smallint,
  processingChgAcNo numeric(18,0),
  IntFreq smallint,
  IntRevers tinyint,
  LoanDepCode smallint,
  DepAmount money,
  isConsortium bit,
  TotalLoanAmt money,
  RespStatus smallint,
  BalloonPercAmt smallint,
  BalloonValue money,
  NoOfBalloonPayments int,
  UnEarnedProfitRebat money,
  BankProfitShare money,
  CustomerProfitShare money,
  ProfitCollectionFreq smallint,
  ConsortiumRefAcNo numeric(18,0),
  LastPenalCalcDate datetime,
  CorrBatchId int NOT NULL,
  CorrOpr int,
  CorrSpr int,
  CorrNode int,
  CorrDate datetime,
  CorrTime datetime,
  CorrAuthOpr int,
  CorrAuthNode int,
  CorrAuthDate datetime,
  CorrAuthTime datetime,
  CorrAuthorised smallint,
  CorrStatus smallint,
  PRIMARY KEY (CorrBatchId, Acno)
)
GO
CREATE TABLE LoanRepaySchAuthQueue (
  BranchCode int,
  AcNo numeric(18,0) NOT NULL,
  SerialNo int NOT NULL,
  InstalmentDate datetime,
  Amount money,
  BalancePrincipal money,
  OverdueOnDueDate money,
  PaymentDate datetime,
  InstalmentType smallint,
  ActiveIndicator smallint,
  Operator int,
  Interest money,
  CreditAmount money,
  Status smallint,
  RepaySchdNo smallint,
  PrincipleBreakUp money,
  IntAppAmt money,
  InterestRecv money,
  PrincipleRecv money,
  CorrBatchId int NOT NULL,
  CorrOpr int,
  CorrSpr int,
  CorrNode int,
  CorrDate datetime,
  CorrTime datetime,
  CorrAuthOpr int,
  CorrAuthNode int,
  CorrAuthDate datetime,
  CorrAuthTime datetime,
  CorrAuthorised smallint,
  CorrStatus smallint,
  PRIMARY KEY (CorrBatchId, AcNo, SerialNo)
)
GO
-- Life insurance taken against loans, per customer (dLoanInsurance; ClsReport2 sums it).
CREATE TABLE LoanInsurance (
  Auto int NOT NULL,
  CustNo int,
  InsuranceAmount money,
  RenewalDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Loans marked for closing at day end (dLoanDetails), loans whose insurance is to be cancelled for
-- overdues (dNewDate), and instalment-change alerts sent to borrowers (dIntRateMaster).
CREATE TABLE LoanClosingTrn (
  Acno numeric(18,0),
  BranchCode int,
  TrnDate datetime,
  Type smallint,
  Status smallint
)
GO
CREATE TABLE InsuranceCancelList (
  Acno numeric(18,0),
  TrnDate datetime,
  Balance money,
  OverdueAmt money,
  DueDate datetime,
  DueInst int,
  AssignFor smallint,
  Status smallint
)
GO
CREATE TABLE LoanAlert (
  Acno numeric(18,0),
  AlertDate datetime,
  DepositNumber int,
  Amount money,
  Message varchar(500),
  CustomerNumber int
)
GO
-- A government subsidy received on a loan (bLoanSubsidyTrn / dLoanSubsidyTrn).
CREATE TABLE LoanSubsidyTrn (
  Auto int NOT NULL,
  BranchCode int,
  AcNo numeric(18,0),
  TrnDate datetime,
  Amount money,
  ExpectedSubsidyAmount money,
  SubsidyAcNo numeric(18,0),
  NewNoOfInstalment int,
  NewInstAmt money,
  ScrollID int,
  TDBatchNumber int,
  RefDailyAutoNo int,
  RefCashierAutoNo int,
  RefClgAuto int,
  RefClgTrnDate datetime,
  PostingStatus smallint,
  EntryDate datetime,
  EntryNode int,
  Operator int,
  Supervisor int,
  AuthoriseDate datetime,
  AuthorisedNode int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- A murabaha (cost-plus sale) financing through its steps: advance, purchase, contract, each entered
-- and passed (bLoanTrnMurabaha / dLoanTrnMurabaha).
CREATE TABLE LoanTrnMurabaha (
  Auto int IDENTITY(1,1) NOT NULL,
  AcNo numeric(18,0),
  BranchCode int,
  TrnDate datetime,
  CurrencyCode varchar(10),
  AdvPayGLAc numeric(18,0),
  InsuranceGLAc numeric(18,0),
  PayorderGL numeric(18,0),
  AdvancePaymentAmt money,
  InsuranceAmt money,
  AdvParticulars varchar(200),
  AdvOpr int,
  AdvEntryNode smallint,
  AdvSpr int,
  AdvAuthoNode smallint,
  AdvAuthorised smallint,
  PurchaseAc numeric(18,0),
  PurchaseAmt money,
  PurchaseDate datetime,
  pParticulars varchar(200),
  pOpr int,
  pEntryNode smallint,
  pSpr int,
  pAuthoNode smallint,
  pAuthorised smallint,
  CotractDate datetime,
  ProfitRecvAc numeric(18,0),
  SalesAc numeric(18,0),
  SalesAmt money,
  ProfitAmt money,
  ProfitPLAcno numeric(18,0),
  cParticulars varchar(200),
  cOpr int,
  cEntryNode smallint,
  cSpr int,
  cAuthoNode smallint,
  cAuthorised smallint,
  fParticulars varchar(200),
  fOpr int,
  fEntryNode smallint,
  fSpr int,
  fAuthoNode smallint,
  fAuthorised smallint,
  PaymentMode tinyint,
  VendorCode int,
  TrfAccount numeric(18,0),
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Loans against deposits: the rate over the deposit's rate per loan and deposit type
-- (bLoanDepositPara / dLoanDepositPara).
CREATE TABLE LoanDepositPara (
  Auto smallint NOT NULL,
  LoanAcType smallint,
  DepositAcType smallint,
  DeductionType smallint,
  Rate decimal(9,4),
  RatePattern smallint,
  PRIMARY KEY (Auto)
)
GO
-- The interest rebate on regularly paid loans: its rate and heads (bLoanRebatParameter; dLoanRebate reads it).
CREATE TABLE LoanRebatePara (
  Code int NOT NULL,
  InstPaidDay int,
  MinInst int,
  CalculateOn int,
  CalculateOnCloseAc int,
  RebatePer decimal(9,4),
  PayorderAc numeric(18,0),
  RebatePLAcNo numeric(18,0),
  RebateRecGLAcno numeric(18,0),
  PRIMARY KEY (Code)
)
GO
-- Loan pre-closure parameters by account type, currency and from-month (iCBSData reads and deletes them
-- by AcType and CurrencyCode and saves them through UpdateDataTable; the code names no other column).
CREATE TABLE LoanPreCloserPara (
  AcType smallint NOT NULL,
  CurrencyCode varchar(10) NOT NULL,
  FromMonth int NOT NULL,
  PRIMARY KEY (AcType, CurrencyCode, FromMonth)
)
GO
-- The columns bLoanRebate writes into LoanRebate (saved through dLoanRebate's UpdateDataTable) that its CREATE
-- lacks; clsReport4.GetLoanRebateAppReport lists them.
ALTER TABLE LoanRebate ADD AcName varchar(100)
GO
ALTER TABLE LoanRebate ADD InterestAmount money
GO
ALTER TABLE LoanRebate ADD RebateAmount money
GO
ALTER TABLE LoanRebate ADD RebateForInst int
GO
ALTER TABLE LoanRebate ADD ODueInst int
GO
ALTER TABLE LoanRebate ADD PeriodFrom datetime
GO
ALTER TABLE LoanRebate ADD PeriodTo datetime
GO
ALTER TABLE LoanRebate ADD Opr int
GO
-- The repayment schedule of a deferred payment guarantee, one row per instalment (bDPGRepaymentSchd,
-- bGuaranteeIssue; dDPGRePaymentSchd numbers added rows by max(Auto)+1).
CREATE TABLE DPGRepaymentSchd (
  Auto int NOT NULL,
  Acno numeric(18,0),
  GuaranteeNo int,
  InstallmentNo smallint,
  InstallmentAmount money,
  InstallmentDueDate datetime,
  InstallmentPaidDate datetime,
  InstamentPaidBy varchar(50),
  InstrumentNo varchar(50),
  PRIMARY KEY (Auto)
)
GO
