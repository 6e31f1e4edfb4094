-- Stand-in for the SQL Server schema: the tables that the services and the stand-in procedures use,
-- with just the columns used.

CREATE TABLE IF NOT EXISTS HD_YEAR (
  YearId INT PRIMARY KEY,
  YearValue INT
);

CREATE TABLE IF NOT EXISTS b_WorkingDate (
  WorkingDateId INT AUTO_INCREMENT PRIMARY KEY,
  WorkingDate DATETIME,
  DayEndFlag TINYINT(1)
);

CREATE TABLE IF NOT EXISTS hd_LoginText (
  LoginTextId INT AUTO_INCREMENT PRIMARY KEY,
  Heading VARCHAR(200),
  Description TEXT,
  SortOrder INT
);

CREATE TABLE IF NOT EXISTS hd_LoginText_Subtext (
  SubtextId INT AUTO_INCREMENT PRIMARY KEY,
  LoginTextId INT,
  subtext VARCHAR(1000)
);

CREATE TABLE IF NOT EXISTS g_OrgElement (
  OrgElementId INT PRIMARY KEY,
  BranchName VARCHAR(100),
  ConnectionStringName VARCHAR(100)
);

-- Tables that several services share.

CREATE TABLE IF NOT EXISTS hd_Login (
  LoginId INT AUTO_INCREMENT PRIMARY KEY,
  CustomerId INT,
  LoginName VARCHAR(100) UNIQUE,
  Password VARBINARY(256),
  TranPassword VARBINARY(256),
  ClientId INT,
  OrgElementId INT,
  IsNeverChangedPwd TINYINT(1) DEFAULT 1,
  IsNeverChangedLoginName TINYINT(1) DEFAULT 1,
  LastLoginTime DATETIME NULL,
  PwdChangedOn DATETIME NULL,
  ParentLoginId INT NULL,
  IsPwdGenerated TINYINT(1) DEFAULT 0,
  IsActive TINYINT(1) DEFAULT 1,
  InvalidAttempts INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS hd_LoginAccount (
  LoginId INT,
  AccountId INT,
  OrgElementId INT,
  IsHostAccount TINYINT(1) DEFAULT 0,
  PRIMARY KEY (LoginId, OrgElementId, AccountId)
);

CREATE TABLE IF NOT EXISTS g_GlobalClient (
  ClientId BIGINT PRIMARY KEY,
  AddressId INT,
  ClientName VARCHAR(200),
  DateOfBirth DATE NULL,
  PAN VARCHAR(20) NULL
);

CREATE TABLE IF NOT EXISTS b_Address (
  AddressId INT PRIMARY KEY,
  Email VARCHAR(200) NULL,
  Mobile VARCHAR(20) NULL,
  Address1 VARCHAR(200) NULL,
  Address2 VARCHAR(200) NULL,
  City VARCHAR(100) NULL,
  State VARCHAR(100) NULL,
  PinCode VARCHAR(20) NULL,
  Country VARCHAR(100) NULL
);

CREATE TABLE IF NOT EXISTS g_AccountHead (
  AccountHeadId INT PRIMARY KEY,
  HeadName VARCHAR(100),
  AccountTypeCode INT,
  currencyid INT NULL
);

CREATE TABLE IF NOT EXISTS b_Account (
  AccountId INT PRIMARY KEY,
  AccountNumberForDisplay VARCHAR(30),
  AccountHeadId INT,
  orgelementid INT,
  GlobalClientId BIGINT,
  OpenDate DATETIME NULL,
  Balance DECIMAL(18,2) DEFAULT 0,
  IsActive TINYINT(1) DEFAULT 1,
  IsChequeBookFacility TINYINT(1) DEFAULT 0
);

CREATE TABLE IF NOT EXISTS g_globalAccount (
  OrgElementId INT,
  AccountId INT,
  GlobalClientId BIGINT,
  AccountNumberForDisplay VARCHAR(30) UNIQUE,
  Balance DECIMAL(18,2) DEFAULT 0,
  PRIMARY KEY (OrgElementId, AccountId)
);

CREATE TABLE IF NOT EXISTS b_Transaction (
  TransactionId BIGINT AUTO_INCREMENT PRIMARY KEY,
  AccountId INT,
  OrgElementId INT,
  TransactionDate DATETIME,
  ValueDate DATETIME,
  Particulars VARCHAR(300),
  ChequeNo VARCHAR(20) NULL,
  Debit DECIMAL(18,2) DEFAULT 0,
  Credit DECIMAL(18,2) DEFAULT 0,
  IsPassed TINYINT(1) DEFAULT 1,
  CreatedBy INT NULL
);

CREATE TABLE IF NOT EXISTS g_BankVariables (
  NAME VARCHAR(100) PRIMARY KEY,
  value VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS hd_emailconfig (
  EmailConfigId INT AUTO_INCREMENT PRIMARY KEY,
  EmailId VARCHAR(200),
  Password VARBINARY(512),
  SmtpClient VARCHAR(200),
  PortNumber INT NULL,
  IsEnableSsl TINYINT(1) DEFAULT 0,
  IBLink VARCHAR(500) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS hd_Menu (
  MenuId INT PRIMARY KEY,
  ParentMenuId INT NULL,
  MenuName VARCHAR(100),
  PageUrl VARCHAR(300),
  SortOrder INT
);

CREATE TABLE IF NOT EXISTS hd_MenuAccountType (
  MenuId INT,
  AccountTypeCode INT,
  IsDefault TINYINT(1) DEFAULT 0,
  PRIMARY KEY (MenuId, AccountTypeCode)
);

CREATE TABLE IF NOT EXISTS hd_Request (
  RequestId INT AUTO_INCREMENT PRIMARY KEY,
  LoginId INT,
  AccountId INT,
  OrgElementId INT,
  RequestStatusId INT,
  RequestType INT,
  RequestDateTime DATETIME,
  RequestDetails VARCHAR(1000) NULL,
  RemarkByBankOfficer VARCHAR(1000) NULL
);

CREATE TABLE IF NOT EXISTS hd_RequestStatus (
  RequestStatusId INT PRIMARY KEY,
  StatusText VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS hd_RequestType (
  RequestTypeId INT PRIMARY KEY,
  RequestType VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS g_Currency (
  CurrencyID INT PRIMARY KEY,
  CurrencyDescription VARCHAR(100),
  isdomestic TINYINT(1) NULL,
  CurrencyCode CHAR(3)
);

CREATE TABLE IF NOT EXISTS b_Code (
  CodeId INT PRIMARY KEY,
  Description VARCHAR(200),
  Maincode VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS d_DepositScheme (
  DepositSchemeId INT PRIMARY KEY,
  schemeName VARCHAR(100),
  ProfitShareFrequency INT NULL,
  InterestCalculationMethod INT,
  ProductPrinciple INT,
  AccountTypeCode INT,
  IsFD TINYINT(1),
  MinAmount DECIMAL(18,2),
  MaxAmount DECIMAL(18,2),
  MinPeriod INT,
  MaxPeriod INT,
  PeriodUnit INT,
  InterestRate DECIMAL(7,4)
);

CREATE TABLE IF NOT EXISTS p_scheme (
  schemeid INT PRIMARY KEY,
  name VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS p_schemedetails (
  schemeid INT PRIMARY KEY,
  calculationtypeid INT
);

CREATE TABLE IF NOT EXISTS LCApplication (
  LCApplicationId INT AUTO_INCREMENT PRIMARY KEY,
  LCApplicationNo VARCHAR(50),
  amount DECIMAL(18,2),
  lcexpirydate DATETIME
);

CREATE TABLE IF NOT EXISTS LCAccountInfo (
  LCApplicationId INT,
  accountid INT,
  PRIMARY KEY (LCApplicationId, accountid)
);
