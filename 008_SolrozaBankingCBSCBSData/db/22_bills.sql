-- Bills, LC and guarantees (J22): the bills controls (parameters) and customers' bills limits. Plain
-- SQL Server DDL; columns and types as dBillsControl, dBillsLimit and the business classes name them.
-- Batches are split on lines holding just GO.

-- Bills controls (bBillsControl): a bill type's base type, calling code and heads; Code numbered by
-- dBillsControl.
CREATE TABLE BillsControl (
  Code int NOT NULL,
  description varchar(100),
  callingCode varchar(100),
  basetype smallint,
  commincomeplac numeric(18,0),
  postageincomeplac numeric(18,0),
  miscincomeplac numeric(18,0),
  negochgplac numeric(18,0),
  MaxExtDays smallint,
  RefundInterest tinyint,
  commpaidplac numeric(18,0),
  postagepaidplac numeric(18,0),
  miscpaidplac numeric(18,0),
  interestrecplac numeric(18,0),
  odintrecvplac numeric(18,0),
  marginglac numeric(18,0),
  rebateexpplac numeric(18,0),
  discountglac numeric(18,0),
  purchaseglac numeric(18,0),
  obcadvglac numeric(18,0),
  chqreturnchrgplac numeric(18,0),
  GLNo numeric(18,0),
  status smallint,
  BCPOIssueGLAc numeric(18,0),
  OthBankDDIssueGLAc numeric(18,0),
  SelfBrAdvGLAc numeric(18,0),
  SelfBrDDIssueGLAc numeric(18,0),
  InterestPeriod tinyint,
  IntReceivable numeric(18,0),
  Controltype smallint,
  CashGLAccount numeric(18,0),
  PRIMARY KEY (Code)
)
GO

-- Customers' bills limits (bBillsLimit), one row a limit and renewal; the history keeps the row an edit
-- replaces (dBillsLimit.InsRecInHist / RestoreFromHist).
CREATE TABLE BillsLimit (
  branchcode int NOT NULL,
  acno numeric(18,0) NOT NULL,
  limittype int NOT NULL,
  sanctionlimit money,
  usedlimit money,
  sanctiondate datetime,
  renewaldate datetime NOT NULL,
  supervisor int,
  operator int,
  isauthorised smallint,
  status smallint,
  PRIMARY KEY (Acno, LimitType, RenewalDate, BranchCode)
)
GO
CREATE TABLE BillsLimitHistory (
  branchcode int,
  acno numeric(18,0),
  limittype int,
  sanctionlimit money,
  usedlimit money,
  sanctiondate datetime,
  renewaldate datetime,
  supervisor int,
  operator int,
  isauthorised smallint,
  status smallint
)
GO
