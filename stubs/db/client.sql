-- Stand-in for the SQL Server objects of Client.svc, FundTransfer.svc and FDAccountOpening.svc (accounts, ledger, transfers, account opening).

CREATE TABLE IF NOT EXISTS d_DepositAccount (
  AccountId INT AUTO_INCREMENT PRIMARY KEY,
  AccountNumber VARCHAR(30),
  DepositSchemeId INT,
  ClientId INT,
  Amount DECIMAL(18,2),
  InstallmentFrequency INT NULL,
  Period INT,
  OpenDate DATETIME,
  MaturityDate DATETIME,
  InterestRate DECIMAL(7,4),
  TransferAccountNumber VARCHAR(30)
);

CREATE TABLE IF NOT EXISTS b_LoanAccountRequest (
  RequestNo INT AUTO_INCREMENT PRIMARY KEY,
  ExistingCustomerFlag INT,
  CustomerId INT,
  LoanType VARCHAR(50),
  CustomerName VARCHAR(200),
  CustomerDOB DATE,
  CustomerMobile VARCHAR(20),
  CustomerAddress VARCHAR(500),
  CustomerRelation VARCHAR(50),
  CustomerAccount VARCHAR(30),
  LoanAmount DECIMAL(18,2),
  LoanPeriod INT,
  PeriodFrequency INT,
  CreatedOn DATETIME
);

CREATE TABLE IF NOT EXISTS b_DepositAccountRequest (
  RequestNo INT AUTO_INCREMENT PRIMARY KEY,
  AccountType INT,
  CustomerName VARCHAR(200),
  CustomerDOB VARCHAR(50),
  CustomerMobile VARCHAR(20),
  CustomerEmail VARCHAR(200),
  CustomerAddress VARCHAR(500),
  CustomerAdhaar VARCHAR(20),
  CustomerPan VARCHAR(20),
  CreatedOn DATETIME
);

DELIMITER $$

-- Client.GetAccountDetails: the account's row, balance from b_Account.
CREATE OR REPLACE PROCEDURE pr_hd_getAccountDetails(IN p_accountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = IF(EXISTS(SELECT 1 FROM b_Account WHERE AccountId = p_accountId), '', 'No such account found.');
  SELECT a.AccountId, a.AccountNumberForDisplay, h.HeadName, h.AccountTypeCode, c.ClientName AS CustomerName,
         a.OpenDate, a.Balance, h.currencyid AS CurrencyId, IF(a.IsActive, 'Active', 'Inactive') AS Status,
         a.orgelementid AS OrgElementId, o.BranchName
  FROM b_Account a
  LEFT JOIN g_AccountHead h ON h.AccountHeadId = a.AccountHeadId
  LEFT JOIN g_GlobalClient c ON c.ClientId = a.GlobalClientId
  LEFT JOIN g_OrgElement o ON o.OrgElementId = a.orgelementid
  WHERE a.AccountId = p_accountId;
END$$

-- Client.GetCustomerDetails: the account holder with the address.
CREATE OR REPLACE PROCEDURE pr_hd_getCustomerDetails(IN p_accountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = IF(EXISTS(SELECT 1 FROM b_Account WHERE AccountId = p_accountId), '', 'No such account found.');
  SELECT c.ClientId, c.ClientName AS CustomerName, c.DateOfBirth, CONCAT_WS(', ', d.Address1, d.Address2) AS Address,
         d.City, d.Mobile, d.Email, c.PAN, a.AccountId, a.AccountNumberForDisplay
  FROM b_Account a
  JOIN g_GlobalClient c ON c.ClientId = a.GlobalClientId
  LEFT JOIN b_Address d ON d.AddressId = c.AddressId
  WHERE a.AccountId = p_accountId;
END$$

-- Client.GetClientAddress: the caller passes an account id as p_clientId; read it as an account first, then as a client.
CREATE OR REPLACE PROCEDURE pr_hd_GetClientAddress(IN p_clientId BIGINT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_clientId BIGINT DEFAULT COALESCE((SELECT GlobalClientId FROM b_Account WHERE AccountId = p_clientId), p_clientId);
  SET error = IF(EXISTS(SELECT 1 FROM g_GlobalClient WHERE ClientId = v_clientId), '', 'No such client found.');
  SELECT d.Address1, d.Address2, d.City, d.State, d.PinCode, d.Country, d.Mobile, d.Email
  FROM g_GlobalClient c JOIN b_Address d ON d.AddressId = c.AddressId
  WHERE c.ClientId = v_clientId;
END$$

-- A date as the client writes it (dd/mm/yyyy, dd-mm-yyyy, dd-Mon-yyyy or yyyy-mm-dd, time ignored); NULL when none of these.
CREATE OR REPLACE FUNCTION fn_hd_ParseDate(p VARCHAR(50)) RETURNS DATE
BEGIN
  DECLARE v VARCHAR(50) DEFAULT SUBSTRING_INDEX(TRIM(p), ' ', 1);
  RETURN STR_TO_DATE(v, CASE WHEN v REGEXP '^[0-9]{1,2}/[0-9]{1,2}/[0-9]{4}$' THEN '%d/%m/%Y'
    WHEN v REGEXP '^[0-9]{1,2}-[0-9]{1,2}-[0-9]{4}$' THEN '%d-%m-%Y' WHEN v REGEXP '^[0-9]{1,2}-[a-z]{3}-[0-9]{4}$' THEN '%d-%b-%Y'
    WHEN v REGEXP '^[0-9]{4}-[0-9]{1,2}-[0-9]{1,2}$' THEN '%Y-%m-%d' END);
END$$

-- Client.GetLedger: passed postings between the dates (or the last p_rowCount when no dates) with a running balance.
CREATE OR REPLACE PROCEDURE pr_hd_x_r_ledger(IN p_accountId INT, IN p_fromDate VARCHAR(50), IN p_toDate VARCHAR(50),
  IN p_isStandardAccount INT, IN p_orgElementId INT, IN p_rowCount INT, IN p_ledgerType INT, IN p_flagshowUnPass INT,
  OUT error VARCHAR(500))
BEGIN
  DECLARE v_mini TINYINT DEFAULT COALESCE(p_fromDate, '') = '' AND COALESCE(p_toDate, '') = '';
  DECLARE v_from DATE DEFAULT IF(COALESCE(p_fromDate, '') = '', '1900-01-01', fn_hd_ParseDate(p_fromDate));
  DECLARE v_to DATE DEFAULT IF(COALESCE(p_toDate, '') = '', '9999-12-30', fn_hd_ParseDate(p_toDate));
  SET error = IF(v_from IS NULL OR v_to IS NULL, 'Invalid date.', '');
  WITH t AS (
    SELECT TransactionId, TransactionDate, ValueDate, Particulars, ChequeNo, Debit, Credit,
           SUM(Credit - Debit) OVER (ORDER BY TransactionDate, TransactionId) AS Balance,
           IF(v_mini, ROW_NUMBER() OVER (ORDER BY TransactionDate DESC, TransactionId DESC) <= p_rowCount,
              TransactionDate >= v_from AND TransactionDate < v_to + INTERVAL 1 DAY) AS Shown
    FROM b_Transaction
    WHERE AccountId = p_accountId AND OrgElementId = p_orgElementId AND (IsPassed = 1 OR p_flagshowUnPass = 1)),
  o AS (SELECT COALESCE(SUM(IF(Shown = 0 AND (v_mini OR TransactionDate < v_from), Credit - Debit, 0)), 0) AS Opening,
               COALESCE(SUM(IF(Shown = 1, Credit - Debit, 0)), 0) AS Moved FROM t)
  SELECT TransactionDate, ValueDate, Particulars, ChequeNo, Debit, Credit, Balance FROM (
    SELECT 0 AS Part, 0 AS TransactionId, NULL AS TransactionDate, NULL AS ValueDate, 'Opening Balance' AS Particulars,
           NULL AS ChequeNo, NULL AS Debit, NULL AS Credit, Opening AS Balance FROM o
    UNION ALL
    SELECT 1, TransactionId, TransactionDate, ValueDate, Particulars, ChequeNo, Debit, Credit, Balance FROM t WHERE Shown = 1
    UNION ALL
    SELECT 2, 0, NULL, NULL, 'Closing Balance', NULL, NULL, NULL, Opening + Moved FROM o) l
  WHERE error = ''
  ORDER BY Part, TransactionDate, TransactionId;
END$$

-- FundTransfer.Transfer: checks both accounts at HO and hands back, as XML, where each leg runs.
CREATE OR REPLACE PROCEDURE pr_hd_fundTransferGetInfo(IN p_fromAccountNumber VARCHAR(30), IN p_toAccountNumber VARCHAR(30),
  IN p_amount DECIMAL(18,2), IN p_remarks VARCHAR(300), IN p_userid INT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_fromId, v_fromOrg, v_toId, v_toOrg INT;
  DECLARE v_fromActive, v_toActive TINYINT;
  DECLARE v_balance DECIMAL(18,2);
  DECLARE v_fromCon, v_toCon VARCHAR(100);
  SELECT g.AccountId, g.OrgElementId, g.Balance, o.ConnectionStringName, a.IsActive INTO v_fromId, v_fromOrg, v_balance, v_fromCon, v_fromActive
  FROM g_globalAccount g LEFT JOIN g_OrgElement o ON o.OrgElementId = g.OrgElementId LEFT JOIN b_Account a ON a.AccountId = g.AccountId
  WHERE g.AccountNumberForDisplay = p_fromAccountNumber;
  SELECT g.AccountId, g.OrgElementId, o.ConnectionStringName, a.IsActive INTO v_toId, v_toOrg, v_toCon, v_toActive
  FROM g_globalAccount g LEFT JOIN g_OrgElement o ON o.OrgElementId = g.OrgElementId LEFT JOIN b_Account a ON a.AccountId = g.AccountId
  WHERE g.AccountNumberForDisplay = p_toAccountNumber;
  SET error = CASE WHEN v_fromId IS NULL THEN 'From account not found.'
                   WHEN v_toId IS NULL THEN 'To account not found.'
                   WHEN NOT v_fromActive THEN 'From account is inactive.'
                   WHEN NOT v_toActive THEN 'To account is inactive.'
                   WHEN p_fromAccountNumber = p_toAccountNumber THEN 'From and to accounts are the same.'
                   WHEN NOT p_amount > 0 THEN 'Amount must be more than zero.'
                   WHEN p_amount > v_balance THEN 'Insufficient balance.' ELSE '' END;
  IF error <> '' THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = error;
  END IF;
  SELECT CONCAT('<NewDataSet><Transfer><from_ac_con_string_name>', v_fromCon, '</from_ac_con_string_name><to_ac_con_string_name>',
    v_toCon, '</to_ac_con_string_name><ho_ac_con_string_name>', (SELECT ConnectionStringName FROM g_OrgElement WHERE OrgElementId = 1),
    '</ho_ac_con_string_name><from_account_id>', v_fromId, '</from_account_id><to_account_id>', v_toId,
    '</to_account_id><from_org_element_id>', v_fromOrg, '</from_org_element_id><to_org_element_id>', v_toOrg,
    '</to_org_element_id><amount>', p_amount, '</amount><remarks>',
    REPLACE(REPLACE(REPLACE(COALESCE(p_remarks, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'),
    '</remarks><user_id>', p_userid, '</user_id></Transfer></NewDataSet>') AS TransferXml;
END$$

-- One posting on an account of this database: the ledger row and the balances that the account reads show.
CREATE OR REPLACE PROCEDURE pr_hd_fundTransferPost(IN p_xml TEXT, IN p_leg VARCHAR(4), OUT p_tranId INT)
BEGIN
  DECLARE v_accountId INT DEFAULT ExtractValue(p_xml, CONCAT('//', p_leg, '_account_id'));
  DECLARE v_orgId INT DEFAULT ExtractValue(p_xml, CONCAT('//', p_leg, '_org_element_id'));
  DECLARE v_amount DECIMAL(18,2) DEFAULT ExtractValue(p_xml, '//amount');
  DECLARE v_delta DECIMAL(18,2) DEFAULT IF(p_leg = 'from', -v_amount, v_amount);
  IF p_leg = 'from' AND (SELECT Balance FROM b_Account WHERE AccountId = v_accountId FOR UPDATE) < v_amount THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Insufficient balance.';
  END IF;
  INSERT INTO b_Transaction (AccountId, OrgElementId, TransactionDate, ValueDate, Particulars, Debit, Credit, IsPassed, CreatedBy)
  VALUES (v_accountId, v_orgId, NOW(), NOW(),
    REPLACE(REPLACE(REPLACE(ExtractValue(p_xml, '//remarks'), '&lt;', '<'), '&gt;', '>'), '&amp;', '&'),
    GREATEST(-v_delta, 0), GREATEST(v_delta, 0), 1, ExtractValue(p_xml, '//user_id'));
  SET p_tranId = LAST_INSERT_ID();
  UPDATE b_Account SET Balance = Balance + v_delta WHERE AccountId = v_accountId;
  UPDATE g_globalAccount SET Balance = Balance + v_delta WHERE AccountId = v_accountId AND OrgElementId = v_orgId;
END$$

-- Debits the from-account; credits the to-account too when it is in this same database.
CREATE OR REPLACE PROCEDURE pr_hd_fundTransferFrom(IN p_xml TEXT, OUT p_out_tranId INT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_toTranId INT;
  CALL pr_hd_fundTransferPost(p_xml, 'from', p_out_tranId);
  IF LOWER(ExtractValue(p_xml, '//from_ac_con_string_name')) = LOWER(ExtractValue(p_xml, '//to_ac_con_string_name')) THEN
    CALL pr_hd_fundTransferPost(p_xml, 'to', v_toTranId);
  END IF;
  SET error = '';
END$$

-- Credits the to-account in its own database.
CREATE OR REPLACE PROCEDURE pr_hd_fundTransferTo(IN p_xml TEXT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_tranId INT;
  CALL pr_hd_fundTransferPost(p_xml, 'to', v_tranId);
  SET error = '';
END$$

-- HO clearing: what HO owes the from-branch and is owed by the to-branch (postings on no customer account).
CREATE OR REPLACE PROCEDURE pr_hd_fundTransferHO(IN p_xml TEXT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_amount DECIMAL(18,2) DEFAULT ExtractValue(p_xml, '//amount');
  INSERT INTO b_Transaction (AccountId, OrgElementId, TransactionDate, ValueDate, Particulars, Debit, Credit, IsPassed, CreatedBy)
  VALUES (NULL, ExtractValue(p_xml, '//from_org_element_id'), NOW(), NOW(), 'Inter-branch transfer clearing', 0, v_amount, 1,
          ExtractValue(p_xml, '//user_id')),
         (NULL, ExtractValue(p_xml, '//to_org_element_id'), NOW(), NOW(), 'Inter-branch transfer clearing', v_amount, 0, 1,
          ExtractValue(p_xml, '//user_id'));
  SET error = '';
END$$

-- FDAccountOpening.GetList: the FD (or RD) schemes, or one scheme by id; no result set for an unknown item or id.
CREATE OR REPLACE PROCEDURE pr_D_getDepositSchemeDetails(IN p_Item VARCHAR(100), IN p_item_value VARCHAR(100), OUT error VARCHAR(500))
BEGIN
  DECLARE v_isFd TINYINT DEFAULT CASE p_Item WHEN 'DepositSchemeIdFD' THEN 1 WHEN 'DepositSchemeIdRD' THEN 0 END;
  SET error = '';
  IF v_isFd IS NOT NULL AND (COALESCE(p_item_value, '') = ''
      OR EXISTS(SELECT 1 FROM d_DepositScheme WHERE IsFD = v_isFd AND DepositSchemeId = p_item_value)) THEN
    SELECT DepositSchemeId, SchemeName, MinAmount, MaxAmount, MinPeriod, MaxPeriod, InterestRate FROM d_DepositScheme
    WHERE IsFD = v_isFd AND (COALESCE(p_item_value, '') = '' OR DepositSchemeId = p_item_value) ORDER BY DepositSchemeId;
  END IF;
END$$

-- Opens an FD (or, with an instalment frequency, an RD) paid from the client's transfer account; gives its number or why not.
-- It matures the period on, counted in the scheme's unit (days, months or years).
CREATE OR REPLACE PROCEDURE pr_d_OpenDepositAccount(IN p_isFd TINYINT, IN p_schemeid INT, IN p_clientid INT, IN p_depositperiod INT,
  IN p_trfaccountnumber VARCHAR(30), IN p_amount DECIMAL(18,2), IN p_Instfrequency INT, OUT p_out_accountnumber VARCHAR(100))
BEGIN
  DECLARE v_rate DECIMAL(7,4);
  DECLARE v_fits, v_unit TINYINT;
  DECLARE v_accountId, v_orgId, v_id INT;
  DECLARE v_balance DECIMAL(18,2);
  SELECT InterestRate, p_amount BETWEEN MinAmount AND MaxAmount AND p_depositperiod BETWEEN MinPeriod AND MaxPeriod, PeriodUnit
  INTO v_rate, v_fits, v_unit FROM d_DepositScheme WHERE DepositSchemeId = p_schemeid AND IsFD = p_isFd;
  SELECT g.AccountId, g.OrgElementId, a.Balance INTO v_accountId, v_orgId, v_balance
  FROM g_globalAccount g JOIN b_Account a ON a.AccountId = g.AccountId
  WHERE g.AccountNumberForDisplay = p_trfaccountnumber AND g.GlobalClientId = p_clientid;
  SET p_out_accountnumber = CASE WHEN v_rate IS NULL THEN 'Invalid deposit scheme'
    WHEN NOT EXISTS(SELECT 1 FROM g_GlobalClient WHERE ClientId = p_clientid) THEN 'Invalid client'
    WHEN NOT v_fits THEN 'Amount or period outside the scheme limits'
    WHEN v_accountId IS NULL THEN 'Transfer account does not belong to the client'
    WHEN v_balance < p_amount THEN 'Insufficient balance in transfer account' END;
  IF p_out_accountnumber IS NULL THEN
    INSERT INTO d_DepositAccount (DepositSchemeId, ClientId, Amount, InstallmentFrequency, Period, OpenDate, MaturityDate,
      InterestRate, TransferAccountNumber)
    VALUES (p_schemeid, p_clientid, p_amount, p_Instfrequency, p_depositperiod, NOW(), fn_AddPeriod(NOW(), p_depositperiod, v_unit),
      v_rate, p_trfaccountnumber);
    SET v_id = LAST_INSERT_ID();
    SET p_out_accountnumber = CONCAT(IF(p_isFd, 'FD', 'RD'), LPAD(v_id, 8, '0'));
    UPDATE d_DepositAccount SET AccountNumber = p_out_accountnumber WHERE AccountId = v_id;
    INSERT INTO b_Transaction (AccountId, OrgElementId, TransactionDate, ValueDate, Particulars, Debit, Credit, IsPassed, CreatedBy)
    VALUES (v_accountId, v_orgId, NOW(), NOW(), CONCAT('To ', p_out_accountnumber), p_amount, 0, 1, 1);
    UPDATE b_Account SET Balance = Balance - p_amount WHERE AccountId = v_accountId;
    UPDATE g_globalAccount SET Balance = Balance - p_amount WHERE AccountId = v_accountId AND OrgElementId = v_orgId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE Pr_d_SaveFDAccountCons(IN p_schemeid INT, IN p_clientid INT, IN p_depositperiod INT,
  IN p_trfaccountnumber VARCHAR(30), IN p_amount DECIMAL(18,2), OUT p_out_accountnumber VARCHAR(100), OUT error VARCHAR(500))
BEGIN
  CALL pr_d_OpenDepositAccount(1, p_schemeid, p_clientid, p_depositperiod, p_trfaccountnumber, p_amount, NULL, p_out_accountnumber);
  SET error = '';
END$$

-- The first instalment is debited.
CREATE OR REPLACE PROCEDURE Pr_d_SaveRDAccountCons(IN p_schemeid INT, IN p_clientid INT, IN p_depositperiod INT,
  IN p_trfaccountnumber VARCHAR(30), IN p_amount DECIMAL(18,2), IN p_Instfrequency INT, OUT p_out_accountnumber VARCHAR(100),
  OUT error VARCHAR(500))
BEGIN
  CALL pr_d_OpenDepositAccount(0, p_schemeid, p_clientid, p_depositperiod, p_trfaccountnumber, p_amount, p_Instfrequency,
    p_out_accountnumber);
  SET error = '';
END$$

CREATE OR REPLACE PROCEDURE pr_b_SaveLNAccRequest(IN p_existingCustomerFlag INT, IN p_customerId INT, IN p_loanType VARCHAR(50),
  IN p_customerName VARCHAR(200), IN p_customerDOB DATE, IN p_customerMobile VARCHAR(20), IN p_customerAddress VARCHAR(500),
  IN p_customerRelation VARCHAR(50), IN p_customerAccount VARCHAR(30), IN p_loanAmount DECIMAL(18,2), IN p_loanPeriod INT,
  IN p_periodFrequency INT, OUT error VARCHAR(500), OUT p_out_accountnumber VARCHAR(30))
BEGIN
  INSERT INTO b_LoanAccountRequest (ExistingCustomerFlag, CustomerId, LoanType, CustomerName, CustomerDOB, CustomerMobile,
    CustomerAddress, CustomerRelation, CustomerAccount, LoanAmount, LoanPeriod, PeriodFrequency, CreatedOn)
  VALUES (p_existingCustomerFlag, p_customerId, p_loanType, p_customerName, p_customerDOB, p_customerMobile, p_customerAddress,
    p_customerRelation, p_customerAccount, p_loanAmount, p_loanPeriod, p_periodFrequency, NOW());
  SET p_out_accountnumber = LAST_INSERT_ID();
  SET error = '';
END$$

CREATE OR REPLACE PROCEDURE pr_b_SaveDepAccRequest(IN p_accountType INT, IN p_customerName VARCHAR(200), IN p_customerDOB VARCHAR(50),
  IN p_customerMobile VARCHAR(20), IN p_customerEmail VARCHAR(200), IN p_customerAddress VARCHAR(500), IN p_customerAdhaar VARCHAR(20),
  IN p_customerPan VARCHAR(20), OUT p_out_accountnumber VARCHAR(30), OUT error VARCHAR(500))
BEGIN
  INSERT INTO b_DepositAccountRequest (AccountType, CustomerName, CustomerDOB, CustomerMobile, CustomerEmail, CustomerAddress,
    CustomerAdhaar, CustomerPan, CreatedOn)
  VALUES (p_accountType, p_customerName, p_customerDOB, p_customerMobile, p_customerEmail, p_customerAddress, p_customerAdhaar,
    p_customerPan, NOW());
  SET p_out_accountnumber = LAST_INSERT_ID();
  SET error = '';
END$$

DELIMITER ;

-- Deposit schemes that account opening offers (period in months).
INSERT IGNORE INTO d_DepositScheme (DepositSchemeId, schemeName, AccountTypeCode, IsFD, MinAmount, MaxAmount, MinPeriod, MaxPeriod, InterestRate)
VALUES (51, 'Fixed Deposit', 75, 1, 1000, 10000000, 6, 120, 7.2500), (52, 'Recurring Deposit', 78, 0, 100, 100000, 6, 120, 6.7500);
