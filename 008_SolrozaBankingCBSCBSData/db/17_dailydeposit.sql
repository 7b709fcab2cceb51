-- Stand-in for SQL Server (not the real server): daily deposit (pigmy) agents, collections and PPF,
-- T-SQL as SQL Server would hold them. Columns as bDailyAgent/bDailyDepositTransaction/bAgentAccountMapping/
-- bPPFMaster FillRs name them.
CREATE TABLE DailyAgent (
  BranchCode int NOT NULL,
  Code int NOT NULL,
  AgentName varchar(100),
  Indicator smallint,
  AccountCode numeric(18,0),
  CollectionAccount numeric(18,0),
  EntryDate datetime,
  LastCreditDate datetime,
  CommPattern varchar(20),
  CommSubPatternNo varchar(20),
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  SecurityDepAcno numeric(18,0),
  TDSApplicable smallint,
  AllowDebit money,
  LoginID varchar(50),
  LoginPSW varchar(200),
  DailyLimit money,
  TotalLimit money,
  CommPatternForLien varchar(20),
  CommSubPatternNoForLien varchar(20),
  PRIMARY KEY (BranchCode, Code)
)
GO
-- The daily deposit scheme's control: commission and premature-closure penalty heads, one row a scheme.
CREATE TABLE DailyDepositControl (
  AcType smallint NOT NULL,
  CurrencyCode varchar(10),
  PLCommissionAc numeric(18,0),
  PenaltyOnPremCl real,
  PremPtyRecPLAc numeric(18,0),
  PremPtyStChg money,
  PremWithWithPenal smallint,
  DefaultCustType smallint,
  Operator int,
  Supervisor int,
  Status tinyint,
  IsAuthorised tinyint,
  SecurityDepositMargin real,
  TDSMargin real,
  TDSPayableGLAccount numeric(18,0),
  ReverseAgentCommOnPremature smallint,
  CashWithdrawLimitChecking smallint,
  PrdInMonth smallint,
  RevFromAgent smallint,
  RateForLien money,
  Slab1 money,
  Rate1 money,
  rate2 money,
  ExcessForDailyFreq smallint,
  ExcessForWeeklyFreq smallint,
  PRIMARY KEY (AcType)
)
GO
-- One row a collection of an account on a day (Auto numbered by the data layer's GetNextAutoNo):
-- Status 0 entered, 1 passed, 2 credited by the entry generation, 9 rejected.
CREATE TABLE DailyDepositTransaction (
  Auto int NOT NULL,
  BranchCode int,
  Acno numeric(18,0),
  SerialNumber smallint,
  AgentCode int,
  ImportDate datetime,
  TransactionAmount money,
  TransactionDate datetime,
  Status smallint,
  CommCalculated smallint,
  Operator int,
  Supervisor int,
  Authorised tinyint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE AgentAccountMapping (
  Auto int IDENTITY(1,1) NOT NULL,
  AgentId int,
  AcNo numeric(18,0),
  Status smallint,
  EntryBy int,
  EntryTime datetime,
  AuthorisedStatus smallint,
  AuthorisedBy int,
  AuthorisedTime datetime,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE PPFMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  LoanAmount money,
  LoanInterest money,
  LoanReceivedAmount money,
  LoanReceivedInterest money,
  LoanTakenDate datetime,
  LoanNumberOfInstallment smallint,
  LoanReceivedInstallment smallint,
  MaturityDate datetime,
  ExtdMaturityDate datetime,
  CurrentYearDeposit money,
  CurrentYearNoOfDeposit smallint,
  CurrentYearWithdrawal money,
  AvailableDeposit money,
  AvailableWithdrawal money,
  AvailableDepositInstallment smallint,
  AvailableLoanAmount money,
  PRIMARY KEY (Acno)
)
GO
-- PPF parameters, one row a currency (bPPFControl; account opening reads them).
CREATE TABLE PPFControl (
  Currency varchar(10) NOT NULL,
  MinDepositAmt money,
  MaxDepositAmt money,
  AmtMultipleof smallint,
  InterestRate decimal(9,4),
  MinInstYear smallint,
  MaxInstYear smallint,
  LoanAmtPercentage decimal(9,4),
  WithdrawAmtPercentage decimal(9,4),
  AcTenure int,
  AcExtTenure int,
  Penalty money,
  LoanRepayTenure int,
  LoanAvaTill int,
  WithAvaAfter int,
  SecondAmtPercentage decimal(9,4),
  LoanAvaAfter int,
  SecondWithAvaAfter int,
  PRIMARY KEY (Currency)
)
GO

-- Starting row: the daily deposit account type the code only reads (no class inserts an AccountType row):
-- type 30, deposits (BaseType 6), scheme nature D (the collection lists read it).
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, SchemeNature, DepositPeriodUnit, MinimumPeriod, MaximumPeriod,
  MinimumAmount, MaximumAmount, MultipleOfAmount) VALUES
  (30, 'INR', 6, 'DAILY DEPOSIT', 'DD', 'D', 'M', 1, 60, 10, 10000000, 1)
GO
-- and the PPF account type 31 (deposits, scheme nature P) whose accounts keep a PPFMaster row.
INSERT INTO AccountType (Code, CurrencyCode, BaseType, AccountName, AlphaCode, SchemeNature, DepositPeriodUnit, MinimumPeriod, MaximumPeriod,
  MinimumAmount, MaximumAmount, MultipleOfAmount) VALUES
  (31, 'INR', 6, 'PUBLIC PROVIDENT FUND', 'PPF', 'P', 'M', 180, 180, 500, 150000, 1)
GO

-- Recurring-deposit agents per branch (bRDAgent, saved by branch and agent code).
CREATE TABLE RDAgent (
  BranchCode int NOT NULL,
  Code int NOT NULL,
  AgentName varchar(100),
  Indicator smallint,
  AccountCode numeric(18,0),
  CollectionAccount numeric(18,0),
  EntryDate datetime,
  LastCreditDate datetime,
  CommPattern varchar(20),
  CommSubPatternNo varchar(20),
  CommPatternForLien varchar(20),
  CommSubPatternNoForLien varchar(20),
  Operator int,
  Supervisor int,
  IsAuthorised tinyint,
  SecurityDepAcno numeric(18,0),
  TDSApplicable smallint,
  AllowDebit money,
  LoginID varchar(50),
  LoginPSW varchar(100),
  PRIMARY KEY (BranchCode, Code)
)
GO
