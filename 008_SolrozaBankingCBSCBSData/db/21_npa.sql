-- NPA classification and write-off (J21): the asset classes with their overdue ranges and provision
-- rates. Plain SQL Server DDL; columns and types as diNPAParameter and biNPAParameter name them.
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
  PRIMARY KEY (Auto)
)
GO
