-- Inspections and audits of advance accounts (J35: bInspectionTransaction / dInspectionTransaction),
-- numbered by the server; Authorised 1 once passed or rejected, StatusInd 9 rejected, Status 2 negative.
CREATE TABLE InspectionTransaction (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  Acno numeric(18,0), BranchCode int, CustNo int, SecurityCrLineNo smallint, LimitNo smallint,
  DoneBy varchar(60), Remark1 varchar(200), Remark2 varchar(200), Remark3 varchar(200),
  InspectionDate datetime, NextDueDate datetime, Status smallint,
  IsThirdParty tinyint, AuditFirm varchar(60), Auditby varchar(60), FirmAppointmentdate datetime,
  Operator int, EntryDate datetime, Supervisor int, AuthoriseDate datetime, StatusInd smallint, Authorised smallint
)
GO
