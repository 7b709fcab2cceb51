-- Reports (J37): what the report classes read besides the jobs' own tables.

-- Which reports run through a stored procedure (DataCommon.ExecuteByStoredProcedure: Status 1 for the
-- StoredProcedureType code); no row means the report's own queries run.
CREATE TABLE StoredProcParameters (
    Code int NOT NULL PRIMARY KEY,
    Status tinyint NULL
)
GO

-- Loan type headings the society reports group account types under (clsSociety; ActypeMap.MapCode).
CREATE TABLE LoanTypeHeader (
  Code smallint NOT NULL,
  Descr varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Accounts left out of the large cash transaction report (ClsReportHO).
CREATE TABLE LCTRExcludeAcNo (
  AcNo numeric(18,0)
)
GO
