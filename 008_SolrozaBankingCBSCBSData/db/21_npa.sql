-- NPA classification and write-off: the asset classes with their overdue ranges and provision
-- rates, the reasons, the classification and provision records, loan interest and write-offs.
-- Plain SQL Server DDL; columns and types as the iNPA*/dInterestMaster/dTrnWrittenOff classes name them.
-- Batches are split on lines holding just GO.

-- NPA asset classes (biNPAParameter; Auto numbered by diNPAParameter, Status 1 for the classes in use).
CREATE TABLE iNPAParameter (
  Auto int NOT NULL,
  Code smallint,
  Classification varchar(100),
  StartRangeInstallment int,
  EndRangeInstallment int,
  StartRangeInterest int,
  EndRangeInterest int,
  StartAcType smallint,
  EndAcType smallint,
  AmtProRate money,
  IntProRate money,
  StartAmount money,
  EndAmount money,
  CreatDate datetime,
  Operator int,
  Supervisor int,
  AuthoriseDate datetime,
  Status smallint,
  StdAssets smallint,
  MarkAcAsNPA smallint,
  DrIntIndicator smallint,
  PnlIntIndicator smallint,
  IntProvFreq smallint,
  PrinProvFreq smallint,
  PrinProvReqd smallint,
  PrinProvOn smallint,
  UnSecAmtProvRate money,
  InstallmentsForProjection int,
  ReverseNotRequired smallint,
  NPADateAsPerStartRange smallint,
  NPASubCode smallint,
  StartRangeReceivable int,
  EndRangeReceivable int,
  ReceivableIntReversReq smallint,
  PRIMARY KEY (Auto)
)
GO

-- The NPA reasons bNpaCal tests, by their fixed codes (3 = instalment overdue); LoanApply/AdvApply 1
-- apply a reason to loans/advances. The code numbers them itself, so they are starting data.
CREATE TABLE iNPAReason (
  Code smallint NOT NULL,
  Description varchar(100),
  Calculation varchar(200),
  LoanApply smallint,
  AdvApply smallint,
  PRIMARY KEY (Code)
)
GO
INSERT INTO iNPAReason (Code, Description, LoanApply, AdvApply) VALUES (3, 'INSTALMENT OVERDUE', 1, 1)
GO

-- Reasons switched on per account type (biNPAINTIndicator; -1 = on, Reason11 1 = on).
CREATE TABLE iNPAIntIndicator (
  AcType smallint NOT NULL,
  Reason1 smallint, Reason2 smallint, Reason3 smallint, Reason4 smallint, Reason5 smallint, Reason6 smallint,
  Reason7 smallint, Reason8 smallint, Reason9 smallint, Reason10 smallint, Reason11 smallint,
  PRIMARY KEY (AcType)
)
GO

-- An account's NPA classification (biNPAAcMaster; Status 1 current, 9 superseded).
CREATE TABLE iNPAAcMaster (
  Auto int NOT NULL,
  Branchcode int,
  Acno numeric(18,0),
  DateofCal datetime,
  EffDate datetime,
  NormalDate datetime,
  NpaCode smallint,
  NPASubCode smallint,
  NpaReasion1 smallint, NpaReasion2 smallint, NpaReasion3 smallint, NpaReasion4 smallint, NpaReasion5 smallint,
  NpaReasion6 smallint, NpaReasion7 smallint, NpaReasion8 smallint, NpaReasion9 smallint, NpaReasion10 smallint,
  NpaReasion11 smallint,
  Operator int,
  Supervisor int,
  Status smallint,
  IsReversed smallint,
  IsFromMovement smallint,
  PRIMARY KEY (Auto)
)
GO

-- Provisions booked on an NPA account (biNPAProvisionMaster; NpaNature 1 interest, 2 principal, 3 unsecured).
CREATE TABLE iNPAProvisionMaster (
  Auto int NOT NULL,
  Acno numeric(18,0),
  DateofCalculation datetime,
  NpaCode smallint,
  NPASubCode smallint,
  BaseAmount money,
  ProvisionRate money,
  Provision money,
  NpaNature smallint,
  NetAmount money,
  GlPlAcRef numeric(18,0),
  ReversAmount money,
  LastDateofRevers datetime,
  Operator int,
  Supervisor int,
  Status smallint,
  IsReversed smallint,
  ToGenerateVoucher smallint,
  PRIMARY KEY (Auto)
)
GO

-- Interest applied to a loan and what of it was received (dInterestMaster).
IF OBJECT_ID('InterestMaster') IS NULL
CREATE TABLE InterestMaster (
  Auto int NOT NULL,
  Acno numeric(18,0),
  IntApplyDate datetime,
  IntNature smallint,
  Amount money,
  EffDate datetime,
  AmountRec money,
  ReverseAmount money,
  WaiveAmount money,
  TaxAmount money,
  TaxRate decimal(9,4),
  TaxRecAmount money,
  NetAmount money,
  Particular varchar(200),
  LastDtRec datetime,
  InterestType smallint,
  Status smallint,
  NpaStatus smallint,
  NpaDate datetime,
  PRIMARY KEY (Auto)
)
GO

ALTER TABLE AccountMaster ADD LastReceivableRecDate datetime
GO

-- Write-offs of a loan's dues, entered and passed (bTrnWrittenOff; Auto from dTrnWrittenOff.GetNextAutoID).
CREATE TABLE TrnWrittenOff (
  Auto int NOT NULL,
  TrnDate datetime,
  BranchCode int,
  Acno numeric(18,0),
  Amount money,
  Charges money,
  Interest money,
  Principle money,
  MemoDetails varchar(200),
  Particulars varchar(200),
  ScrollID int,
  TDBatchNumber int,
  VoucherType smallint,
  VoucherTakenFrom smallint,
  Operator int,
  Supervisor int,
  RefDailyAutoNo int,
  NewInstAmt money,
  Status smallint,
  CurrencyCode varchar(10),
  CurrencyAmount money,
  CurrencyRate money,
  Authorised smallint,
  NewNoOfInstalment int,
  Int7Charges money,
  Insurance money,
  EntryType smallint,
  WriteOffAuto numeric(18,0),
  Writeoffby smallint,
  fromdate datetime,
  todate datetime,
  SilentCharges money,
  int7Penal money,
  PRIMARY KEY (Auto)
)
GO

-- A written-off loan's dues as they stood (dTrnWrittenOff.TransferToLoanOverDueHistoryWrittenOff copies
-- them from LoanDetails/AccountMaster/Accounts before the loan is re-planned).
CREATE TABLE Overduehistory_writtenoff (
  TrnDate datetime, Acno numeric(18,0), DrawingPower money, LimitAmount money, LimitRenDate datetime, DocRenDate datetime,
  StockRenDate datetime, InstalmentAmount money, Principle money, DuePrinciple money, DueInterest money, DueCharges money,
  RecPrinciple money, RecInterest money, RecCharges money, FirstInstDate datetime, NextInstDate datetime, LastDisbDate datetime,
  NumberOfInst int, DueInstalment int, PaidInstalment int, InstFrequency smallint, InstallmentType smallint,
  DueSilentInterest money, RecSilentInterest money, DueSilentPenal money, DueSilentCharges money, DuePenal money, RecPenal money,
  LoanMaturityDate datetime, LoanRepPattern varchar(50), ShadowPrinciple money, ShadowInterest money, ShadowPenal money,
  ShadowCharges money, CustomerNumber int, AcStatus smallint, OpeningDate datetime, ClosingDate datetime, OpeningBalance money,
  ClearBalance money, PendingClg money, NPA smallint, NPACode smallint, NPAInterest money
)
GO

-- A loan's repayment schedule as it stood before a write-off or renewal re-planned it (columns and order
-- as dLimitAccount's copy from LoanRepaymentsSchedule names them).
IF OBJECT_ID('LoanRepaySchHistory') IS NULL
CREATE TABLE LoanRepaySchHistory (
  BranchCode int, Acno numeric(18,0), SerialNo int, InstalmentDate datetime, Amount money, BalancePrincipal money,
  OverdueOnDueDate money, PaymentDate datetime, InstalmentType smallint, ActiveIndicator smallint, Operator int, Status smallint,
  Interest money, CreditAmount money, RepaySchdNo smallint, PrincipleBreakUp money, Principlerecv money, InterestRecv money
)
GO

-- NPA classification projected ahead for an account (dINPAAcMaster, dNpaCal; the NPA projection
-- report of clsReport5 reads it).
CREATE TABLE iNPAProjectedAcMaster (
  Auto int NOT NULL,
  Branchcode int,
  Acno numeric(18,0),
  DateofCal datetime,
  EffDate datetime,
  NormalDate datetime,
  Projecteddate datetime,
  NpaCode smallint,
  NPASubCode smallint,
  NpaReasion1 smallint, NpaReasion2 smallint, NpaReasion3 smallint, NpaReasion4 smallint, NpaReasion5 smallint,
  NpaReasion6 smallint, NpaReasion7 smallint, NpaReasion8 smallint, NpaReasion9 smallint, NpaReasion10 smallint,
  DocRenewalPrd int,
  LmtRenewalPrd int,
  OverDueInstallmentPrd int,
  OverDueInterestPrd int,
  ExcessDPPrd int,
  StockRenPrd int,
  DueInterestChgRecPrd int,
  NoofOverDueInstalment int,
  OverdueAmt money,
  SanctionLimit money,
  DrawingPower money,
  OverdueInterest money,
  OverduePenal money,
  MinAmtToRecover money,
  Operator int,
  Supervisor int,
  Status smallint,
  IsReversed smallint,
  PRIMARY KEY (Auto)
)
GO

-- Older NPA tables that the reports and dNPAIntMaster/dNpaAcMaster/dNpaCal still read beside the iNPA* ones.
-- Asset classes with their provision rates (dNPAParameter; Status 1 for the classes in use).
CREATE TABLE NPAParameter (
  Auto int NOT NULL,
  Code smallint,
  Classification varchar(100),
  AmtProRateLoan money,
  IntProRateLoan money,
  AmtProRateAdvance money,
  IntProRateAdvance money,
  Operator int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- NPA reasons by number (dNPAReasion).
CREATE TABLE NPAReasion (
  Code smallint NOT NULL,
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Asset classes by code as the society and deposit reports name them.
CREATE TABLE NPA (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Sub-classes of an NPA class (bNPASubCode, numbered by Auto).
CREATE TABLE NPASubCodeMst (
  Auto int NOT NULL,
  NPACode smallint,
  NPASubCode smallint,
  Name varchar(100),
  PRIMARY KEY (Auto)
)
GO
-- Classification records per account (bNpaAcMaster).
CREATE TABLE NPAAcMaster (
  Auto int NOT NULL,
  Branchcode int,
  Acno numeric(18,0),
  DateofCal datetime,
  EffDate datetime,
  NormalDate datetime,
  NpaCode smallint,
  NpaReasion1 smallint,
  NpaReasion2 smallint,
  NpaReasion3 smallint,
  NpaReasion4 smallint,
  NpaReasion5 smallint,
  NpaReasion6 smallint,
  NpaReasion7 smallint,
  NpaReasion8 smallint,
  NpaReasion9 smallint,
  NpaReasion10 smallint,
  Operator int,
  Supervisor int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Provisions per account (dNPAProvisionMaster; NpaNature 2 principal, else interest).
CREATE TABLE NPAProvisionMaster (
  Auto int NOT NULL,
  Acno numeric(18,0),
  DateofCalculation datetime,
  NpaCode smallint,
  BaseAmount money,
  ProvisionRate money,
  Provision money,
  GlPlAcRef numeric(18,0),
  NpaNature smallint,
  NetAmount money,
  Status smallint,
  ReversAmount money,
  LastDateofRevers datetime,
  Operator int,
  Supervisor int,
  PRIMARY KEY (Auto)
)
GO
-- Interest booked on NPA accounts and what of it came in (bNPAIntMaster).
CREATE TABLE NPAIntMaster (
  Auto int NOT NULL,
  AcNo numeric(18,0),
  ApplyDate datetime,
  IntNature smallint,
  Amount money,
  EffDate datetime,
  AmountRec money,
  LastDtRec datetime,
  ReverseAmount money,
  ReverseDate datetime,
  WaiveAmount money,
  WaiveDate datetime,
  NetAmount money,
  Particular varchar(100),
  Status smallint,
  NormalDate datetime,
  PRIMARY KEY (Auto)
)
GO
-- Provision heads per account type and class (bNPAProvisionAcTypeMapping).
CREATE TABLE NPAProvisionAcCtl (
  Auto int NOT NULL,
  AcType smallint,
  CurrencyCode varchar(10),
  NPACode smallint,
  ProvisionAcType smallint,
  NPAProvisionAcNo numeric(18,0),
  NPAExpenseAcno numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- NPA run snapshot per working day (the NPA report's stored procedure and clsReport3 insert it).
CREATE TABLE NPAHistory (
  Acno numeric(18,0),
  Name varchar(100),
  Limit money,
  Sanctdt datetime,
  Trndate datetime,
  NoDays int,
  Nparundate datetime,
  ClearBalance money,
  UnservInt money,
  IntProvRate money,
  IntProv money,
  PrinProvRate money,
  PrinProv money,
  Classification varchar(100),
  PriProEqRate money,
  PriProReqAmount money,
  NPACode smallint,
  WorkingDate datetime,
  Actype smallint,
  BranchCode int,
  NPASubCode smallint
)
GO
