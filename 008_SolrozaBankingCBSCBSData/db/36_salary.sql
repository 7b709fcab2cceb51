-- Stand-in schema for the SQL Server stand-in (not the real server): staff salary batches (bStaffSalary /
-- dStaffSalary), one row per credit of a salary file, numbered by the server; Authorised/Status 1 once
-- passed, Status 9 rejected. AccCheck maps an old account number to its new one (GetNewAcNo).
CREATE TABLE StaffSalary (
  Auto int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  AccountNo numeric(18,0), Name varchar(100), Salary money, TrnDate datetime, FileName nvarchar(200), FileType smallint,
  Operator int, Supervisor int, Authorised smallint, Status smallint, BranchCode int, DebitAcno numeric(18,0),
  TDBatchNumber int, ChequeNumber int, ChequeDate datetime, ModuleType int, ReturnReason int,
  ReturnChgPattern varchar(100), RecurnCharges money
)
GO
IF OBJECT_ID('AccCheck') IS NULL CREATE TABLE AccCheck (OriginalAccNo varchar(30) NOT NULL PRIMARY KEY, NewAccNo varchar(30))
GO
-- The entries of a CMS daily collection batch (bCMSCollectionTrans / dCMSCollectionTrans), one per
-- cash, clearing, transfer or OCC voucher of the batch (TrnType 1, 2, 3, 9); dCMSCollectionTrans numbers
-- Auto. Authorised 1 once the batch is passed (Status 9 rejected); DailyAuto is the posted voucher.
CREATE TABLE CMSCollectionTrans (
  Auto int NOT NULL PRIMARY KEY,
  TrnDate datetime, BranchCode int, BatchId int, CollAgentCode int, TrnType smallint, CrDR smallint,
  AcNo numeric(18,0), Amount money, ChequeNo int, ChequeDate datetime, ClgType smallint, BankCode smallint,
  ClgBranch int, Particulars varchar(200), DrawerName varchar(100), RefNo int, DealerNo int,
  ReceiptPrint smallint, SMSAlert smallint, EMail smallint, TrfAcNo numeric(18,0), Opr int, Spr int,
  Authorised smallint, EntryTime datetime, EntryNode smallint, Status smallint, AuthoNode int,
  AuthoTime datetime, DailyAuto int
)
GO

-- CMS collection requests sent to a collection agent (dCMSRequestMapping).
CREATE TABLE CMSRequestMapping (
  BatchId int NOT NULL, RequestNo int NOT NULL, CMSAgentCode int, RequestType smallint, Operator int, Supervisor int,
  EntryTime datetime, EntryNode int, AuthoTime datetime, AuthoNode int, Authorised smallint, Status smallint,
  CollectionBatchId int, SendSMStoCust varchar(50), SendSMStoAgent varchar(50), WorkingDate datetime,
  AlertBankShortName varchar(100), BankShortName varchar(100), EmailAlert smallint, Email varchar(100),
  EmailSubject varchar(200), PRIMARY KEY (BatchId, RequestNo)
)
GO
-- Deposits booked from salary (dDepositBooking).
CREATE TABLE DepositBooking (
  AutoNo int NOT NULL, ClgTrnBranch int, ClgTrnAuto int, ClgTrnDate datetime, BranchCode int, Status smallint,
  Acno numeric(18,0), Scheme smallint, ReceiptNumber varchar(50), DepositAmount money, DepositDate datetime,
  DepositSource smallint, PeriodMonth smallint, PeriodDays smallint, Dicgcfees smallint, ITCode smallint,
  Country smallint, FEAmount money, FERate decimal(9,4), FECurrency smallint, PartWithdrawalTotal smallint,
  PartWithdrawal money, PartwithdrawalDue money, PartwithdrawalPaid money, PartwithdrawalTax money,
  PartWithdrawalDate datetime, PartWithrawalMaturity money, InterestIndicator smallint, InterestPattern smallint,
  InterestRate decimal(9,4), InterestFrequency smallint, InterestAmount money, InterestProvision money,
  InterestPaid money, ProvisionDate datetime, ProvisionDueDate datetime, InterestPaidDate datetime,
  InterestReference smallint, MaturityAmount money, MaturityDate datetime, InstallmentFrequency smallint,
  InstallmentAmount money, DueInstallament smallint, PaidInstallment smallint, InstallmentPaidDate datetime,
  InstallmentDueDate datetime, PenalPattern smallint, PenalAmount money, OverDueDate datetime, ClosingAmount money,
  ClosingDate datetime, ClosingSource smallint, FERateClosing decimal(9,4), PaymentMode smallint, Agent int,
  Tds smallint, CummulativeTax money, YearlyTax money, FiscalAmount money, ExcessInterest money,
  MaturityProvision money, Product money, AccumulateInterest money, TdsMaturity money, MaturityProvDate datetime,
  OriginalDepoDate datetime, OriginalReceiptNo varchar(50), DateOfDeposit datetime, RenewalDate datetime,
  NoOfRenewal smallint, TotalRenewal smallint, SBLinkBranchCode int, SBLinkAccount numeric(18,2), FirstDeposit money,
  RDtoFDLinkBranchCode int, RDtoFDLinkAccount numeric(18,2), ByOldRate decimal(9,4), IntFrequency smallint,
  FDRprinted smallint, FDRinCostody smallint, Lien smallint, LienReference smallint, InterestPayment smallint,
  ReceiptPrintCnt smallint, LastPrintDate datetime, IsFwdChqIssued tinyint, InterestCreditToAccount numeric(18,2),
  MaturityCrAcNo numeric(18,0), TDSFromAcNo numeric(18,0), RenewInstruction smallint, RenewalPeriodDays smallint,
  RenewalPeriodMonth smallint, RenewWithInterest smallint, EnticipatedInterest money, EnticipatedTDS money,
  ReceiptInCustody tinyint, CustodyDate datetime, CustodyRemarks varchar(100), CustodyOperator smallint,
  CustodySupervisor smallint, IsCustodyAuthorised tinyint, CustodyRevokeDate datetime,
  CustodyRevokeOperator smallint, CustodyRevokeSupervisor smallint, IsCustodyRevokeAuthorised tinyint,
  RevokeNode int, CustodyNode int, ExtConvRenInd tinyint, IntThroughECS tinyint, ECSRefAuto int,
  FDODActivated tinyint, TDSRecoverable money, IntCrAcNo1 numeric(18,0), IntCrPerc1 money, IntCrAcNo2 numeric(18,0),
  IntCrPerc2 money, IntCrAcNo3 numeric(18,0), IntCrPerc3 money, IntCrAcNo4 numeric(18,0), IntCrPerc4 money,
  IntCrAcNo5 numeric(18,0), IntCrPerc5 money, MatCrAcNo1 numeric(18,0), MatCrPerc1 money, MatCrAcNo2 numeric(18,0),
  MatCrPerc2 money, MatCrAcNo3 numeric(18,0), MatCrPerc3 money, MatCrAcNo4 numeric(18,0), MatCrPerc4 money,
  MatCrAcNo5 numeric(18,0), MatCrPerc5 money, PostingStatus smallint, DailyAuto int, Dailytrndate datetime,
  DepNo smallint, NomNm1 varchar(50), NomRelCd1 int, NomRelNm1 varchar(50), NomBirthDate1 datetime, NomPerc1 money,
  NomCustNo1 int, NomNm2 varchar(50), NomRelCd2 int, NomRelNm2 varchar(50), NomBirthDate2 datetime, NomPerc2 money,
  NomCustNo2 int, NomNm3 varchar(50), NomRelCd3 int, NomRelNm3 varchar(50), NomBirthDate3 datetime, NomPerc3 money,
  NomCustNo3 int, NomNm4 varchar(50), NomRelCd4 int, NomRelNm4 varchar(50), NomBirthDate4 datetime, NomPerc4 money,
  NomCustNo4 int, NomNm5 varchar(50), NomRelCd5 int, NomRelNm5 varchar(50), NomBirthDate5 datetime, NomPerc5 money,
  NomCustNo5 int, Remarks1 varchar(100), RemarksType1 int, Remarks2 varchar(100), RemarksType2 int,
  TenderDepositName varchar(100), RefAuto varchar(50), RefDate datetime, RefBranchCode int, LoanAcNo numeric(18,0),
  InstructionAmount money, EntryNode int, Operator int, ChequeNumber int, CurrencyCode varchar(10),
  InstrAmount money, LoanAcStatus smallint, LoanAcRemarks varchar(100), RefAcNo numeric(18,0), RefInstrAmount money,
  RefInstructionAmount money, RefAcStatus smallint, RefAcRemarks varchar(100), Amount money, PRIMARY KEY (AutoNo)
)
GO
-- CMS collection agents mapped to accounts (cMasters).
CREATE TABLE CMSCollAgentMapping (
  Auto int NOT NULL, CollectionAgentCode int, BatchId int, CBSAcNo numeric(18,0), MapIndicator smallint,
  MappingNo int, Operator int, Supervisor int, EntryTime datetime, EntryNode smallint, AuthoTime datetime,
  AuthoNode smallint, Authorised smallint, Status smallint, UserDeptWiseAutho smallint, PRIMARY KEY (Auto)
)
GO
-- Cities a CMS collection agent serves (bCMSCollAgentCityMap).
CREATE TABLE CMSCollAgentCityMap (
  CollectionAgentCode int NOT NULL, CityCode int NOT NULL, Operator int, Supervisor int, EntryNode int,
  EntryTime datetime, AuthoNode int, AuthoTime datetime, Authorised smallint, Status smallint, CorrectionOpr int,
  CorrectionSpr int, UserDeptWiseAutho smallint, PRIMARY KEY (CollectionAgentCode, CityCode)
)
GO

-- Staff of other banks with their limits, and the earlier versions (bOtherBankEmpMaster).
CREATE TABLE OtherBankEmpMaster (
  BranchCode int,
  Acno numeric(18,0) NOT NULL,
  EmpCode varchar(20) NOT NULL,
  EmpName varchar(100),
  Branch varchar(100),
  Designation varchar(100),
  Limit money,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Acno, EmpCode)
)
GO
CREATE TABLE OtherBankEmpMasterHistory (
  BranchCode int,
  Acno numeric(18,0),
  EmpCode varchar(20),
  EmpName varchar(100),
  Branch varchar(100),
  Designation varchar(100),
  Limit money,
  Opr int,
  Spr int,
  Authorised smallint,
  Status smallint
)
GO
-- Salary bags received from an organisation's department for payment (bSalaryBagDetails), numbered by Auto.
CREATE TABLE SalaryBagDetails (
  Auto int NOT NULL,
  BranchCode int,
  OrgCode smallint,
  DeptCode int,
  ReferenceNo varchar(50),
  ReceiveDate datetime,
  CurrencyCode varchar(10),
  DebitAcNo numeric(18,0),
  Amount money,
  ExecutionDate datetime,
  Remarks varchar(255),
  Operator int,
  EntryNode int,
  EntryDate datetime,
  Authorised smallint,
  Status smallint,
  Supervisor int,
  AuthoNode int,
  AuthoDateTime datetime,
  TotalEmp smallint,
  POAccount numeric(18,0),
  PRIMARY KEY (Auto)
)
GO
-- The employees' salaries of a salary bag and how each was paid (bSalaryBagEmpTransactions).
CREATE TABLE SalaryBagEmpTransactions (
  Auto int NOT NULL,
  BranchCode int,
  OrgCode smallint,
  DeptCode int,
  BagRefNo varchar(50),
  EmpCode varchar(20),
  EmpName varchar(100),
  SalaryAmt money,
  PayMode smallint,
  PaidBy int,
  PaymentDate datetime,
  DailyAuto int,
  Particulars varchar(255),
  EntryDate datetime,
  EntryNode int,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Staff salary files approved beyond the passing limit (dPassingLevel.InsertIntoStaffSalaryApproval).
CREATE TABLE StaffsalaryApproval (
  SalaryFileName varchar(255),
  ApprovedOpr int,
  ApprovedNode int,
  ApprovedDateTime datetime,
  Status smallint
)
GO
-- The employees of an organisation's department as their last salary bag gave them (dSalaryBagEmpTransactions copies them in this column order).
CREATE TABLE SalaryBagEmpMaster (
  OrgCode smallint,
  DeptCode int,
  EmpCode varchar(20),
  EmpName varchar(100),
  SalaryAmt money,
  PayMode smallint
)
GO

-- Standing instructions to recover a loan's instalment from the borrower's salary (the salary
-- recovery screens; dNewDate raises the day's dues from them at day begin, the recovery
-- (uDailyTransactions, uCleringTransactions) marks them received, and bDepositBooking logs the
-- ones it cannot post).
CREATE TABLE LoanPaymentFromSalary (
  AutoNo int IDENTITY(1,1) NOT NULL,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  RefAcNo numeric(18,0),
  RefInstructionAmount money,
  EmployerCode int,
  EmployerName varchar(100),
  EmployerAdd1 varchar(100),
  EmployerAdd2 varchar(100),
  EmployerAdd3 varchar(100),
  EmployerCity int,
  EmployerPincode varchar(10),
  IsActive smallint,
  Status smallint,
  PRIMARY KEY (AutoNo)
)
GO
CREATE TABLE LoanPaymentFromSalaryDue (
  AutoNo int IDENTITY(1,1) NOT NULL,
  BranchCode int,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  InstDate datetime,
  DueInst smallint,
  PaidInst smallint,
  InstAmount money,
  WorkingDate datetime,
  ReceivedInd smallint,
  ReceivedOpr int,
  ReceivedCrDr smallint,
  EmployerCode int,
  RefInstructionAmount money,
  RefAcNo numeric(18,0),
  InstructionAuto int,
  RefAuto int,
  RefBranchCode int,
  RefDate datetime,
  RefScrollId int,
  SystemLog smallint,
  Status smallint,
  PRIMARY KEY (AutoNo)
)
GO
CREATE TABLE LoanPaymentFromSalaryInvalid (
  DueAutoNo int,
  LoanAcNo numeric(18,0),
  InstructionAmount money,
  LoanEntryStatus smallint,
  LoanEntryRemarks varchar(200),
  RefAcNo numeric(18,0),
  RefInstructionAmount money,
  RefEntryStatus smallint,
  RefEntryRemarks varchar(200)
)
GO
-- Staff of the organisations served (bEmployeeMaster / dEmployeeMaster), one row per code, department
-- and organisation.
CREATE TABLE EmployeeMaster (
  Code varchar(20) NOT NULL, DepartmentCode int NOT NULL, OrgCode int NOT NULL, OrgMobileNo varchar(20),
  AmtRecoverable money, Saction varchar(100), CustNo int, PRIMARY KEY (Code, DepartmentCode, OrgCode)
)
GO
