-- Customer master / CIF: customers, KYC, local-language names, cell numbers and providers,
-- signatures/photos and their pending changes, customer-number changes, customer types, field
-- templates and defaults, customer documents. This is schema for the SQL Server stand-in
-- (stubs/SqlServer), not a real SQL Server: plain SQL Server DDL, columns and types as bCustomer,
-- bKYCDetails, bCustomerNames, bCustCellDetails, bCellProviderMaster, bCustomerSignatures,
-- bCustSignHistory, bOldSignPhoto, bCustomerChangeHistory, bCustomerTypeControl, bCustomerDefaults,
-- bCustomerFields, bCustTemplateMst, bCustomerDocument, bCustomerDocReceived and their d-classes
-- name them. Batches are split on lines holding just GO.
-- Every table saved through DataCommon.UpdateDataTable has the key the code's WHERE uses.

-- Customers: dCustomer.GetRecord reads SELECT * where Code = n; bCustomer.FillRs writes every column
-- and saves through UpdateDataTable. Code comes from RunningNumbers 'CUSTOMERNUMBER'
-- (dCustomer.GetNextCustomerNo). BaseType holds EnumClass.CustomerTypesEnum (5 individual, 6 corporate).
CREATE TABLE Customer (
  Code int NOT NULL,
  BaseType smallint,
  CustomerType smallint,
  BranchCode smallint,
  Title varchar(20),
  Name varchar(100),
  ShortName varchar(50),
  BirthDate datetime,
  AnniversaryDate datetime,
  Sex varchar(10),
  ResAddress1 varchar(100),
  ResAddress2 varchar(100),
  ResAddress3 varchar(100),
  ResCity varchar(50),
  ResPin varchar(10),
  ResPhone1 varchar(30),
  ResPhone2 varchar(30),
  ResFax varchar(30),
  Office varchar(50),
  Designation varchar(50),
  OfficeAddress1 varchar(100),
  OfficeAddress2 varchar(100),
  OfficeAddress3 varchar(100),
  OffCity varchar(50),
  OffPin varchar(10),
  OffPhone1 varchar(30),
  OffPhone2 varchar(30),
  OffFax varchar(30),
  EmailID varchar(100),
  Web varchar(100),
  CellPhone varchar(30),
  Membertype varchar(50),
  GroupNo int,
  PAN varchar(20),
  BSRCode varchar(50),
  Limit smallint,
  Category smallint,
  Country smallint,
  Constitution smallint,
  NRI smallint,
  Classification smallint,
  Occupation smallint,
  lifestyle smallint,
  Location smallint,
  Minor smallint,
  Staff smallint,
  ITCode smallint,
  Joint smallint,
  PassportNumber varchar(50),
  PassportIssueDate datetime,
  PassportExpiryDate datetime,
  PassportIssuePlace varchar(50),
  ContactPerson varchar(50),
  ContactAddress1 varchar(100),
  ContactAddress2 varchar(100),
  ContactAddress3 varchar(100),
  ContactCity varchar(50),
  ContactPin varchar(10),
  ContactPhoneNo varchar(30),
  VIP smallint,
  Status smallint,
  EnqTerminalAllowed smallint,
  EnqTerminalPassword varchar(100),
  TeleBankingAllowed smallint,
  TeleBankingPassword varchar(100),
  EBankAllowed smallint,
  EBankPassword varchar(100),
  ATMAllowed smallint,
  ATMPassword varchar(100),
  WAPAllowed smallint,
  WAPPassword varchar(100),
  EmailAllowed smallint,
  RATAllowed smallint,
  RATPassword varchar(100),
  CreditCardAllowed smallint,
  CreditCardType smallint,
  CreditCardIssueBy varchar(50),
  CreditCardExpiryDate datetime,
  TDSGroup smallint,
  ModifyDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  IntGracePrd smallint,
  EmpID varchar(50),
  RegistrationNo varchar(50),
  RegistrationDate datetime,
  CreditGrade smallint,
  CapAdqCode smallint,
  GuardianCustNo int,
  GuardianName varchar(100),
  IsMember smallint,
  IsMemberNominal smallint,
  MemberNo varchar(50),
  NoofShares smallint,
  Death smallint,
  DeathDate datetime,
  DeathCertRcd smallint,
  DeathRemarks varchar(255),
  DeathInstrOpr smallint,
  Insolvent smallint,
  InsolventDate datetime,
  InsolventInstrOpr smallint,
  IsNPA smallint,
  NPADate datetime,
  NPARevDate datetime,
  LicenceNo varchar(50),
  IdentityNo varchar(50),
  TDS smallint,
  TDSReason varchar(100),
  StatementInd smallint,
  StatementFrq smallint,
  CorrEmail varchar(100),
  AuthorityToOperate smallint,
  ReqdCapital money,
  TotalValueOfShares money,
  ShareCapitalPattern smallint,
  FundedCapital money,
  NonFundedCapital money,
  OpenDate datetime,
  CustomerRemarks varchar(255),
  CorrectionOpr int,
  CorrectionSpr int,
  Religion smallint,
  Caste smallint,
  ResCityCode smallint,
  CorrCityCode smallint,
  SeniorCitizen smallint,
  ExRBICode varchar(50),
  ImRBICode varchar(50),
  ExpImpCode varchar(50),
  PrefIBUserID varchar(50),
  HighNetWrt smallint,
  CellProvider1 smallint,
  CellProvider2 smallint,
  CellNo1 numeric(18,0),
  CellNo2 numeric(18,0),
  TransEmailID varchar(100),
  Term smallint,
  custnametype smallint,
  IsBlackListed smallint,
  Marital int,
  RelationMinor int,
  AnnualIncome money,
  ElectroCard varchar(50),
  CitizenId varchar(50),
  FirmBranch varchar(50),
  PlaceIncorporated varchar(50),
  PlaceRegistration varchar(50),
  MemorandumArticles int,
  STaxRegistration varchar(50),
  ExciseTaxRegistration varchar(50),
  DateOfRegistration datetime,
  ManageBy smallint,
  IsSeniorCitizen smallint,
  SeniorCitizenMarkDate datetime,
  FatherName varchar(100),
  GrandFather varchar(100),
  MotherMaidenName varchar(100),
  CAMSCustNo int,
  MajharaCode int,
  SBTaxRatePattern int,
  NPACode int,
  COPMode smallint,
  Sector smallint,
  CustStatus smallint,
  LegalStatus smallint,
  Purpose smallint,
  CHealth smallint,
  Nature smallint,
  Period smallint,
  ChmName varchar(100),
  ChmAdd1 varchar(100),
  ChmAdd2 varchar(100),
  ChmAdd3 varchar(100),
  ChmCity varchar(50),
  ChmPin smallint,
  ChmFromDate datetime,
  ChmToDate datetime,
  secName varchar(100),
  secAdd1 varchar(100),
  secAdd2 varchar(100),
  secAdd3 varchar(100),
  secCity varchar(50),
  secPin smallint,
  secFromDate datetime,
  secToDate datetime,
  VisaNo varchar(50),
  VisaCountry varchar(50),
  VisaIsuueDate datetime,
  VisaExpiryDate datetime,
  VisaType varchar(50),
  IsInoperative smallint,
  InOperativeDate datetime,
  LastAcCloseDate datetime,
  CustAge smallint,
  BussinessRegType smallint,
  BussinessRegNo varchar(50),
  EmpStaffCategory smallint,
  NPAProjectedCode smallint,
  NRIType smallint,
  CitizenIdIssueExpireDate datetime,
  CitizenIdIssueDate datetime,
  CitizenIdIssuePlace varchar(50),
  RegistrationAuthority varchar(50),
  TurnOver money,
  Landmark varchar(100),
  PerLandmark varchar(100),
  OfficeLandmark varchar(100),
  PEP int,
  AnnualIncomeCurrency varchar(10),
  TurnOverCurrency varchar(10),
  TurnOverFreq smallint,
  ReferenceBy smallint,
  RiskCategory smallint,
  RiskScore smallint,
  IsSuspicious smallint,
  CommunicationLanguage smallint,
  AadharNumber bigint,
  PRIMARY KEY (Code)
)
GO
-- KYC profile, one row per customer (dKYCDetails.GetRecord: where code = n). bKYCDetails logs edits
-- to ChangeHistory by field position, and ReverseKYCDetails writes old values back by position.
CREATE TABLE KYCDetails (
  Code int NOT NULL,
  EducationQualification int,
  House int,
  Vehicle int,
  Salaried int,
  MedicalInsurance smallint,
  Car smallint,
  TwoWheeler smallint,
  Cellown smallint,
  Computer smallint,
  ForeignDetails smallint,
  FroeignDet1 varchar(100),
  FroeignDet2 varchar(100),
  FroeignDet3 varchar(100),
  FinancialDetails smallint,
  Assets money,
  Liabilities money,
  Turnover money,
  EmployerCode int,
  EmployerName varchar(100),
  EmpOfficeAdd1 varchar(100),
  EmpOfficeAdd2 varchar(100),
  EmpOfficeAdd3 varchar(100),
  EmpOfficeCity int,
  EmpOfficePincode varchar(10),
  ExpectedRemitFromCountry varchar(50),
  ExpectedRemitFromPurpose varchar(100),
  ExpectedRemitToCountry varchar(50),
  ExpectedRemitToPurpose varchar(100),
  EmploymentYears int,
  FinancialDocuments smallint,
  RetirementDate datetime,
  EmployedIn smallint,
  FundsSupporter smallint,
  Taz_pagenumber varchar(20),
  Taz_volumenumber varchar(20),
  Taz_recordnumber varchar(20),
  NoOfChildren smallint,
  PreviousEmployer varchar(100),
  IncomeEarner varchar(100),
  Status smallint,
  PRIMARY KEY (Code)
)
GO
-- Names in parts and in the local language (dCustomerNames: where code = n); bCustomerNames logs
-- edits to ChangeHistory and ReverseDetails restores by field position.
CREATE TABLE CustomerNames (
  Code int NOT NULL,
  FirstName varchar(50),
  MiddleName varchar(50),
  LastName varchar(50),
  FirstNameLocal varchar(100),
  MiddleNameLocal varchar(100),
  LastNameLocal varchar(100),
  ResAdd1Local varchar(100),
  ResAdd2Local varchar(100),
  ResAdd3Local varchar(100),
  ResCityLocal varchar(100),
  PRIMARY KEY (Code)
)
GO
-- Cell numbers per customer (dCustCellDetails: where CustId = n and UPPER(CellNo) = ...).
CREATE TABLE CustCellDetails (
  CustId int NOT NULL,
  CellNo varchar(20) NOT NULL,
  ProviderId smallint,
  Status smallint,
  PRIMARY KEY (CustId, CellNo)
)
GO
-- Mobile providers (dCellProviderMaster: Code = max(Code)+1 on insert; joined as P.Code / P.Descr).
CREATE TABLE CellProviderMaster (
  Code smallint NOT NULL,
  Descr varchar(50),
  PRIMARY KEY (Code)
)
GO
-- Authorised signature and photo of a customer (dCustomerSignatures: where CustNo = n); bCustomerSignatures
-- reads CType(row("sign"), Byte()) and CType(row("photo"), Byte()).
CREATE TABLE CustomerSignatures (
  CustNo int NOT NULL,
  Photo image,
  Sign image,
  Authorised smallint,
  Status smallint,
  Operator int,
  Supervisor int,
  EntryNode int,
  AuthoNode int,
  EntryTime datetime,
  AuthorisedDateTime datetime,
  PhotText varchar(255),
  SignText varchar(255),
  PRIMARY KEY (CustNo)
)
GO
-- Pending (unauthorised) signature/photo entries; bCustomerSignatures.IsValid counts those with
-- authorised = 0 or null. Auto = max(AUTO)+1 per BranchCode (dCustSignHistory.GetNextSignAuto).
CREATE TABLE CustSignHistory (
  BranchCode int NOT NULL,
  Auto int NOT NULL,
  CustNo int,
  Photo image,
  Sign image,
  Status tinyint,
  Authorised tinyint,
  Operator int,
  Supervisor int,
  EntryNode int,
  AuthoNode int,
  EntryTime datetime,
  AuthorisedDateTime datetime,
  Indicator tinyint,
  PhotText varchar(255),
  SignText varchar(255),
  PRIMARY KEY (BranchCode, Auto)
)
GO
-- Superseded signatures/photos, archived when a pending entry is passed (dOldSignPhoto: AutoNo =
-- MAX(AutoNo)+1).
CREATE TABLE OldSignPhoto (
  AutoNo int NOT NULL,
  BranchCode int,
  CustNo int,
  AcNo numeric(18,0),
  SignatoriesNo int,
  EmpCode int,
  UserID int,
  Name varchar(100),
  Operator int,
  Supervisor int,
  NodeID int,
  AuthoNode int,
  AuthorisedDateTime datetime,
  EntryTime datetime,
  NowDateTime datetime,
  Indicator tinyint,
  Sign image,
  Photo image,
  PRIMARY KEY (AutoNo)
)
GO
-- Customer-number changes (dCustomerChangeHistory: Auto = MAX(Auto)+1 for added rows).
CREATE TABLE CustomerChangeHistory (
  Auto int NOT NULL,
  BranchCode int,
  OldCustNo int,
  NewCustNo int,
  EntryDate datetime,
  Operator int,
  Authorised smallint,
  Status smallint,
  AuthorisedDate datetime,
  Supervisor int,
  PRIMARY KEY (Auto)
)
GO
-- Customer types and their number series (dCustomerTypeControl: where customertype = n).
-- bCustomerTypeControl.FillRs never writes CustomerType: the server numbers it.
CREATE TABLE CustomerTypeControl (
  CustomerType smallint IDENTITY(1,1) NOT NULL,
  BranchCode int,
  BaseType smallint,
  Description varchar(50),
  SeriesFrom int,
  CurrentSeriesNo int,
  SeriesTo int,
  CreateDate datetime,
  LastModifiedDate datetime,
  Authorised smallint,
  Operator int,
  Supervisor int,
  IsActive int,
  InoperativePeriod smallint,
  IsForMobile smallint,
  checkdigitreq tinyint,
  IsHUF smallint,
  PRIMARY KEY (CustomerType)
)
GO
-- Customer entry templates, their fields and per-field settings. bCustomerDefaults.FillPropertiesType
-- reads the rows of one template by position: column 2 Visible, column 5 DefaultValue.
CREATE TABLE CustTemplateMaster (
  TemplateID smallint NOT NULL,
  TemplateName varchar(50),
  PRIMARY KEY (TemplateID)
)
GO
CREATE TABLE CustomerFields (
  Code smallint NOT NULL,
  FieldName varchar(50),
  Type smallint,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE CustomerDefaults (
  TemplateID smallint NOT NULL,
  CustFieldCode smallint NOT NULL,
  Visible int,
  Required int,
  Mandatary int,
  DefaultValue varchar(100),
  PRIMARY KEY (TemplateID, CustFieldCode)
)
GO

-- Customer documents: the list of documents per customer kind and country (dCustomerDocument: Code =
-- max(code)+1; status 9 = deleted), and what each customer handed in (dCustomerDocReceived: where
-- code = n and CustId = m), with its correction queue (SaveDocumentDetailsBeforeCorrection copies
-- CustomerDocReceived rows into CustomerDocAuthQueue column by column and adds the Corr* columns).
CREATE TABLE CustomerDocument (
  Code int NOT NULL,
  DocumentName varchar(100),
  CustDate datetime,
  Individual smallint,
  NonResidentCitizen smallint,
  BusinessHouse smallint,
  Trust smallint,
  HighNetWorthIndividual smallint,
  Society smallint,
  Country smallint,
  DocumentCategory smallint,
  CustomerTypeList varchar(255),
  Operator int,
  Supervisor int,
  Status int,
  PRIMARY KEY (Code)
)
GO
CREATE TABLE CustomerDocReceived (
  CustId int NOT NULL,
  Code int NOT NULL,
  DocumentName varchar(100),
  ReceivedInd smallint,
  ReceivedDate datetime,
  Country int,
  Operator int,
  Supervisor int,
  Remarks varchar(255),
  EntryDate datetime,
  Status smallint,
  Authorised smallint,
  EntryTime datetime,
  EntryNode int,
  AuthoTime datetime,
  AuthoNode int,
  DocumentNumber varchar(50),
  DocumentIssueAuthority varchar(100),
  DocumentIssuePlace varchar(50),
  DocumentIssueDate datetime,
  DocumentExpiryDate datetime,
  SigntoriesName varchar(100),
  ScanDoc image,
  OldScanDoc image,
  PRIMARY KEY (CustId, Code)
)
GO
CREATE TABLE CustomerDocAuthQueue (
  CorrBatchId int NOT NULL,
  CustId int NOT NULL,
  Code int NOT NULL,
  DocumentName varchar(100),
  ReceivedInd smallint,
  ReceivedDate datetime,
  Country int,
  Operator int,
  Supervisor int,
  Remarks varchar(255),
  EntryDate datetime,
  Status smallint,
  Authorised smallint,
  EntryTime datetime,
  EntryNode int,
  AuthoTime datetime,
  AuthoNode int,
  DocumentNumber varchar(50),
  DocumentIssueAuthority varchar(100),
  DocumentIssuePlace varchar(50),
  DocumentIssueDate datetime,
  DocumentExpiryDate datetime,
  SigntoriesName varchar(100),
  ScanDoc image,
  OldScanDoc image,
  CorrOpr int,
  CorrNode int,
  CorrDate datetime,
  CorrTime datetime,
  CorrAuthorised smallint,
  CorrStatus smallint,
  CorrAuthOpr int,
  CorrAuthNode int,
  CorrAuthDate datetime,
  CorrAuthTime datetime,
  PRIMARY KEY (CorrBatchId, CustId, Code)
)
GO
-- Starting rows.
-- Field catalogue of this file's tables under their tableList codes (09_startdata.sql), FieldNumber =
-- column position as dChangeHistory.GenerateTableFieldsList numbers it: bChangeHistory.AddChanges looks
-- up TableNumber/FieldNumber here when bKYCDetails, bCustomerNames, bCustCellDetails and
-- bCustomerTypeControl log changes, and the Reverse* methods restore by that position.
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (50, 0, 'Code', 0, 'Code', 'Customer', 1),
  (50, 1, 'BaseType', 0, 'BaseType', 'Customer', 1),
  (50, 2, 'CustomerType', 0, 'CustomerType', 'Customer', 1),
  (50, 3, 'BranchCode', 0, 'BranchCode', 'Customer', 1),
  (50, 4, 'Title', 0, 'Title', 'Customer', 1),
  (50, 5, 'Name', 0, 'Name', 'Customer', 1),
  (50, 6, 'ShortName', 0, 'ShortName', 'Customer', 1),
  (50, 7, 'BirthDate', 0, 'BirthDate', 'Customer', 1),
  (50, 8, 'AnniversaryDate', 0, 'AnniversaryDate', 'Customer', 1),
  (50, 9, 'Sex', 0, 'Sex', 'Customer', 1),
  (50, 10, 'ResAddress1', 0, 'ResAddress1', 'Customer', 1),
  (50, 11, 'ResAddress2', 0, 'ResAddress2', 'Customer', 1),
  (50, 12, 'ResAddress3', 0, 'ResAddress3', 'Customer', 1),
  (50, 13, 'ResCity', 0, 'ResCity', 'Customer', 1),
  (50, 14, 'ResPin', 0, 'ResPin', 'Customer', 1),
  (50, 15, 'ResPhone1', 0, 'ResPhone1', 'Customer', 1),
  (50, 16, 'ResPhone2', 0, 'ResPhone2', 'Customer', 1),
  (50, 17, 'ResFax', 0, 'ResFax', 'Customer', 1),
  (50, 18, 'Office', 0, 'Office', 'Customer', 1),
  (50, 19, 'Designation', 0, 'Designation', 'Customer', 1),
  (50, 20, 'OfficeAddress1', 0, 'OfficeAddress1', 'Customer', 1),
  (50, 21, 'OfficeAddress2', 0, 'OfficeAddress2', 'Customer', 1),
  (50, 22, 'OfficeAddress3', 0, 'OfficeAddress3', 'Customer', 1),
  (50, 23, 'OffCity', 0, 'OffCity', 'Customer', 1),
  (50, 24, 'OffPin', 0, 'OffPin', 'Customer', 1),
  (50, 25, 'OffPhone1', 0, 'OffPhone1', 'Customer', 1),
  (50, 26, 'OffPhone2', 0, 'OffPhone2', 'Customer', 1),
  (50, 27, 'OffFax', 0, 'OffFax', 'Customer', 1),
  (50, 28, 'EmailID', 0, 'EmailID', 'Customer', 1),
  (50, 29, 'Web', 0, 'Web', 'Customer', 1),
  (50, 30, 'CellPhone', 0, 'CellPhone', 'Customer', 1),
  (50, 31, 'Membertype', 0, 'Membertype', 'Customer', 1),
  (50, 32, 'GroupNo', 0, 'GroupNo', 'Customer', 1),
  (50, 33, 'PAN', 0, 'PAN', 'Customer', 1),
  (50, 34, 'BSRCode', 0, 'BSRCode', 'Customer', 1),
  (50, 35, 'Limit', 0, 'Limit', 'Customer', 1),
  (50, 36, 'Category', 0, 'Category', 'Customer', 1),
  (50, 37, 'Country', 0, 'Country', 'Customer', 1),
  (50, 38, 'Constitution', 0, 'Constitution', 'Customer', 1),
  (50, 39, 'NRI', 0, 'NRI', 'Customer', 1),
  (50, 40, 'Classification', 0, 'Classification', 'Customer', 1),
  (50, 41, 'Occupation', 0, 'Occupation', 'Customer', 1),
  (50, 42, 'lifestyle', 0, 'lifestyle', 'Customer', 1),
  (50, 43, 'Location', 0, 'Location', 'Customer', 1),
  (50, 44, 'Minor', 0, 'Minor', 'Customer', 1),
  (50, 45, 'Staff', 0, 'Staff', 'Customer', 1),
  (50, 46, 'ITCode', 0, 'ITCode', 'Customer', 1),
  (50, 47, 'Joint', 0, 'Joint', 'Customer', 1),
  (50, 48, 'PassportNumber', 0, 'PassportNumber', 'Customer', 1),
  (50, 49, 'PassportIssueDate', 0, 'PassportIssueDate', 'Customer', 1),
  (50, 50, 'PassportExpiryDate', 0, 'PassportExpiryDate', 'Customer', 1),
  (50, 51, 'PassportIssuePlace', 0, 'PassportIssuePlace', 'Customer', 1),
  (50, 52, 'ContactPerson', 0, 'ContactPerson', 'Customer', 1),
  (50, 53, 'ContactAddress1', 0, 'ContactAddress1', 'Customer', 1),
  (50, 54, 'ContactAddress2', 0, 'ContactAddress2', 'Customer', 1),
  (50, 55, 'ContactAddress3', 0, 'ContactAddress3', 'Customer', 1),
  (50, 56, 'ContactCity', 0, 'ContactCity', 'Customer', 1),
  (50, 57, 'ContactPin', 0, 'ContactPin', 'Customer', 1),
  (50, 58, 'ContactPhoneNo', 0, 'ContactPhoneNo', 'Customer', 1),
  (50, 59, 'VIP', 0, 'VIP', 'Customer', 1),
  (50, 60, 'Status', 0, 'Status', 'Customer', 1),
  (50, 61, 'EnqTerminalAllowed', 0, 'EnqTerminalAllowed', 'Customer', 1),
  (50, 62, 'EnqTerminalPassword', 0, 'EnqTerminalPassword', 'Customer', 1),
  (50, 63, 'TeleBankingAllowed', 0, 'TeleBankingAllowed', 'Customer', 1),
  (50, 64, 'TeleBankingPassword', 0, 'TeleBankingPassword', 'Customer', 1),
  (50, 65, 'EBankAllowed', 0, 'EBankAllowed', 'Customer', 1),
  (50, 66, 'EBankPassword', 0, 'EBankPassword', 'Customer', 1),
  (50, 67, 'ATMAllowed', 0, 'ATMAllowed', 'Customer', 1),
  (50, 68, 'ATMPassword', 0, 'ATMPassword', 'Customer', 1),
  (50, 69, 'WAPAllowed', 0, 'WAPAllowed', 'Customer', 1),
  (50, 70, 'WAPPassword', 0, 'WAPPassword', 'Customer', 1),
  (50, 71, 'EmailAllowed', 0, 'EmailAllowed', 'Customer', 1),
  (50, 72, 'RATAllowed', 0, 'RATAllowed', 'Customer', 1),
  (50, 73, 'RATPassword', 0, 'RATPassword', 'Customer', 1),
  (50, 74, 'CreditCardAllowed', 0, 'CreditCardAllowed', 'Customer', 1),
  (50, 75, 'CreditCardType', 0, 'CreditCardType', 'Customer', 1),
  (50, 76, 'CreditCardIssueBy', 0, 'CreditCardIssueBy', 'Customer', 1),
  (50, 77, 'CreditCardExpiryDate', 0, 'CreditCardExpiryDate', 'Customer', 1),
  (50, 78, 'TDSGroup', 0, 'TDSGroup', 'Customer', 1),
  (50, 79, 'ModifyDate', 0, 'ModifyDate', 'Customer', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (50, 80, 'Operator', 0, 'Operator', 'Customer', 1),
  (50, 81, 'Supervisor', 0, 'Supervisor', 'Customer', 1),
  (50, 82, 'Authorised', 0, 'Authorised', 'Customer', 1),
  (50, 83, 'IntGracePrd', 0, 'IntGracePrd', 'Customer', 1),
  (50, 84, 'EmpID', 0, 'EmpID', 'Customer', 1),
  (50, 85, 'RegistrationNo', 0, 'RegistrationNo', 'Customer', 1),
  (50, 86, 'RegistrationDate', 0, 'RegistrationDate', 'Customer', 1),
  (50, 87, 'CreditGrade', 0, 'CreditGrade', 'Customer', 1),
  (50, 88, 'CapAdqCode', 0, 'CapAdqCode', 'Customer', 1),
  (50, 89, 'GuardianCustNo', 0, 'GuardianCustNo', 'Customer', 1),
  (50, 90, 'GuardianName', 0, 'GuardianName', 'Customer', 1),
  (50, 91, 'IsMember', 0, 'IsMember', 'Customer', 1),
  (50, 92, 'IsMemberNominal', 0, 'IsMemberNominal', 'Customer', 1),
  (50, 93, 'MemberNo', 0, 'MemberNo', 'Customer', 1),
  (50, 94, 'NoofShares', 0, 'NoofShares', 'Customer', 1),
  (50, 95, 'Death', 0, 'Death', 'Customer', 1),
  (50, 96, 'DeathDate', 0, 'DeathDate', 'Customer', 1),
  (50, 97, 'DeathCertRcd', 0, 'DeathCertRcd', 'Customer', 1),
  (50, 98, 'DeathRemarks', 0, 'DeathRemarks', 'Customer', 1),
  (50, 99, 'DeathInstrOpr', 0, 'DeathInstrOpr', 'Customer', 1),
  (50, 100, 'Insolvent', 0, 'Insolvent', 'Customer', 1),
  (50, 101, 'InsolventDate', 0, 'InsolventDate', 'Customer', 1),
  (50, 102, 'InsolventInstrOpr', 0, 'InsolventInstrOpr', 'Customer', 1),
  (50, 103, 'IsNPA', 0, 'IsNPA', 'Customer', 1),
  (50, 104, 'NPADate', 0, 'NPADate', 'Customer', 1),
  (50, 105, 'NPARevDate', 0, 'NPARevDate', 'Customer', 1),
  (50, 106, 'LicenceNo', 0, 'LicenceNo', 'Customer', 1),
  (50, 107, 'IdentityNo', 0, 'IdentityNo', 'Customer', 1),
  (50, 108, 'TDS', 0, 'TDS', 'Customer', 1),
  (50, 109, 'TDSReason', 0, 'TDSReason', 'Customer', 1),
  (50, 110, 'StatementInd', 0, 'StatementInd', 'Customer', 1),
  (50, 111, 'StatementFrq', 0, 'StatementFrq', 'Customer', 1),
  (50, 112, 'CorrEmail', 0, 'CorrEmail', 'Customer', 1),
  (50, 113, 'AuthorityToOperate', 0, 'AuthorityToOperate', 'Customer', 1),
  (50, 114, 'ReqdCapital', 0, 'ReqdCapital', 'Customer', 1),
  (50, 115, 'TotalValueOfShares', 0, 'TotalValueOfShares', 'Customer', 1),
  (50, 116, 'ShareCapitalPattern', 0, 'ShareCapitalPattern', 'Customer', 1),
  (50, 117, 'FundedCapital', 0, 'FundedCapital', 'Customer', 1),
  (50, 118, 'NonFundedCapital', 0, 'NonFundedCapital', 'Customer', 1),
  (50, 119, 'OpenDate', 0, 'OpenDate', 'Customer', 1),
  (50, 120, 'CustomerRemarks', 0, 'CustomerRemarks', 'Customer', 1),
  (50, 121, 'CorrectionOpr', 0, 'CorrectionOpr', 'Customer', 1),
  (50, 122, 'CorrectionSpr', 0, 'CorrectionSpr', 'Customer', 1),
  (50, 123, 'Religion', 0, 'Religion', 'Customer', 1),
  (50, 124, 'Caste', 0, 'Caste', 'Customer', 1),
  (50, 125, 'ResCityCode', 0, 'ResCityCode', 'Customer', 1),
  (50, 126, 'CorrCityCode', 0, 'CorrCityCode', 'Customer', 1),
  (50, 127, 'SeniorCitizen', 0, 'SeniorCitizen', 'Customer', 1),
  (50, 128, 'ExRBICode', 0, 'ExRBICode', 'Customer', 1),
  (50, 129, 'ImRBICode', 0, 'ImRBICode', 'Customer', 1),
  (50, 130, 'ExpImpCode', 0, 'ExpImpCode', 'Customer', 1),
  (50, 131, 'PrefIBUserID', 0, 'PrefIBUserID', 'Customer', 1),
  (50, 132, 'HighNetWrt', 0, 'HighNetWrt', 'Customer', 1),
  (50, 133, 'CellProvider1', 0, 'CellProvider1', 'Customer', 1),
  (50, 134, 'CellProvider2', 0, 'CellProvider2', 'Customer', 1),
  (50, 135, 'CellNo1', 0, 'CellNo1', 'Customer', 1),
  (50, 136, 'CellNo2', 0, 'CellNo2', 'Customer', 1),
  (50, 137, 'TransEmailID', 0, 'TransEmailID', 'Customer', 1),
  (50, 138, 'Term', 0, 'Term', 'Customer', 1),
  (50, 139, 'custnametype', 0, 'custnametype', 'Customer', 1),
  (50, 140, 'IsBlackListed', 0, 'IsBlackListed', 'Customer', 1),
  (50, 141, 'Marital', 0, 'Marital', 'Customer', 1),
  (50, 142, 'RelationMinor', 0, 'RelationMinor', 'Customer', 1),
  (50, 143, 'AnnualIncome', 0, 'AnnualIncome', 'Customer', 1),
  (50, 144, 'ElectroCard', 0, 'ElectroCard', 'Customer', 1),
  (50, 145, 'CitizenId', 0, 'CitizenId', 'Customer', 1),
  (50, 146, 'FirmBranch', 0, 'FirmBranch', 'Customer', 1),
  (50, 147, 'PlaceIncorporated', 0, 'PlaceIncorporated', 'Customer', 1),
  (50, 148, 'PlaceRegistration', 0, 'PlaceRegistration', 'Customer', 1),
  (50, 149, 'MemorandumArticles', 0, 'MemorandumArticles', 'Customer', 1),
  (50, 150, 'STaxRegistration', 0, 'STaxRegistration', 'Customer', 1),
  (50, 151, 'ExciseTaxRegistration', 0, 'ExciseTaxRegistration', 'Customer', 1),
  (50, 152, 'DateOfRegistration', 0, 'DateOfRegistration', 'Customer', 1),
  (50, 153, 'ManageBy', 0, 'ManageBy', 'Customer', 1),
  (50, 154, 'IsSeniorCitizen', 0, 'IsSeniorCitizen', 'Customer', 1),
  (50, 155, 'SeniorCitizenMarkDate', 0, 'SeniorCitizenMarkDate', 'Customer', 1),
  (50, 156, 'FatherName', 0, 'FatherName', 'Customer', 1),
  (50, 157, 'GrandFather', 0, 'GrandFather', 'Customer', 1),
  (50, 158, 'MotherMaidenName', 0, 'MotherMaidenName', 'Customer', 1),
  (50, 159, 'CAMSCustNo', 0, 'CAMSCustNo', 'Customer', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (50, 160, 'MajharaCode', 0, 'MajharaCode', 'Customer', 1),
  (50, 161, 'SBTaxRatePattern', 0, 'SBTaxRatePattern', 'Customer', 1),
  (50, 162, 'NPACode', 0, 'NPACode', 'Customer', 1),
  (50, 163, 'COPMode', 0, 'COPMode', 'Customer', 1),
  (50, 164, 'Sector', 0, 'Sector', 'Customer', 1),
  (50, 165, 'CustStatus', 0, 'CustStatus', 'Customer', 1),
  (50, 166, 'LegalStatus', 0, 'LegalStatus', 'Customer', 1),
  (50, 167, 'Purpose', 0, 'Purpose', 'Customer', 1),
  (50, 168, 'CHealth', 0, 'CHealth', 'Customer', 1),
  (50, 169, 'Nature', 0, 'Nature', 'Customer', 1),
  (50, 170, 'Period', 0, 'Period', 'Customer', 1),
  (50, 171, 'ChmName', 0, 'ChmName', 'Customer', 1),
  (50, 172, 'ChmAdd1', 0, 'ChmAdd1', 'Customer', 1),
  (50, 173, 'ChmAdd2', 0, 'ChmAdd2', 'Customer', 1),
  (50, 174, 'ChmAdd3', 0, 'ChmAdd3', 'Customer', 1),
  (50, 175, 'ChmCity', 0, 'ChmCity', 'Customer', 1),
  (50, 176, 'ChmPin', 0, 'ChmPin', 'Customer', 1),
  (50, 177, 'ChmFromDate', 0, 'ChmFromDate', 'Customer', 1),
  (50, 178, 'ChmToDate', 0, 'ChmToDate', 'Customer', 1),
  (50, 179, 'secName', 0, 'secName', 'Customer', 1),
  (50, 180, 'secAdd1', 0, 'secAdd1', 'Customer', 1),
  (50, 181, 'secAdd2', 0, 'secAdd2', 'Customer', 1),
  (50, 182, 'secAdd3', 0, 'secAdd3', 'Customer', 1),
  (50, 183, 'secCity', 0, 'secCity', 'Customer', 1),
  (50, 184, 'secPin', 0, 'secPin', 'Customer', 1),
  (50, 185, 'secFromDate', 0, 'secFromDate', 'Customer', 1),
  (50, 186, 'secToDate', 0, 'secToDate', 'Customer', 1),
  (50, 187, 'VisaNo', 0, 'VisaNo', 'Customer', 1),
  (50, 188, 'VisaCountry', 0, 'VisaCountry', 'Customer', 1),
  (50, 189, 'VisaIsuueDate', 0, 'VisaIsuueDate', 'Customer', 1),
  (50, 190, 'VisaExpiryDate', 0, 'VisaExpiryDate', 'Customer', 1),
  (50, 191, 'VisaType', 0, 'VisaType', 'Customer', 1),
  (50, 192, 'IsInoperative', 0, 'IsInoperative', 'Customer', 1),
  (50, 193, 'InOperativeDate', 0, 'InOperativeDate', 'Customer', 1),
  (50, 194, 'LastAcCloseDate', 0, 'LastAcCloseDate', 'Customer', 1),
  (50, 195, 'CustAge', 0, 'CustAge', 'Customer', 1),
  (50, 196, 'BussinessRegType', 0, 'BussinessRegType', 'Customer', 1),
  (50, 197, 'BussinessRegNo', 0, 'BussinessRegNo', 'Customer', 1),
  (50, 198, 'EmpStaffCategory', 0, 'EmpStaffCategory', 'Customer', 1),
  (50, 199, 'NPAProjectedCode', 0, 'NPAProjectedCode', 'Customer', 1),
  (50, 200, 'NRIType', 0, 'NRIType', 'Customer', 1),
  (50, 201, 'CitizenIdIssueExpireDate', 0, 'CitizenIdIssueExpireDate', 'Customer', 1),
  (50, 202, 'CitizenIdIssueDate', 0, 'CitizenIdIssueDate', 'Customer', 1),
  (50, 203, 'CitizenIdIssuePlace', 0, 'CitizenIdIssuePlace', 'Customer', 1),
  (50, 204, 'RegistrationAuthority', 0, 'RegistrationAuthority', 'Customer', 1),
  (50, 205, 'TurnOver', 0, 'TurnOver', 'Customer', 1),
  (50, 206, 'Landmark', 0, 'Landmark', 'Customer', 1),
  (50, 207, 'PerLandmark', 0, 'PerLandmark', 'Customer', 1),
  (50, 208, 'OfficeLandmark', 0, 'OfficeLandmark', 'Customer', 1),
  (50, 209, 'PEP', 0, 'PEP', 'Customer', 1),
  (50, 210, 'AnnualIncomeCurrency', 0, 'AnnualIncomeCurrency', 'Customer', 1),
  (50, 211, 'TurnOverCurrency', 0, 'TurnOverCurrency', 'Customer', 1),
  (50, 212, 'TurnOverFreq', 0, 'TurnOverFreq', 'Customer', 1),
  (50, 213, 'ReferenceBy', 0, 'ReferenceBy', 'Customer', 1),
  (50, 214, 'RiskCategory', 0, 'RiskCategory', 'Customer', 1),
  (50, 215, 'RiskScore', 0, 'RiskScore', 'Customer', 1),
  (50, 216, 'IsSuspicious', 0, 'IsSuspicious', 'Customer', 1),
  (50, 217, 'CommunicationLanguage', 0, 'CommunicationLanguage', 'Customer', 1),
  (50, 218, 'AadharNumber', 0, 'AadharNumber', 'Customer', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (443, 0, 'CustId', 0, 'CustId', 'CustCellDetails', 1),
  (443, 1, 'CellNo', 0, 'CellNo', 'CustCellDetails', 1),
  (443, 2, 'ProviderId', 0, 'ProviderId', 'CustCellDetails', 1),
  (443, 3, 'Status', 0, 'Status', 'CustCellDetails', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (444, 0, 'Code', 0, 'Code', 'CustomerNames', 1),
  (444, 1, 'FirstName', 0, 'FirstName', 'CustomerNames', 1),
  (444, 2, 'MiddleName', 0, 'MiddleName', 'CustomerNames', 1),
  (444, 3, 'LastName', 0, 'LastName', 'CustomerNames', 1),
  (444, 4, 'FirstNameLocal', 0, 'FirstNameLocal', 'CustomerNames', 1),
  (444, 5, 'MiddleNameLocal', 0, 'MiddleNameLocal', 'CustomerNames', 1),
  (444, 6, 'LastNameLocal', 0, 'LastNameLocal', 'CustomerNames', 1),
  (444, 7, 'ResAdd1Local', 0, 'ResAdd1Local', 'CustomerNames', 1),
  (444, 8, 'ResAdd2Local', 0, 'ResAdd2Local', 'CustomerNames', 1),
  (444, 9, 'ResAdd3Local', 0, 'ResAdd3Local', 'CustomerNames', 1),
  (444, 10, 'ResCityLocal', 0, 'ResCityLocal', 'CustomerNames', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (445, 0, 'Code', 0, 'Code', 'KYCDetails', 1),
  (445, 1, 'EducationQualification', 0, 'EducationQualification', 'KYCDetails', 1),
  (445, 2, 'House', 0, 'House', 'KYCDetails', 1),
  (445, 3, 'Vehicle', 0, 'Vehicle', 'KYCDetails', 1),
  (445, 4, 'Salaried', 0, 'Salaried', 'KYCDetails', 1),
  (445, 5, 'MedicalInsurance', 0, 'MedicalInsurance', 'KYCDetails', 1),
  (445, 6, 'Car', 0, 'Car', 'KYCDetails', 1),
  (445, 7, 'TwoWheeler', 0, 'TwoWheeler', 'KYCDetails', 1),
  (445, 8, 'Cellown', 0, 'Cellown', 'KYCDetails', 1),
  (445, 9, 'Computer', 0, 'Computer', 'KYCDetails', 1),
  (445, 10, 'ForeignDetails', 0, 'ForeignDetails', 'KYCDetails', 1),
  (445, 11, 'FroeignDet1', 0, 'FroeignDet1', 'KYCDetails', 1),
  (445, 12, 'FroeignDet2', 0, 'FroeignDet2', 'KYCDetails', 1),
  (445, 13, 'FroeignDet3', 0, 'FroeignDet3', 'KYCDetails', 1),
  (445, 14, 'FinancialDetails', 0, 'FinancialDetails', 'KYCDetails', 1),
  (445, 15, 'Assets', 0, 'Assets', 'KYCDetails', 1),
  (445, 16, 'Liabilities', 0, 'Liabilities', 'KYCDetails', 1),
  (445, 17, 'Turnover', 0, 'Turnover', 'KYCDetails', 1),
  (445, 18, 'EmployerCode', 0, 'EmployerCode', 'KYCDetails', 1),
  (445, 19, 'EmployerName', 0, 'EmployerName', 'KYCDetails', 1),
  (445, 20, 'EmpOfficeAdd1', 0, 'EmpOfficeAdd1', 'KYCDetails', 1),
  (445, 21, 'EmpOfficeAdd2', 0, 'EmpOfficeAdd2', 'KYCDetails', 1),
  (445, 22, 'EmpOfficeAdd3', 0, 'EmpOfficeAdd3', 'KYCDetails', 1),
  (445, 23, 'EmpOfficeCity', 0, 'EmpOfficeCity', 'KYCDetails', 1),
  (445, 24, 'EmpOfficePincode', 0, 'EmpOfficePincode', 'KYCDetails', 1),
  (445, 25, 'ExpectedRemitFromCountry', 0, 'ExpectedRemitFromCountry', 'KYCDetails', 1),
  (445, 26, 'ExpectedRemitFromPurpose', 0, 'ExpectedRemitFromPurpose', 'KYCDetails', 1),
  (445, 27, 'ExpectedRemitToCountry', 0, 'ExpectedRemitToCountry', 'KYCDetails', 1),
  (445, 28, 'ExpectedRemitToPurpose', 0, 'ExpectedRemitToPurpose', 'KYCDetails', 1),
  (445, 29, 'EmploymentYears', 0, 'EmploymentYears', 'KYCDetails', 1),
  (445, 30, 'FinancialDocuments', 0, 'FinancialDocuments', 'KYCDetails', 1),
  (445, 31, 'RetirementDate', 0, 'RetirementDate', 'KYCDetails', 1),
  (445, 32, 'EmployedIn', 0, 'EmployedIn', 'KYCDetails', 1),
  (445, 33, 'FundsSupporter', 0, 'FundsSupporter', 'KYCDetails', 1),
  (445, 34, 'Taz_pagenumber', 0, 'Taz_pagenumber', 'KYCDetails', 1),
  (445, 35, 'Taz_volumenumber', 0, 'Taz_volumenumber', 'KYCDetails', 1),
  (445, 36, 'Taz_recordnumber', 0, 'Taz_recordnumber', 'KYCDetails', 1),
  (445, 37, 'NoOfChildren', 0, 'NoOfChildren', 'KYCDetails', 1),
  (445, 38, 'PreviousEmployer', 0, 'PreviousEmployer', 'KYCDetails', 1),
  (445, 39, 'IncomeEarner', 0, 'IncomeEarner', 'KYCDetails', 1),
  (445, 40, 'Status', 0, 'Status', 'KYCDetails', 1)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (503, 0, 'CustomerType', 0, 'CustomerType', 'CustomerTypeControl', 2),
  (503, 1, 'BranchCode', 0, 'BranchCode', 'CustomerTypeControl', 2),
  (503, 2, 'BaseType', 0, 'BaseType', 'CustomerTypeControl', 2),
  (503, 3, 'Description', 0, 'Description', 'CustomerTypeControl', 2),
  (503, 4, 'SeriesFrom', 0, 'SeriesFrom', 'CustomerTypeControl', 2),
  (503, 5, 'CurrentSeriesNo', 0, 'CurrentSeriesNo', 'CustomerTypeControl', 2),
  (503, 6, 'SeriesTo', 0, 'SeriesTo', 'CustomerTypeControl', 2),
  (503, 7, 'CreateDate', 0, 'CreateDate', 'CustomerTypeControl', 2),
  (503, 8, 'LastModifiedDate', 0, 'LastModifiedDate', 'CustomerTypeControl', 2),
  (503, 9, 'Authorised', 0, 'Authorised', 'CustomerTypeControl', 2),
  (503, 10, 'Operator', 0, 'Operator', 'CustomerTypeControl', 2),
  (503, 11, 'Supervisor', 0, 'Supervisor', 'CustomerTypeControl', 2),
  (503, 12, 'IsActive', 0, 'IsActive', 'CustomerTypeControl', 2),
  (503, 13, 'InoperativePeriod', 0, 'InoperativePeriod', 'CustomerTypeControl', 2),
  (503, 14, 'IsForMobile', 0, 'IsForMobile', 'CustomerTypeControl', 2),
  (503, 15, 'checkdigitreq', 0, 'checkdigitreq', 'CustomerTypeControl', 2),
  (503, 16, 'IsHUF', 0, 'IsHUF', 'CustomerTypeControl', 2)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (523, 0, 'Code', 0, 'Code', 'CellProviderMaster', 2),
  (523, 1, 'Descr', 0, 'Descr', 'CellProviderMaster', 2)
GO
INSERT INTO TableAndFieldNames (TableNumber, FieldNumber, FieldName, FieldType, FieldDescription, TableName, TableType) VALUES
  (648, 0, 'CustNo', 0, 'CustNo', 'CustomerSignatures', 1),
  (648, 1, 'Photo', 0, 'Photo', 'CustomerSignatures', 1),
  (648, 2, 'Sign', 0, 'Sign', 'CustomerSignatures', 1),
  (648, 3, 'Authorised', 0, 'Authorised', 'CustomerSignatures', 1),
  (648, 4, 'Status', 0, 'Status', 'CustomerSignatures', 1),
  (648, 5, 'Operator', 0, 'Operator', 'CustomerSignatures', 1),
  (648, 6, 'Supervisor', 0, 'Supervisor', 'CustomerSignatures', 1),
  (648, 7, 'EntryNode', 0, 'EntryNode', 'CustomerSignatures', 1),
  (648, 8, 'AuthoNode', 0, 'AuthoNode', 'CustomerSignatures', 1),
  (648, 9, 'EntryTime', 0, 'EntryTime', 'CustomerSignatures', 1),
  (648, 10, 'AuthorisedDateTime', 0, 'AuthorisedDateTime', 'CustomerSignatures', 1),
  (648, 11, 'PhotText', 0, 'PhotText', 'CustomerSignatures', 1),
  (648, 12, 'SignText', 0, 'SignText', 'CustomerSignatures', 1)
GO
-- Customer types: 1 individual (BaseType 5 = CustomerTypesEnum.Individual), 2 corporate (6 = Corporate),
-- authorised and active, each with its own number series.
INSERT INTO CustomerTypeControl (BranchCode, BaseType, Description, SeriesFrom, CurrentSeriesNo, SeriesTo, CreateDate,
  Authorised, Operator, Supervisor, IsActive, InoperativePeriod, IsForMobile, checkdigitreq, IsHUF)
VALUES (1001, 5, 'INDIVIDUAL', 1, 0, 499999, '20261214', 1, 1, 1, 1, 0, 0, 0, 0)
GO
INSERT INTO CustomerTypeControl (BranchCode, BaseType, Description, SeriesFrom, CurrentSeriesNo, SeriesTo, CreateDate,
  Authorised, Operator, Supervisor, IsActive, InoperativePeriod, IsForMobile, checkdigitreq, IsHUF)
VALUES (1001, 6, 'CORPORATE', 500000, 0, 999999, '20261214', 1, 1, 1, 1, 0, 0, 0, 0)
GO
-- One mobile provider for CellProvider1/2 and CustCellDetails.ProviderId.
INSERT INTO CellProviderMaster (Code, Descr) VALUES (1, 'MOBILE PROVIDER')
GO
-- A customer's additional details (bCustAdditionalInfo; the new-customer exception report joins it, the customer
-- check list reads its licence columns too).
CREATE TABLE CustAdditionalInfo (
  Code int NOT NULL PRIMARY KEY,
  FatherName varchar(60), IBAN varchar(40), PlaceOfBrith varchar(40),
  EmployerName varchar(60), EmployerPosition varchar(40), EmployerAdd1 varchar(60), EmployerAdd2 varchar(60),
  EmployerAdd3 varchar(60), EmployerContactNo varchar(20), RelatedtoBankStaff smallint, StaffName varchar(60),
  PanNoChangeTinNo varchar(30), PrniciplePlaceOfOper varchar(60), DocReceOfArticleifIncor smallint,
  NatureOfBusiness varchar(60), OwnerOfBusiness varchar(60), OwnerShipType varchar(30), BoardResoluAuthoOpenOfAc smallint,
  LetterofRefeNoofMini varchar(60), AuthoAgencyType varchar(30), AuthoAgencyDate datetime, AuthoAgencyNo varchar(30),
  TanNo varchar(30), NationalTinNo varchar(30), ContactMobileno varchar(20), Status tinyint,
  LicenseIssueDate datetime, LicenseExpiryDate datetime, LicenseIssueAuthority varchar(60), LicenseIssuePlace varchar(40)
)
GO

-- Aadhaar numbers mapped to accounts (dAadhaarNumberMapping): AutoNo numbered by the server; a
-- change keeps the row it replaces in PrevAuto; Status 9 = unmapped; FileRefAuto = the mapper file.
IF OBJECT_ID('AadhaarNumberMapping') IS NULL
CREATE TABLE AadhaarNumberMapping (
  AutoNo int IDENTITY(1,1) NOT NULL,
  AadhaarNumber numeric(12,0),
  AcNo numeric(18,0),
  BranchCode int,
  OprId int,
  EntryDate datetime,
  EntryTime datetime,
  EntryNode int,
  Status smallint,
  Authorised smallint,
  SprId int,
  AuthoDate datetime,
  AuthoTime datetime,
  PrevAuto int,
  FileGenerated smallint,
  FileRefAuto int,
  PRIMARY KEY (AutoNo)
)
GO
-- Mapper (FileType 1) and return (2) files generated (dAadhaarNumberMapping numbers AutoNo max + 1).
IF OBJECT_ID('AadhaarFileHistory') IS NULL
CREATE TABLE AadhaarFileHistory (
  AutoNo int NOT NULL,
  FileName varchar(200),
  GenOprId int,
  GenDate datetime,
  GenDateTime datetime,
  BankAadharIIN numeric(18,0),
  FileType smallint,
  PRIMARY KEY (AutoNo)
)
GO
-- Inward Aadhaar-based credit files: a header per file and its lines (VoucherEntry = accounts found).
IF OBJECT_ID('AadhaarInwardHeader') IS NULL
CREATE TABLE AadhaarInwardHeader (
  AutoNo int NOT NULL,
  FileName varchar(200),
  SettlementDate datetime,
  BranchCode int,
  DebitAcNo numeric(18,0),
  OprId int,
  Spr int,
  AuthoDate datetime,
  AuthoTime datetime,
  PRIMARY KEY (AutoNo)
)
GO
IF OBJECT_ID('AadhaarInwardDetails') IS NULL
CREATE TABLE AadhaarInwardDetails (
  HeaderAuto int,
  AcNo numeric(18,0),
  VoucherEntry smallint,
  FileGenerated smallint,
  FileRefAuto int
)
GO
-- Black-listed persons by instructing authority (bBlackListedCustomers; dBlackListedCustomers numbers
-- AutoId max + 1); Status 9 = unmarked.
IF OBJECT_ID('BlackListedCustomers') IS NULL
CREATE TABLE BlackListedCustomers (
  AutoId int NOT NULL,
  InstructingAuthority int,
  CustomerNumber int,
  CustomerType int,
  Name varchar(200),
  FirstName varchar(100),
  MiddleName varchar(100),
  LastName varchar(100),
  Name4 varchar(100),
  ResAddress1 varchar(100),
  ResAddress2 varchar(100),
  ResAddress3 varchar(100),
  ResCity varchar(50),
  LicenceNo varchar(50),
  PassportNumber varchar(50),
  PassportIssuePlace varchar(100),
  PassportIssueDate datetime,
  PAN varchar(20),
  RegistrationNo varchar(50),
  TazkiraNo varchar(50),
  XMLDataId bigint,
  Phone1 varchar(30),
  Phone2 varchar(30),
  Nationality varchar(100),
  BirthDate datetime,
  BirthPlace varchar(100),
  Quality varchar(100),
  Designation varchar(200),
  Remarks varchar(2000),
  IsBlackListed smallint,
  BlackListedDate datetime,
  Operator int,
  Supervisor int,
  Authorised smallint,
  Status smallint,
  EntryDate datetime,
  UnMarkDate datetime,
  UnMarkRemarks varchar(255),
  UnMarkOpr int,
  UnMarkSpr int,
  UnMarkAuthoDate datetime,
  PRIMARY KEY (AutoId)
)
GO
-- Customers black-listed by name at a branch (dBlackListedCustomers inserts them).
IF OBJECT_ID('BlackListByName') IS NULL
CREATE TABLE BlackListByName (
  CustNo int,
  FirstName varchar(100),
  MiddleName varchar(100),
  LastName varchar(100),
  TrnDate datetime,
  BranchCode int,
  Opr int,
  EntryNode int,
  EntryTime datetime,
  BlackListedRemarks varchar(255)
)
GO
-- Devices a daily agent may work from (dCustomer joins them to DailyAgent on AgentId).
IF OBJECT_ID('AgentDeviceMapping') IS NULL
CREATE TABLE AgentDeviceMapping (
  AgentId int NOT NULL,
  DeviceId varchar(100) NOT NULL,
  Status smallint,
  PRIMARY KEY (AgentId, DeviceId)
)
GO

-- Documents a customer or security may be asked for (bDocumentMaster).
CREATE TABLE DocumentMaster (
  Auto int NOT NULL, Description varchar(100), Date1 varchar(50), Date2 varchar(50), Number1 varchar(50),
  Number2 varchar(50), Quantity1 varchar(50), Quantity2 varchar(50), UnitofMeasure1 varchar(50), UnitofMeasure2 varchar(50),
  Amount1 varchar(50), Amount2 varchar(50), Operator int, Supervisor int, Authorised smallint, Status smallint,
  CustBankDocument smallint, PRIMARY KEY (Auto)
)
GO
-- The documents each security nature needs (bDocumentMasterMapping).
CREATE TABLE DocumentMasterMapping (
  Auto int NOT NULL, SecurityNature smallint, Document1Id int, Document2Id int, Document3Id int, Document4Id int,
  Document5Id int, Document6Id int, Document7Id int, Document8Id int, Document9Id int, Document10Id int,
  Document11Id int, Document12Id int, Document13Id int, Document14Id int, Document15Id int, Document16Id int,
  Document17Id int, Document18Id int, Document19Id int, Document20Id int, Operator int, Supervisor int,
  Authorised smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
-- Customer constitutions per language (customer and report joins).
CREATE TABLE Constitution (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- Customer groups and their group limit (bCustomerGroupMaster).
CREATE TABLE CustomerGroupMaster (
  Code int NOT NULL, Description varchar(100), EmailID varchar(100), GroupLimit money, NotRate decimal(15,6), PRIMARY KEY (Code)
)
GO
-- Customer categories per language (customer and report joins).
CREATE TABLE Category (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- Customer classifications per language (customer and report joins).
CREATE TABLE Classification (
  Code int NOT NULL, LangId varchar(10) NOT NULL, Descr varchar(100), PRIMARY KEY (Code, LangId)
)
GO
-- A customer's spouse and family (dCustomerSpoues).
CREATE TABLE CustomerSpouse (
  CustNo int NOT NULL, SpouseCode smallint NOT NULL, SpouseName varchar(100), CustId int, BranchCode int,
  Relation smallint, DateOfBirth datetime, Occupation smallint, Operator int, Supervisor int, Authorised smallint,
  Status smallint, PRIMARY KEY (CustNo, SpouseCode)
)
GO
-- A customer's authorised signatories (dCustSignatories).
CREATE TABLE CustSignatories (
  Auto int NOT NULL, BranchCode int, CustNo int, DepositNumber smallint, Name varchar(100), Designation varchar(50),
  Limit money, EffectiveDate datetime, ExpiryDate datetime, Status smallint, PRIMARY KEY (Auto)
)
GO
-- A customer's death marked and the authority to operate (bCustomerDeathHistory).
CREATE TABLE CustomerDeathHistory (
  Auto int NOT NULL, BranchCode int, CustNo int, DeathDate datetime, IntimationDate datetime, EntryDate datetime,
  EntryOpr int, EntryAuthorisedDate datetime, EntrySpr int, EntryAuthorised smallint, EntryStatus smallint,
  AuthorityEntryDate datetime, Remarks varchar(255), AuthorityEntryOpr int, AuthorityEntryAuthDate datetime,
  AuthorityEntrySpr int, AuthorityEntryAuthorised smallint, AuthorityEntryStatus smallint, MarkInd smallint,
  UserDeptWiseAutho smallint, Authorised smallint, Death smallint, AuthorityToOperate smallint, Status smallint, PRIMARY KEY (Auto)
)
GO
-- A customer's nominees (dCustomerNominee).
CREATE TABLE CustomerNominee (
  Auto int NOT NULL, CustNo int, BranchCode int, Name varchar(100), Relation varchar(100), BirthDate datetime,
  RelationCode smallint, Percentage money, Status smallint, NomineeCustNo int, PRIMARY KEY (Auto)
)
GO
-- Credit bureau gap data for an account (bCIBILGapDataEntry).
CREATE TABLE CIBILGapDataEntry (
  AutoNo int NOT NULL, BranchCode int, CustId int, Acno numeric(18,0), PurposeOfFinancing smallint,
  ContractNegativeStatus smallint, BirthSurname varchar(100), FateStatus smallint, BusinessName varchar(100),
  MonthlyExpense money, IndividualNegativeStatus smallint, NewTazkiraNumber varchar(30), PassportIssuerCountry int,
  ForeignUniqueId varchar(30), LabourCard varchar(50), IndividualResPostalCode varchar(20), TradeName varchar(100),
  LegalForm smallint, BusinessStatus smallint, NoOfEmployees smallint, CompanyAddressPostalCode varchar(20),
  AdditionalInformation varchar(50), Status smallint, Authorised smallint, OperatorId int, SupervisorId int,
  EntryDate datetime, AuthorisedDate datetime, PRIMARY KEY (AutoNo)
)
GO
-- Directors related to a customer (dCustDirRelation).
CREATE TABLE CustDirRelation (
  Auto int NOT NULL, BranchCode int, CustNo int, Acno numeric(18,0), DirCode smallint, RelCode smallint,
  MapDate datetime, Opr smallint, EntryNode int, Status smallint, DelOpr smallint, DelNode int, DelDate datetime, PRIMARY KEY (Auto)
)
GO
-- Customer numbers merged into another (dCustomer: MappedCustNo holds the merged numbers' list, AcNoList the
-- accounts moved; Auto is numbered by the server, which the code sets on Oracle only).
CREATE TABLE CustNoChangeHistory (
  Auto int IDENTITY(1,1) NOT NULL, CustNo int, MappedCustNo varchar(1000), Opr int, Node int, CorrDate datetime,
  CorrTime datetime, AcNoList varchar(4000), PRIMARY KEY (Auto)
)
GO
-- Customer freezes and their release (dCustomerFreez).
CREATE TABLE CustomerFreez (
  Auto int NOT NULL, CustNo int, WorkingDate datetime, Reason varchar(100), IsFreez smallint, Operator int,
  EntryNode int, EntryTime datetime, Status smallint, Authorised smallint, Supervisor int, AuthoNode int,
  AuthoriseTime datetime, FreezType smallint, PRIMARY KEY (Auto)
)
GO
-- A customer marked insolvent (bCustInsolventHistory).
CREATE TABLE CustomerInsolventHistory (
  Auto int NOT NULL, BranchCode int, CustNo int, InsolventDate datetime, InsolventRemarks varchar(100),
  EntryDate datetime, EntryAuthorisedDate datetime, EntryOpr int, EntryAuthorised smallint, EntryStatus smallint,
  EntrySpr int, AuthorityEntryDate datetime, AuthorityEntryAuthoDate datetime, AuthorityRemarks varchar(100),
  AuthorityOpr int, AuthorityEntryAutho smallint, AuthorityEntryStatus smallint, AuthoritySpr int, MarkInd smallint,
  UserDeptWiseAutho smallint, Authorised smallint, InSolvent smallint, AuthorityToOperate smallint, PRIMARY KEY (Auto)
)
GO
-- The KYC fields a customer base type must have (dCustomerDefaultPara).
CREATE TABLE CustomerKYCPara (
  TableCode smallint, FieldCode smallint, FieldDescr varchar(100), Mandatary int, CustBaseType smallint
)
GO
-- The values a new customer of a base type starts with (dCustomerDefaultValues: where CustBaseType = n;
-- bCustomerDefaultValues.FillRs writes every column and saves through UpdateDataTable).
CREATE TABLE CustomerDefaultValues (
  CustBaseType smallint NOT NULL, Title varchar(20), Name varchar(100), ShortName varchar(50),
  BirthDate datetime, AnniversaryDate datetime, Sex varchar(10), ResAddress1 varchar(100),
  ResAddress2 varchar(100), ResAddress3 varchar(100), ResPin varchar(10), ResPhone1 varchar(30),
  ResPhone2 varchar(30), ResFax varchar(30), Office varchar(50), Designation varchar(50),
  OfficeAddress1 varchar(100), OfficeAddress2 varchar(100), OfficeAddress3 varchar(100), OffPin varchar(10),
  OffPhone1 varchar(30), OffPhone2 varchar(30), OffFax varchar(30), EmailID varchar(100), Web varchar(100),
  CellPhone varchar(30), Membertype varchar(50), PAN varchar(20), BSRCode varchar(50), Category smallint,
  Country smallint, Constitution smallint, Classification smallint, Occupation smallint, Location smallint,
  Minor smallint, Staff smallint, ITCode smallint, PassportNumber varchar(50), PassportIssueDate datetime,
  PassportExpiryDate datetime, PassportIssuePlace varchar(50), ContactPerson varchar(50),
  ContactAddress1 varchar(100), ContactAddress2 varchar(100), ContactAddress3 varchar(100),
  ContactCity varchar(50), ContactPin varchar(10), ContactPhoneNo varchar(30), VIP smallint,
  EnqTerminalAllowed smallint, EnqTerminalPassword varchar(100), TeleBankingAllowed smallint,
  EBankAllowed smallint, ATMAllowed smallint, WAPAllowed smallint, EmailAllowed smallint,
  RATAllowed smallint, CreditCardAllowed smallint, CreditCardType smallint, CreditCardIssueBy varchar(50),
  CreditCardExpiryDate datetime, EmpID varchar(50), RegistrationNo varchar(50), RegistrationDate datetime,
  CreditGrade varchar(100), CapAdqCode varchar(100), GuardianCustNo int, MemberNo varchar(50),
  LicenceNo varchar(50), IdentityNo varchar(50), TDS smallint, TDSReason varchar(100), StatementInd smallint,
  StatementFrq smallint, CorrEmail varchar(100), TotalValueOfShares money, CustomerRemarks varchar(255),
  Religion smallint, Caste smallint, ResCityCode smallint, CorrCityCode smallint, ExRBICode varchar(50),
  ImRBICode varchar(50), ExpImpCode varchar(50), PrefIBUserID varchar(50), Provider1 smallint,
  Provider2 smallint, CellNo1 numeric(18,0), CellNo2 numeric(18,0), ManageBy smallint, Marital smallint,
  RelationMinor smallint, AnnualIncome money, ElectroCard varchar(50), CitizenId varchar(50),
  FirmBranch varchar(50), PlaceIncorporated varchar(50), PlaceRegistration varchar(50),
  MemorandumArticles smallint, STaxRegistration varchar(50), ExciseTaxRegistration varchar(50),
  DateOfRegistration datetime, EducationQualification smallint, House smallint, Vehicle smallint,
  Salaried smallint, MedicalInsurance smallint, Car smallint, TwoWheeler smallint, CellOn smallint,
  Computer smallint, ForeignDetails smallint, FroeignDet1 varchar(100), FroeignDet2 varchar(100),
  FroeignDet3 varchar(100), FinancialDetails smallint, Assets money, Liabilities money, Turnover money,
  EmpOfficeAdd1 varchar(100), EmpOfficeAdd2 varchar(100), EmpOfficeAdd3 varchar(100), EmpOfficeCity smallint,
  EmpOfficePincode int, GrandFather varchar(100), FirstName varchar(100), MiddleName varchar(100),
  LastName varchar(100), FirstNameLocal varchar(100), MiddleNameLocal varchar(100),
  LastNameLocal varchar(100), ResAdd1Local varchar(100), ResAdd2Local varchar(100),
  ResAdd3Local varchar(100), ResCityLocal varchar(100), FatherName varchar(100), PlaceOfBrith varchar(100),
  EmployerName varchar(100), EmployerPosition varchar(100), EmployerAdd1 varchar(100),
  EmployerAdd2 varchar(100), EmployerAdd3 varchar(100), EmployerContactNo varchar(100),
  RelatedtoBankStaff smallint, StaffName varchar(100), PanNoChangeTinNo varchar(100),
  PrniciplePlaceOfOper varchar(100), DocReceOfArticleifIncor smallint, NatureOfBusiness varchar(100),
  OwnerOfBusiness varchar(100), OwnerShipType varchar(100), BoardResoluAuthoOpenOfAc smallint,
  LetterofRefeNoofMini varchar(100), AuthoAgencyType varchar(100), AuthoAgencyDate datetime,
  AuthoAgencyNo varchar(100), NomineesInfo smallint, MultipleRemarks smallint, SocietyDetails smallint,
  SeniorCitizenMarkDate datetime, SBTaxRatePattern smallint, CustStatus smallint, Purpose smallint,
  Sector smallint, CHealth smallint, ChmName varchar(100), ChmAdd1 varchar(100), ChmAdd2 varchar(100),
  ChmAdd3 varchar(100), ChmCity varchar(50), ChmPin int, ChmFromDate datetime, ChmToDate datetime,
  SecName varchar(100), SecAdd1 varchar(100), SecAdd2 varchar(100), SecAdd3 varchar(100),
  SecCity varchar(50), SecPin int, SecFromDate datetime, SecToDate datetime, VisaNo varchar(50),
  VisaCountry varchar(50), VisaIsuueDate datetime, VisaExpiryDate datetime, VisaType varchar(50),
  custhealth int, COPMode int, Term smallint, LegalStatus smallint, Period smallint, Nature int,
  CustCityzenIdDate datetime, CustCityzenIdExpireDate datetime, CustCityzenIdPlace varchar(100),
  GuardianBirthDate datetime, GuardianPassportIssueDate datetime, GuardianCityZenIssueDate datetime,
  GuardianCityZenExpireDate datetime, GuardianPassportExpireDate datetime, GuardianName varchar(100),
  GuardianAdd1 varchar(100), GuardianAdd2 varchar(100), GuardianAdd3 varchar(100),
  GuardianPassportNo varchar(100), GuardianCityzenId varchar(100), GuardianCellPhone varchar(100),
  GuardianCityIssuePlace varchar(100), GuardianPassportIssuePlace varchar(100),
  GuardianRelationShipMinior smallint, RegistrationAuthority varchar(50),
  ExpectedRemitFromCountry varchar(50), ExpectedRemitFromPurpose varchar(100),
  ExpectedRemitToCountry varchar(50), ExpectedRemitToPurpose varchar(100), EmploymentYears int,
  FinancialDocuments smallint, RetirementDate datetime, Landmark varchar(100), PerLandmark varchar(100),
  OfficeLandmark varchar(100), ReferenceBy smallint, EmployedIn smallint, Taz_pagenumber varchar(20),
  Taz_volumenumber varchar(20), Taz_recordnumber varchar(20), CommunicationLanguage smallint, PRIMARY KEY (CustBaseType)
)
GO
-- Employees retired (dCustomer.MareEmployeeAsRetire; Auto numbered by the server, as the code sets it on Oracle only).
CREATE TABLE EmployeeRetireHistory (
  RetireReason varchar(500), CustNo int, EmpID varchar(50), WorkingDate datetime, Node smallint, Opr smallint,
  Auto int IDENTITY(1,1) NOT NULL, EntryTime datetime, Status smallint, PRIMARY KEY (Auto)
)
GO
-- Remarks on a customer (dCustomerRemarks).
CREATE TABLE CustomerRemarks (
  Auto int NOT NULL, BranchCode int, CustNo int, RemType smallint, Remarks varchar(255), Status smallint, PRIMARY KEY (Auto)
)
GO
-- A customer's accounts at other banks (dCustOtherBankDetails).
CREATE TABLE CustOtherBankDetails (
  CustNo int NOT NULL, Srno int NOT NULL, AcName varchar(100), AcType varchar(30), BankName varchar(100),
  BankAddress varchar(100), Status smallint, AcNumber varchar(30), PRIMARY KEY (CustNo, Srno)
)
GO
-- Customers waiting (dCustomerFreez).
CREATE TABLE customerwaiting (
  CustomerNumber int, Code int, LoanNo int, OpenDate datetime, Name varchar(100), Address1 varchar(100),
  Address2 varchar(100), Address3 varchar(100), City varchar(50), PinCode int, Phone varchar(20), Email varchar(100)
)
GO
-- Customers marked operative or inoperative (dCustOperativeMarking).
CREATE TABLE CustOperativeMarking (
  Auto int NOT NULL, CustNo int, OperativeDate datetime, Operator int, EntryTime datetime, EntryNode int,
  Authorised smallint, Supervisor int, AuthorisedTime datetime, AuthoNode int, Status smallint, Remarks varchar(255),
  UserDeptWiseAutho smallint, IsInoperative smallint, PRIMARY KEY (Auto)
)
GO
-- Directors (dCustDirRelation).
CREATE TABLE DirectorMaster (
  Code int NOT NULL, Name varchar(100), PRIMARY KEY (Code)
)
GO
-- Document types.
CREATE TABLE DocumentTypeMaster (
  Code int NOT NULL, Descr varchar(100), PRIMARY KEY (Code)
)
GO
-- Employers of customers.
CREATE TABLE EmployerMaster (
  Code int NOT NULL, EmployerName varchar(100), EmployerAdd2 varchar(60), EmployerAdd3 varchar(60),
  EmployerCity varchar(50), EmployerAdd1 varchar(60), EmployerPincode int, PRIMARY KEY (Code)
)
GO
-- Castes (customer and report joins).
CREATE TABLE Caste (
  Code int NOT NULL, CDescr varchar(100), ReligionCode int, PRIMARY KEY (Code)
)
GO
-- Customer numbers mapped from an old number to a new one; dCustomer marks them done (Status 1).
CREATE TABLE CustUpdateMapping (
  OldCustNo int, NewCustNo int, Status smallint
)
GO
-- CAMS accounts and the customer they belong to (dLoanDepositPara reads by AcNo; dCustomer repoints
-- CustomerNumber when customers are merged).
CREATE TABLE CAMSAccountMaster (
  AcNo numeric(18,0), CustomerNumber int
)
GO

-- Partners of a customer firm (bCustomerPartners / dCustomerPartner, saved by PartnerNo).
CREATE TABLE PartnerEntry (
  PartnerNo int NOT NULL,
  Branchcode int,
  CustomerNo int,
  Name varchar(100),
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  City varchar(50),
  PinCode varchar(10),
  Relation smallint,
  BirthDate datetime,
  Percentage decimal(9,4),
  Status smallint,
  PRIMARY KEY (PartnerNo)
)
GO
-- Accounts of a customer marked retired (dCustomer), Status 1 once dealt with.
CREATE TABLE RetireEmployeeAc (
  CustNo int,
  AcNo numeric(18,0),
  DepositNumber int,
  Status smallint,
  Opr int,
  EntryNode int
)
GO
-- Thumb impressions of customers and account signatories (bThumbImpressions), numbered by Auto.
CREATE TABLE ThumbImpressions (
  Auto int NOT NULL,
  BatchId int,
  PrevBatchId int,
  BranchCode int,
  EntryType smallint,
  CustNo int,
  Acno numeric(18,0),
  SignatoriesNo int,
  UserID int,
  Name varchar(100),
  ThumbTextFIR text,
  Operator int,
  EntryTime datetime,
  EntryNode int,
  Authorised smallint,
  Supervisor int,
  AuthoNode int,
  AuthorisedDateTime datetime,
  Status smallint,
  FINGERID int,
  ThumbImage image,
  PRIMARY KEY (Auto)
)
GO
-- Transactions made with a customer's device (fingerprint) check (dFPData inserts by position: by, branch, customer, account, for, operator, time, node).
CREATE TABLE TransWithDeviceAccessLog (
  TransBy varchar(50),
  BranchCode int,
  CustNo int,
  AcNo numeric(18,0),
  TransFor varchar(100),
  Opr int,
  EntryTime datetime,
  NodeId int
)
GO

-- A minor's guardian with photo and signature, entered and passed (bGuardianSignatures /
-- dGuardianSignatures).
CREATE TABLE GuardianSignatures (
  Auto int NOT NULL,
  BranchCode int,
  CustNo int,
  FirstCode int,
  FieldCode smallint,
  Name varchar(100),
  RelationMinor int,
  BirthDate datetime,
  Address1 varchar(100),
  Address2 varchar(100),
  Address3 varchar(100),
  CellPhone varchar(20),
  CitizenId varchar(50),
  CitizenIdIssueDate datetime,
  CitizenIdExpiryDate datetime,
  CitizenIdIssuePlace varchar(100),
  PassportNumber varchar(50),
  PassportIssueDate datetime,
  PassportExpiryDate datetime,
  PassportIssuePlace varchar(100),
  Photo image,
  Sign image,
  OldValue varchar(200),
  PrevAuto int,
  Operator int,
  Supervisor int,
  EntryNode int,
  AuthoNode int,
  EntryTime datetime,
  AuthorisedDateTime datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Fingerprints taken for a customer (bFPData / dFPData), the device listener's captures
-- (ListenerMaster) and the migrated ones mapped to customers and accounts (dFPMigrationMain).
CREATE TABLE FPData (
  Auto int NOT NULL,
  BatchId int,
  BranchCode int,
  CustNo int,
  Acno numeric(18,0),
  ShortName varchar(50),
  FingerID int,
  DeviceType smallint,
  Template varchar(max),
  RawData varchar(max),
  Processed smallint,
  Operator int,
  Supervisor int,
  EntryNode int,
  AuthoNode int,
  EntryTime datetime,
  AuthorisedDateTime datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE ListenerMaster (
  Auto int NOT NULL,
  BatchId int,
  BranchCode int,
  CustNo int,
  ShortName varchar(50),
  FingerID int,
  DeviceType smallint,
  Template varchar(max),
  RawData varchar(max),
  Processed smallint,
  Operator int,
  Supervisor int,
  EntryNode int,
  AuthoNode int,
  EntryTime datetime,
  AuthorisedDateTime datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
CREATE TABLE FPDataMapping (
  FPDataBatchId int,
  FPDataAuto int,
  CustNo int,
  Acno numeric(18,0),
  SignatoriesNo varchar(20),
  EntryTime datetime,
  Status smallint
)
GO
CREATE TABLE FPCustomerMapping (
  AutoId int IDENTITY(1,1) NOT NULL,
  FPDataBatchId int,
  CustNo int,
  MainCustNo int,
  Status smallint,
  PRIMARY KEY (AutoId)
)
GO
-- Migrated fingerprints deleted from a batch (dFPMigrationMain).
CREATE TABLE FPDelLog (
  Auto int IDENTITY(1,1) NOT NULL,
  BatchId int,
  Operator int,
  EntryTime datetime,
  EntryNode int,
  Supervisor int,
  AuthoNode int,
  AuthorisedDateTime datetime,
  Authorised smallint,
  Status smallint,
  PRIMARY KEY (Auto)
)
GO
-- Member types of a society's members (Customer.MemberType; clsSociety.DCBLoanAcSystem joins it on Code).
IF OBJECT_ID('MemberType') IS NULL
CREATE TABLE MemberType (
  Code smallint NOT NULL,
  PRIMARY KEY (Code)
)
GO
