-- Reports (J37): what the report classes read besides the jobs' own tables.

-- Which reports run through a stored procedure (DataCommon.ExecuteByStoredProcedure: Status 1 for the
-- StoredProcedureType code); no row means the report's own queries run.
CREATE TABLE StoredProcParameters (
    Code int NOT NULL PRIMARY KEY,
    Status tinyint NULL
)
GO

-- Consumer loan securities (reports).
CREATE TABLE Consumer_Security (

)
GO
-- Deposit insurance codes (reports join on accountcodes.agentcode).
CREATE TABLE dicgc (
  Code int NOT NULL, Descr varchar(100), PRIMARY KEY (Code)
)
GO
-- Deposits held as security (reports).
CREATE TABLE DepositSecMast (
  DepositAmount money, DepositNumber smallint, MaturityDate datetime, AccountNo numeric(18,0), SecurityId int,
  SecurityBaseCode smallint
)
GO
-- Messages printed on card statements (dCardTrnDetailFile).
CREATE TABLE CardStatementMessages (
  EffectiveDate datetime, Message text, Status smallint
)
GO
-- Card transaction types (dCardTrnDetailFile).
CREATE TABLE CardTrnTypes (
  Code int, Description varchar(100)
)
GO
