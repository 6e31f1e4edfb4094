-- Stand-in for the SQL Server objects of Authentication.svc: sign-in, accounts and menus, passwords, forgot password, mail.

CREATE TABLE IF NOT EXISTS hd_AccessLog (
  AccessLogId INT AUTO_INCREMENT PRIMARY KEY,
  LoginId INT,
  SessionId VARCHAR(100),
  LoginInfo VARCHAR(500),
  MacAddress VARCHAR(50) NULL,
  LoginTime DATETIME,
  LogoutTime DATETIME NULL,
  Status VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS hd_LoginPolicy (
  LoginPolicyId INT AUTO_INCREMENT PRIMARY KEY,
  ApplicableDate DATETIME,
  MinPasswordLength INT,
  MaxPasswordLength INT,
  MinAlphabets INT,
  MinNumerics INT,
  MinSpecialChars INT,
  PasswordExpiryDays INT,
  MaxForgotPwdAttempts INT
);

CREATE TABLE IF NOT EXISTS hd_theme (
  ThemeId INT PRIMARY KEY,
  ThemeName VARCHAR(200),
  CssPath VARCHAR(200),
  IsActive TINYINT(1)
);

CREATE TABLE IF NOT EXISTS sms_buffer (
  SmsBufferId BIGINT AUTO_INCREMENT PRIMARY KEY,
  phoneNo VARCHAR(20),
  message TEXT,
  noOfAttempts INT,
  RefId INT NULL,
  createdon DATETIME
);

CREATE TABLE IF NOT EXISTS hd_ForgetPassword (
  ForgetPasswordId INT AUTO_INCREMENT PRIMARY KEY,
  CustomerId INT,
  Email VARCHAR(200),
  RandomPasswordSent VARBINARY(512),
  RandomTranPasswordSent VARBINARY(512),
  CreatedBy INT,
  CreatedOn DATETIME,
  IsUsed TINYINT(1) DEFAULT 0
);

CREATE TABLE IF NOT EXISTS hd_ForgotPwdAttempt (
  LoginName VARCHAR(100),
  AttemptDate DATE,
  AttemptCount INT,
  PRIMARY KEY (LoginName, AttemptDate)
);

DELIMITER $$

-- Signs in with the sign-in password (or the transaction password when p_ChkTranPwd = 1); logs the access.
CREATE OR REPLACE PROCEDURE pr_hd_AuthenticateUser(IN p_loginName VARCHAR(100), IN p_password VARCHAR(512),
  IN p_loginType TINYINT(1), IN p_sessionId VARCHAR(100), IN p_loginInfo VARCHAR(500), IN p_MacAddress VARCHAR(50),
  IN p_ChkTranPwd INT, OUT p_out_userId INT, OUT p_out_clientId INT, OUT p_out_orgElementId INT,
  OUT p_out_isNeverChangedPwd TINYINT(1), OUT p_out_userLastLogInTime DATETIME,
  OUT p_out_isNaverChangeLoginName TINYINT(1), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LoginId, ClientId, OrgElementId, IsNeverChangedPwd, LastLoginTime, IsNeverChangedLoginName
    INTO p_out_userId, p_out_clientId, p_out_orgElementId, p_out_isNeverChangedPwd, p_out_userLastLogInTime,
         p_out_isNaverChangeLoginName
    FROM hd_Login
   WHERE LoginName = p_loginName
     AND CAST(p_password AS BINARY) = IF(p_ChkTranPwd = 1, TranPassword, Password)
   LIMIT 1;
  IF p_out_userId IS NULL THEN
    SET error = 'Invalid login name or password.';
  ELSE
    UPDATE hd_Login SET LastLoginTime = NOW() WHERE LoginId = p_out_userId;
    INSERT INTO hd_AccessLog (LoginId, SessionId, LoginInfo, MacAddress, LoginTime, Status)
    VALUES (p_out_userId, p_sessionId, p_loginInfo, p_MacAddress, NOW(), 'Success');
  END IF;
END$$

-- The login's accounts, then its branches.
CREATE OR REPLACE PROCEDURE pr_hd_getAccountsByLoginId(IN p_loginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT AccountId AS accountId, OrgElementId, IsHostAccount FROM hd_LoginAccount WHERE LoginId = p_loginId;
  SELECT DISTINCT OrgElementId FROM hd_LoginAccount WHERE LoginId = p_loginId;
END$$

-- The active accounts of a comma list of account ids.
CREATE OR REPLACE PROCEDURE pr_hd_getAccountsMenu(IN p_accountIdList VARCHAR(4000), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.AccountId, a.orgelementid AS OrgElementId, h.AccountTypeCode, a.AccountNumberForDisplay, h.HeadName,
         a.AccountHeadId, h.currencyid AS CurrencyId, a.Balance, 'Active' AS status
    FROM b_Account a JOIN g_AccountHead h ON h.AccountHeadId = a.AccountHeadId
   WHERE FIND_IN_SET(a.AccountId, p_accountIdList) AND a.IsActive = 1
   ORDER BY a.AccountId;
END$$

-- The menus of the account types, then the default menu of each type.
CREATE OR REPLACE PROCEDURE pr_hd_getMenuByAccountType(IN p_logInId INT, IN p_accountTypeList VARCHAR(4000),
  OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT m.MenuId, m.ParentMenuId, m.MenuName, m.PageUrl, m.SortOrder, t.AccountTypeCode
    FROM hd_Menu m JOIN hd_MenuAccountType t ON t.MenuId = m.MenuId
   WHERE FIND_IN_SET(t.AccountTypeCode, p_accountTypeList)
   ORDER BY t.AccountTypeCode, m.SortOrder;
  SELECT MenuId, AccountTypeCode, IsDefault FROM hd_MenuAccountType
   WHERE FIND_IN_SET(AccountTypeCode, p_accountTypeList) AND IsDefault = 1;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_getloginDetailsforChangePwd(IN P_loginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LoginId, Password, TranPassword FROM hd_Login WHERE LoginId = P_loginId;
END$$

-- Checks a plain password against the login policy in force.
CREATE OR REPLACE PROCEDURE pr_hd_ValidatedPassword(IN p_password VARCHAR(500), OUT error VARCHAR(500))
BEGIN
  DECLARE v_min, v_max, v_alpha, v_num, v_special INT;
  SET error = '';
  SELECT MinPasswordLength, MaxPasswordLength, MinAlphabets, MinNumerics, MinSpecialChars
    INTO v_min, v_max, v_alpha, v_num, v_special
    FROM hd_LoginPolicy WHERE ApplicableDate <= NOW() ORDER BY ApplicableDate DESC LIMIT 1;
  SET p_password = IFNULL(p_password, '');
  IF CHAR_LENGTH(p_password) < IFNULL(v_min, 0) THEN
    SET error = CONCAT('Password must have at least ', v_min, ' characters.');
  ELSEIF CHAR_LENGTH(p_password) > IFNULL(v_max, 500) THEN
    SET error = CONCAT('Password must have at most ', v_max, ' characters.');
  ELSEIF CHAR_LENGTH(REGEXP_REPLACE(p_password, '[^A-Za-z]', '')) < IFNULL(v_alpha, 0) THEN
    SET error = CONCAT('Password must have at least ', v_alpha, ' letters.');
  ELSEIF CHAR_LENGTH(REGEXP_REPLACE(p_password, '[^0-9]', '')) < IFNULL(v_num, 0) THEN
    SET error = CONCAT('Password must have at least ', v_num, ' digits.');
  ELSEIF CHAR_LENGTH(REGEXP_REPLACE(p_password, '[A-Za-z0-9]', '')) < IFNULL(v_special, 0) THEN
    SET error = CONCAT('Password must have at least ', v_special, ' special characters.');
  END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_UpdatePassword(IN p_password VARCHAR(512), IN p_userId INT,
  IN p_isTransaction TINYINT(1), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  UPDATE hd_Login SET Password = IF(p_isTransaction, Password, CAST(p_password AS BINARY)),
         TranPassword = IF(p_isTransaction, CAST(p_password AS BINARY), TranPassword), IsNeverChangedPwd = 0,
         PwdChangedOn = NOW()
   WHERE LoginId = p_userId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetAccessLogs(IN p_LoginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LoginId, SessionId, LoginInfo, MacAddress, LoginTime, LogoutTime, Status
    FROM hd_AccessLog WHERE LoginId = p_LoginId ORDER BY AccessLogId DESC LIMIT 20;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_UpdateLoginName(IN p_LoginId INT, IN p_OldLoginName VARCHAR(100),
  IN p_NewLoginName VARCHAR(100), IN p_ConfirmLoginName VARCHAR(100), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF NOT EXISTS (SELECT 1 FROM hd_Login WHERE LoginId = p_LoginId AND LoginName = p_OldLoginName) THEN
    SET error = 'Old login name is not correct.';
  ELSEIF IFNULL(p_NewLoginName, '') = '' OR BINARY p_NewLoginName <> BINARY IFNULL(p_ConfirmLoginName, '') THEN
    SET error = 'Login name confirmation does not match.';
  ELSEIF EXISTS (SELECT 1 FROM hd_Login WHERE LoginName = p_NewLoginName AND LoginId <> p_LoginId) THEN
    SET error = 'Login name already exists.';
  ELSE
    UPDATE hd_Login SET LoginName = p_NewLoginName, IsNeverChangedLoginName = 0 WHERE LoginId = p_LoginId;
  END IF;
END$$

-- Counts today's forgot-password requests of a login name (adding P_Count) against the policy's maximum.
CREATE OR REPLACE PROCEDURE pr_hd_MaxforgotPwdAttempt(IN P_LoginName VARCHAR(100), IN P_Count INT,
  OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF P_Count > 0 THEN
    INSERT INTO hd_ForgotPwdAttempt (LoginName, AttemptDate, AttemptCount) VALUES (P_LoginName, CURDATE(), P_Count)
      ON DUPLICATE KEY UPDATE AttemptCount = AttemptCount + P_Count;
  END IF;
  SELECT P_LoginName AS LoginName,
         IFNULL((SELECT AttemptCount FROM hd_ForgotPwdAttempt WHERE LoginName = P_LoginName AND AttemptDate = CURDATE()), 0) AS AttemptCount,
         (SELECT MaxForgotPwdAttempts FROM hd_LoginPolicy WHERE ApplicableDate <= NOW() ORDER BY ApplicableDate DESC LIMIT 1) AS MaxAttempts,
         CURDATE() AS AttemptDate;
END$$

-- A random password that meets the login policy in force: letters, then digits, then special characters.
CREATE OR REPLACE PROCEDURE pr_hd_GenerateRandomPwd(OUT p_out_Password VARCHAR(100), OUT error VARCHAR(500))
BEGIN
  DECLARE v_min, v_alpha, v_num, v_special, v_len, i INT;
  DECLARE v_set VARCHAR(60);
  SET error = '';
  SELECT MinPasswordLength, MinAlphabets, MinNumerics, MinSpecialChars INTO v_min, v_alpha, v_num, v_special
    FROM hd_LoginPolicy WHERE ApplicableDate <= NOW() ORDER BY ApplicableDate DESC LIMIT 1;
  SET v_num = GREATEST(IFNULL(v_num, 0), 2), v_special = IFNULL(v_special, 0);
  SET v_len = GREATEST(IFNULL(v_min, 8), 8, v_num + v_special + IFNULL(v_alpha, 1)), p_out_Password = '', i = 0;
  WHILE i < v_len DO
    SET v_set = CASE WHEN i < v_len - v_num - v_special THEN 'ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnopqrstuvwxyz'
                     WHEN i < v_len - v_special THEN '23456789' ELSE '@#$' END;
    SET p_out_Password = CONCAT(p_out_Password, SUBSTRING(v_set, 1 + FLOOR(RAND() * CHAR_LENGTH(v_set)), 1)), i = i + 1;
  END WHILE;
END$$

-- Saves today's forgot-password request and gives the login the new passwords; a request already made today
-- comes back as a row and changes nothing.
CREATE OR REPLACE PROCEDURE pr_hd_save_ForgetPassword(IN p_customerId INT, IN p_Email VARCHAR(200),
  IN p_RandomPasswordSent VARBINARY(512), IN p_RandomTranPasswordSent VARBINARY(512), IN p_CreatedBy INT,
  OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF EXISTS (SELECT 1 FROM hd_ForgetPassword WHERE CustomerId = p_customerId AND CreatedOn >= CURDATE()) THEN
    SELECT ForgetPasswordId, CustomerId, Email, CreatedOn FROM hd_ForgetPassword
     WHERE CustomerId = p_customerId AND CreatedOn >= CURDATE();
  ELSE
    INSERT INTO hd_ForgetPassword (CustomerId, Email, RandomPasswordSent, RandomTranPasswordSent, CreatedBy, CreatedOn)
    VALUES (p_customerId, p_Email, p_RandomPasswordSent, p_RandomTranPasswordSent, p_CreatedBy, NOW());
    UPDATE hd_Login SET Password = p_RandomPasswordSent, TranPassword = p_RandomTranPasswordSent, IsPwdGenerated = 1
     WHERE LoginId = p_customerId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_NewPasswordGeneratedStatus(IN p_loginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  UPDATE hd_Login SET IsPwdGenerated = 0 WHERE LoginId = p_loginId;
  UPDATE hd_ForgetPassword SET IsUsed = 1 WHERE CustomerId = p_loginId AND IsUsed = 0;
END$$

-- A sub-user of a login, with its customer, client, branch and accounts; the plain passwords are stored encrypted.
CREATE OR REPLACE PROCEDURE pr_hd_CreateCorporateLoginUsers(IN p_LoginName VARCHAR(100), IN p_Pwd VARCHAR(100),
  IN p_loginId INT, IN p_TranPwd VARCHAR(100), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF EXISTS (SELECT 1 FROM hd_Login WHERE LoginName = p_LoginName) THEN
    SET error = 'Login name already exists.';
  ELSEIF NOT EXISTS (SELECT 1 FROM hd_Login WHERE LoginId = p_loginId) THEN
    SET error = 'Parent login not found.';
  ELSE
    INSERT INTO hd_Login (CustomerId, LoginName, Password, TranPassword, ClientId, OrgElementId, ParentLoginId)
    SELECT CustomerId, p_LoginName, TO_BASE64(AES_ENCRYPT(p_Pwd, 'HelpDeskStandIn1')),
           TO_BASE64(AES_ENCRYPT(p_TranPwd, 'HelpDeskStandIn1')), ClientId, OrgElementId, LoginId
      FROM hd_Login WHERE LoginId = p_loginId;
    INSERT INTO hd_LoginAccount (LoginId, AccountId, OrgElementId, IsHostAccount)
    SELECT LAST_INSERT_ID(), AccountId, OrgElementId, IsHostAccount FROM hd_LoginAccount WHERE LoginId = p_loginId;
  END IF;
END$$

DELIMITER ;

INSERT IGNORE INTO hd_LoginPolicy (LoginPolicyId, ApplicableDate, MinPasswordLength, MaxPasswordLength, MinAlphabets,
  MinNumerics, MinSpecialChars, PasswordExpiryDays, MaxForgotPwdAttempts) VALUES (1, '2020-01-01', 8, 20, 1, 1, 0, 90, 3);
INSERT IGNORE INTO g_BankVariables (NAME, value) VALUES ('IS_IB_TRANPASSWORD_REQUIRED', '1'), ('IB_LOGINDETAILS_MEDIA', '2');
INSERT IGNORE INTO hd_theme (ThemeId, ThemeName, CssPath, IsActive) VALUES
  (1, 'Blue', 'Styles/Blue.css', 1), (2, 'Green', 'Styles/Green.css', 0);
INSERT IGNORE INTO hd_emailconfig (EmailConfigId, EmailId, Password, SmtpClient, PortNumber, IsEnableSsl, IBLink) VALUES
  (1, 'ibanking@bank.example', CAST(TO_BASE64(AES_ENCRYPT('SinkPass1', 'HelpDeskStandIn1')) AS BINARY), '127.0.0.1', 2525, 0,
   'http://127.0.0.1:8080/');
-- menus of savings (1), current (2) and loan (81) accounts
INSERT IGNORE INTO hd_Menu (MenuId, ParentMenuId, MenuName, PageUrl, SortOrder) VALUES
  (1001, NULL, 'Accounts', '', 1), (1002, 1001, 'Account Summary', 'Accounts/Summary.aspx', 2),
  (1003, 1001, 'Ledger', 'Accounts/Ledger.aspx', 3), (1004, NULL, 'Fund Transfer', 'Transfer/Transfer.aspx', 4),
  (1005, NULL, 'Cheque Book Request', 'Requests/ChequeBook.aspx', 5), (1006, NULL, 'Loan Details', 'Loans/Details.aspx', 6);
INSERT IGNORE INTO hd_MenuAccountType (MenuId, AccountTypeCode, IsDefault) VALUES
  (1001, 1, 0), (1002, 1, 1), (1003, 1, 0), (1004, 1, 0), (1005, 1, 0),
  (1001, 2, 0), (1002, 2, 1), (1003, 2, 0), (1004, 2, 0), (1005, 2, 0),
  (1001, 81, 0), (1002, 81, 0), (1006, 81, 1);
