-- Reports (J37): what the report classes read besides the jobs' own tables.

-- Which reports run through a stored procedure (DataCommon.ExecuteByStoredProcedure: Status 1 for the
-- StoredProcedureType code); no row means the report's own queries run.
CREATE TABLE StoredProcParameters (
    Code int NOT NULL PRIMARY KEY,
    Status tinyint NULL
)
GO
