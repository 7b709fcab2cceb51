-- Reports (J37): what the report classes read besides the jobs' own tables.

-- Which reports run through a stored procedure (DataCommon.ExecuteByStoredProcedure: Status 1 for the
-- StoredProcedureType code); no row means the report's own queries run.
CREATE TABLE StoredProcParameters (
    Code int NOT NULL PRIMARY KEY,
    Status tinyint NULL
)
GO

-- Monitoring/research codes and the accounts mapped to them (bMonitoringResearchcodeMst, bReseachcodeAcMapping).
CREATE TABLE MonitoringResearchCodeMst (
  Code int NOT NULL,
  AlphaCode varchar(20),
  Description varchar(100),
  PRIMARY KEY (Code)
)
GO
CREATE TABLE ReseachCodeAcMapping (
  AcNo numeric(18,0) NOT NULL,
  ResearchCode int,
  PRIMARY KEY (AcNo)
)
GO
