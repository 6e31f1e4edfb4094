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
