-- Stand-in schema for SQL Server (not the real server): T-SQL DDL loaded through the SQL Server
-- stand-in (stubs/SqlServer) into PostgreSQL.
-- Interest application (loaded after 25_closure.sql): the further figures the application
-- (bIntApply through dIntCalc.InsertIntApplDtl_FromIntApply) writes on each account's row.
ALTER TABLE IntAppliedDetails ADD FLDSIQInterest money, AccumInterest money, TaxOnCrInt money, TaxOnDrInt money
GO
