-- Stand-in for the SQL Server objects of the customer requests of Request.svc (cheque book, stop payment, loan, statement, transfers, SWIFT, deposits).

CREATE TABLE IF NOT EXISTS hd_RequestChequeBookIssue (
  RequestChequeBookIssueId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  AccountId INT,
  NumberOfLeaves INT,
  QuantityPerBook INT NULL,
  NumberOfChequeBook INT NULL,
  CreatedBy INT,
  CreatedOn DATETIME
);

CREATE TABLE IF NOT EXISTS hd_RequestLoanApp (
  RequestLoanAppId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  LoanHeadId INT,
  LoanAmount DECIMAL(18,2),
  PeriodInMonths INT,
  ExpiryDate DATETIME
);

CREATE TABLE IF NOT EXISTS hd_RequestAccountStatement (
  RequestAccountStatementId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  FromDate DATETIME,
  ToDate DATETIME
);

CREATE TABLE IF NOT EXISTS hd_RequestStopPayment (
  RequestStopPaymentId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  AccountId INT,
  ChequeNumber INT,
  ChequeBookNumber INT,
  ChequeDate DATETIME,
  ChequeIssuedTo VARCHAR(200),
  ChequeAmount DECIMAL(18,2),
  ChequeBookChoice INT NULL,
  CreatedBy INT,
  CreatedOn DATETIME
);

CREATE TABLE IF NOT EXISTS hd_RequestStopPaymentRangeOfCheck (
  RangeOfCheckId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  ChequeBookDetailId BIGINT,
  ChequeNumberRange VARCHAR(500),
  FromRange VARCHAR(20),
  ToRange VARCHAR(20),
  Remark VARCHAR(500),
  ChequeNumbersInRange VARCHAR(1000)
);

CREATE TABLE IF NOT EXISTS b_ChequeBookDetail (
  ChequeBookDetailId BIGINT PRIMARY KEY,
  AccountId INT,
  ChequeBookNumber INT,
  FromChequeNo INT,
  ToChequeNo INT,
  NoOfLeaves INT,
  IssuedOn DATETIME
);

CREATE TABLE IF NOT EXISTS b_ChequeStopPayment (
  ChequeStopPaymentId INT AUTO_INCREMENT PRIMARY KEY,
  ChequeBookDetailId BIGINT,
  ChequeNo INT NULL,
  ChequeDate DATETIME,
  ChequeAmount DECIMAL(18,2),
  ChargeAmount DECIMAL(18,2),
  ServiceTaxAmount DECIMAL(18,2),
  Remarks VARCHAR(500),
  UserId INT,
  OrgElementId INT,
  TransactionNumber INT,
  IsExclusive TINYINT(1)
);

CREATE TABLE IF NOT EXISTS hd_RequestFundTransfer (
  RequestFundTransferId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  AccountId INT,
  TransferAccountId INT NULL,
  amount DECIMAL(18,2),
  PaymentOptionId INT NULL,
  FrequencyPeriod INT NULL,
  SchedulePaymentDays INT NULL,
  NoOfPayments INT NULL,
  startdate DATETIME NULL,
  FundTransferType INT,
  BeneficiaryAccountNumber VARCHAR(30),
  FromAccountId INT,
  FromAccountNumber VARCHAR(30),
  FromOrgElementId INT,
  ToOrgElementId INT NULL,
  BankId VARCHAR(20) NULL,
  BranchId VARCHAR(20) NULL,
  BankName VARCHAR(200) NULL,
  BranchName VARCHAR(200) NULL,
  CreatedBy INT,
  CreatedOn DATETIME
);

CREATE TABLE IF NOT EXISTS g_BankList (
  BankListId VARCHAR(20) PRIMARY KEY,
  BankName VARCHAR(200)
);

CREATE TABLE IF NOT EXISTS g_BankBranch (
  BranchId VARCHAR(20) PRIMARY KEY,
  BankListId VARCHAR(20),
  BranchName VARCHAR(200),
  IFSCCode VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS hd_RequestSwiftTransfer (
  RequestSwiftTransferId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  SwiftDate DATETIME,
  RemittersName VARCHAR(200),
  RemittersAddress VARCHAR(500),
  ContactName VARCHAR(200),
  PhoneNumber VARCHAR(30),
  Email VARCHAR(200),
  AmountOfTransfer DECIMAL(18,2),
  Fee DECIMAL(18,2) NULL,
  TransferAmount DECIMAL(18,2),
  CurrencyId INT,
  IntermediaryBank VARCHAR(200),
  SwiftBICCode VARCHAR(20),
  BeneficiaryBankAcNo VARCHAR(50),
  BeneficiaryName VARCHAR(200),
  BeneficiaryBank VARCHAR(200),
  BeneficiaryAcNo VARCHAR(50),
  Swift_Mandatory VARCHAR(200),
  BeneficiaryBankAdd VARCHAR(500),
  DestinationCountry VARCHAR(100),
  BankIdentifier VARCHAR(50),
  PaymentDetails VARCHAR(500),
  IsChargesBy TINYINT(1),
  CreatedBy INT,
  CreatedOn DATETIME
);

CREATE TABLE IF NOT EXISTS hd_RequestDepositApp (
  DepositApplicationId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  DepositTypeID INT,
  AccStatementFrequencyTypeID INT,
  CurrencyTypeID INT,
  IsChequeBookRequired SMALLINT NULL,
  Remarks VARCHAR(500),
  LinkedCheckingAccountID INT,
  Period INT,
  DepositAmount DECIMAL(18,2)
);

DELIMITER $$

-- SavingChequeRequest: a cheque-book request for an account given by its number.
CREATE OR REPLACE PROCEDURE pr_b_SaveChequeBookRequest(IN p_accountId VARCHAR(30), IN p_NoOfChequeBook INT, OUT error VARCHAR(500))
BEGIN
  DECLARE v_accountId INT;
  DECLARE v_org INT;
  DECLARE v_eligible TINYINT;
  SET error = '';
  SELECT AccountId, orgelementid, IsActive = 1 AND IsChequeBookFacility = 1 INTO v_accountId, v_org, v_eligible
    FROM b_Account WHERE AccountNumberForDisplay = p_accountId LIMIT 1;
  IF v_accountId IS NULL THEN
    SET error = 'Account not found.';
  ELSEIF NOT v_eligible THEN
    SET error = 'Cheque book facility is not available for this account.';
  ELSE
    INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestType, RequestDateTime)
      VALUES ((SELECT MIN(LoginId) FROM hd_LoginAccount WHERE AccountId = v_accountId AND OrgElementId = v_org),
              v_accountId, v_org, 201, 2, NOW());
    INSERT INTO hd_RequestChequeBookIssue (RequestId, AccountId, NumberOfChequeBook, CreatedOn)
      VALUES (LAST_INSERT_ID(), v_accountId, p_NoOfChequeBook, NOW());
  END IF;
END$$

-- CheckChequeBookExistorNot: a row when the account has the cheque-book facility or cheque books issued.
CREATE OR REPLACE PROCEDURE pr_hd_ChequefacilityExistorNot(IN P_AccountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.AccountId, a.IsChequeBookFacility, COUNT(cb.ChequeBookDetailId) AS ChequeBooksIssued
    FROM b_Account a LEFT JOIN b_ChequeBookDetail cb ON cb.AccountId = a.AccountId
    WHERE a.AccountId = P_AccountId
    GROUP BY a.AccountId, a.IsChequeBookFacility
    HAVING a.IsChequeBookFacility = 1 OR COUNT(cb.ChequeBookDetailId) > 0;
END$$

-- SaveStopPaymentRequest(_IBL): the pending stop-payment request that the new one repeats.
CREATE OR REPLACE PROCEDURE Pr_c_CheckStopPaymentRequest(IN p_loginId INT, IN p_AccountId INT, IN p_chequeNo INT,
  IN p_ChequeBookNumber INT, IN p_chqueDate DATETIME, IN p_amount DECIMAL(18,2), IN P_ChooseOption INT,
  IN P_ChequeBookDetailId VARCHAR(20), IN P_ChequeNumber VARCHAR(1000), OUT error VARCHAR(500))
BEGIN
  DECLARE v_list VARCHAR(1000) DEFAULT REPLACE(IFNULL(P_ChequeNumber, ''), ' ', '');
  DECLARE v_no VARCHAR(20);
  DECLARE v_found INT DEFAULT NULL;
  SET error = '';
  IF v_list = '' THEN
    SELECT r.RequestId FROM hd_Request r INNER JOIN hd_RequestStopPayment s ON s.RequestId = r.RequestId
      WHERE r.LoginId = p_loginId AND r.AccountId = p_AccountId AND r.RequestStatusId = 301
        AND s.ChequeNumber = p_chequeNo AND s.ChequeBookNumber = p_ChequeBookNumber;
  ELSE
    WHILE v_list <> '' AND v_found IS NULL DO
      SET v_no = SUBSTRING_INDEX(v_list, ',', 1);
      SET v_list = IF(LOCATE(',', v_list) > 0, SUBSTRING(v_list, LOCATE(',', v_list) + 1), '');
      SELECT MIN(r.RequestId) INTO v_found FROM hd_Request r
        INNER JOIN hd_RequestStopPaymentRangeOfCheck rc ON rc.RequestId = r.RequestId
        WHERE r.RequestStatusId = 301 AND rc.ChequeBookDetailId = P_ChequeBookDetailId
          AND FIND_IN_SET(v_no, REPLACE(rc.ChequeNumbersInRange, ' ', '')) > 0;
    END WHILE;
    SELECT RequestId FROM hd_Request WHERE RequestId = v_found;
  END IF;
END$$

-- SaveStopPaymentRequest(_IBL): the request, its cheque and, when given, its range of cheques.
CREATE OR REPLACE PROCEDURE pr_hd_SaveStopPaymentRequest(IN p_AccountId INT, IN p_LoginId INT, IN p_OrgElementId INT,
  IN p_RequestStatusId INT, IN p_RequestDateTime DATETIME, IN p_RequestDetails VARCHAR(1000), IN p_RequestType INT,
  IN p_ChequeNumber INT, IN p_ChequeBookNumber INT, IN p_ChequeDate DATETIME, IN p_ChequeIssuedTo VARCHAR(200),
  IN p_ChequeAmount DECIMAL(18,2), IN p_CreatedBy INT, IN p_CreatedOn DATETIME, IN p_CheckBookChoice INT,
  IN P_ChecknumberRange VARCHAR(500), IN P_FromRange VARCHAR(20), IN P_ToRange VARCHAR(20), IN P_Remark VARCHAR(500),
  IN p_ChecknumbeInRange VARCHAR(1000), IN P_ChequeBookDetailId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  DECLARE v_id INT;
  SET error = '';
  INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestType, RequestDateTime, RequestDetails)
    VALUES (p_LoginId, p_AccountId, p_OrgElementId, p_RequestStatusId, p_RequestType, p_RequestDateTime, p_RequestDetails);
  SET v_id = LAST_INSERT_ID();
  INSERT INTO hd_RequestStopPayment (RequestId, AccountId, ChequeNumber, ChequeBookNumber, ChequeDate, ChequeIssuedTo,
      ChequeAmount, ChequeBookChoice, CreatedBy, CreatedOn)
    VALUES (v_id, p_AccountId, p_ChequeNumber, p_ChequeBookNumber, p_ChequeDate, p_ChequeIssuedTo,
      p_ChequeAmount, p_CheckBookChoice, p_CreatedBy, p_CreatedOn);
  IF IFNULL(P_ChequeBookDetailId, '') <> '' THEN
    INSERT INTO hd_RequestStopPaymentRangeOfCheck (RequestId, ChequeBookDetailId, ChequeNumberRange, FromRange, ToRange,
        Remark, ChequeNumbersInRange)
      VALUES (v_id, P_ChequeBookDetailId, P_ChecknumberRange, P_FromRange, P_ToRange, P_Remark, p_ChecknumbeInRange);
  END IF;
  SELECT v_id AS RequestId;
END$$

-- SubmitStopPaymentDetails: the stop recorded at the branch against the cheque book.
CREATE OR REPLACE PROCEDURE hd_SaveChequeStopPaymentDetails(IN p_ChequeStopPaymentId INT, IN p_ChequeBookDetailId BIGINT,
  IN p_ChequeDate DATETIME, IN p_ChequeAmount DECIMAL(18,2), IN p_ChargeAmount DECIMAL(18,2),
  IN p_ServiceTaxAmount DECIMAL(18,2), IN p_Remarks VARCHAR(500), IN p_UserId INT, IN p_OrgElementId INT,
  OUT p_Out_TransactionNumber INT, IN p_isExclusive TINYINT(1), OUT error VARCHAR(500))
BEGIN
  DECLARE v_account INT;
  DECLARE v_from INT;
  DECLARE v_to INT;
  SET error = '';
  SELECT AccountId, FromChequeNo, ToChequeNo INTO v_account, v_from, v_to
    FROM b_ChequeBookDetail WHERE ChequeBookDetailId = p_ChequeBookDetailId;
  IF v_account IS NULL THEN
    SET error = 'Cheque book not found.';
  ELSEIF EXISTS (SELECT 1 FROM b_ChequeStopPayment WHERE ChequeBookDetailId = p_ChequeBookDetailId
      AND ChequeDate = p_ChequeDate AND ChequeAmount = p_ChequeAmount) THEN
    SET error = 'Payment of this cheque is already stopped.';
  ELSEIF EXISTS (SELECT 1 FROM b_Transaction WHERE AccountId = v_account AND Debit = p_ChequeAmount
      AND DATE(TransactionDate) >= DATE(p_ChequeDate) AND CAST(ChequeNo AS SIGNED) BETWEEN v_from AND v_to) THEN
    SET error = 'This cheque is already paid.';
  ELSE
    SELECT IFNULL(MAX(TransactionNumber), 0) + 1 INTO p_Out_TransactionNumber FROM b_ChequeStopPayment;
    INSERT INTO b_ChequeStopPayment (ChequeBookDetailId, ChequeDate, ChequeAmount, ChargeAmount, ServiceTaxAmount,
        Remarks, UserId, OrgElementId, TransactionNumber, IsExclusive)
      VALUES (p_ChequeBookDetailId, p_ChequeDate, p_ChequeAmount, p_ChargeAmount, p_ServiceTaxAmount,
        p_Remarks, p_UserId, p_OrgElementId, p_Out_TransactionNumber, p_isExclusive);
  END IF;
END$$

-- GetRangeCheckbook_IBL: the account's cheque books with the leaves neither stopped nor paid.
CREATE OR REPLACE PROCEDURE pr_hd_GetRangeofChequeDetails(IN P_AccountID INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT cb.ChequeBookDetailId, cb.ChequeBookNumber, cb.FromChequeNo, cb.ToChequeNo,
      cb.NoOfLeaves - (SELECT COUNT(*) FROM b_ChequeStopPayment sp WHERE sp.ChequeBookDetailId = cb.ChequeBookDetailId)
        - (SELECT COUNT(*) FROM b_Transaction t WHERE t.AccountId = cb.AccountId
             AND CAST(t.ChequeNo AS SIGNED) BETWEEN cb.FromChequeNo AND cb.ToChequeNo) AS UnusedLeaves
    FROM b_ChequeBookDetail cb WHERE cb.AccountId = P_AccountID ORDER BY cb.ChequeBookNumber;
END$$

-- GetStopPaymentDetails_RangeOfCheck
CREATE OR REPLACE PROCEDURE pr_hd_StopPaymentRangeOfCheck(IN RequestId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT rc.* FROM hd_RequestStopPaymentRangeOfCheck rc WHERE rc.RequestId = RequestId;
END$$

-- GetLoanAppDetails: the login's loan application request.
CREATE OR REPLACE PROCEDURE pr_hd_RequestLoanApp(IN p_RequestId INT, IN p_LoginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT r.RequestId, rl.RequestLoanAppId, rl.LoanHeadId, gh.HeadName, rl.LoanAmount, rl.PeriodInMonths, rl.ExpiryDate,
      rs.StatusText, r.RemarkByBankOfficer
    FROM hd_Request r INNER JOIN hd_RequestLoanApp rl ON rl.RequestId = r.RequestId
    LEFT JOIN g_AccountHead gh ON gh.AccountHeadId = rl.LoanHeadId
    LEFT JOIN hd_RequestStatus rs ON rs.RequestStatusId = r.RequestStatusId
    WHERE r.RequestId = p_RequestId AND r.LoginId = p_LoginId;
END$$

-- GetRequestDetailsByRequestId
CREATE OR REPLACE PROCEDURE pr_hd_GetRequestDetailsById(IN p_requestId INT, OUT error VARCHAR(500))
BEGIN
  SET error = IF(EXISTS (SELECT 1 FROM hd_Request WHERE RequestId = p_requestId), '', 'Request not found.');
  SELECT r.RequestId, r.RequestType, t.RequestType AS RequestTypeText, r.RequestDateTime, r.RequestDetails, r.AccountId,
      rs.StatusText, r.RemarkByBankOfficer
    FROM hd_Request r LEFT JOIN hd_RequestType t ON t.RequestTypeId = r.RequestType
    LEFT JOIN hd_RequestStatus rs ON rs.RequestStatusId = r.RequestStatusId
    WHERE r.RequestId = p_requestId;
END$$

-- SaveAccountSatementRequest: the pending statement request for the same account and period.
CREATE OR REPLACE PROCEDURE Pr_c_chkAccountReq(IN p_loginId INT, IN p_AccountId INT, IN p_FromDate DATETIME,
  IN p_ToDate DATETIME, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT r.RequestId FROM hd_Request r INNER JOIN hd_RequestAccountStatement s ON s.RequestId = r.RequestId
    WHERE r.LoginId = p_loginId AND r.AccountId = p_AccountId AND r.RequestStatusId = 601
      AND s.FromDate = p_FromDate AND s.ToDate = p_ToDate;
END$$

-- BindBank_FT
CREATE OR REPLACE PROCEDURE pr_hd_BindBank_FT(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BankListId, BankName FROM g_BankList ORDER BY BankName;
END$$

-- BindBranches_FT
CREATE OR REPLACE PROCEDURE pr_hd_BindBranches_FT(IN p_BankListId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BranchId, BranchName, IFSCCode FROM g_BankBranch WHERE BankListId = p_BankListId ORDER BY BranchName;
END$$

-- SaveIntraBankFundTransfer / SaveInterBankFundTransfer: the transfer request.
CREATE OR REPLACE PROCEDURE pr_hd_RequestFundTransfer(IN p_AccountId INT, IN p_LoginId INT, IN p_OrgElementId INT,
  IN p_RequestStatusId INT, IN p_RequestDateTime DATETIME, IN p_RequestDetails VARCHAR(1000), IN p_RequestType INT,
  IN p_FundTransferType INT, IN p_BeneficiaryAccountNumber VARCHAR(30), IN p_FromAccountId INT, IN p_Amount DECIMAL(18,2),
  IN p_CreatedBy INT, IN p_CreatedOn DATETIME, IN p_FromAccountNumber VARCHAR(30), IN p_FromOrgElementId INT,
  IN p_ToOrgElementId INT, IN p_BranchId VARCHAR(20), IN p_BankId VARCHAR(20), IN p_BankName VARCHAR(200),
  IN p_BranchName VARCHAR(200), OUT error VARCHAR(500))
BEGIN
  DECLARE v_id INT;
  SET error = '';
  INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestType, RequestDateTime, RequestDetails)
    VALUES (p_LoginId, p_AccountId, p_OrgElementId, p_RequestStatusId, p_RequestType, p_RequestDateTime, p_RequestDetails);
  SET v_id = LAST_INSERT_ID();
  INSERT INTO hd_RequestFundTransfer (RequestId, AccountId, TransferAccountId, amount, FundTransferType,
      BeneficiaryAccountNumber, FromAccountId, FromAccountNumber, FromOrgElementId, ToOrgElementId, BankId, BranchId,
      BankName, BranchName, CreatedBy, CreatedOn)
    VALUES (v_id, p_AccountId,
      IF(p_BankId IS NULL, (SELECT MIN(AccountId) FROM b_Account WHERE AccountNumberForDisplay = p_BeneficiaryAccountNumber), NULL),
      p_Amount, p_FundTransferType, p_BeneficiaryAccountNumber, p_FromAccountId, p_FromAccountNumber, p_FromOrgElementId,
      p_ToOrgElementId, p_BankId, p_BranchId, p_BankName, p_BranchName, p_CreatedBy, p_CreatedOn);
  SELECT v_id AS RequestId;
END$$

-- getfundtransfer_IBL
CREATE OR REPLACE PROCEDURE pr_hd_GetFundTransferRequest(IN p_requestid INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT rf.RequestId, rf.FromAccountNumber, rf.BeneficiaryAccountNumber, rf.amount AS Amount, rf.BankName, rf.BranchName,
      rf.FundTransferType, r.RequestDetails, rs.StatusText, r.RemarkByBankOfficer
    FROM hd_RequestFundTransfer rf INNER JOIN hd_Request r ON r.RequestId = rf.RequestId
    LEFT JOIN hd_RequestStatus rs ON rs.RequestStatusId = r.RequestStatusId
    WHERE rf.RequestId = p_requestid;
END$$

-- BindCurrency
CREATE OR REPLACE PROCEDURE pr_hd_BindCurrency(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT CurrencyID, CurrencyCode, CurrencyDescription FROM g_Currency ORDER BY CurrencyID;
END$$

-- SaveSwiftRequest: the pending SWIFT request with the same date, remitter, e-mail and amount.
CREATE OR REPLACE PROCEDURE pr_c_checkRequestSwiftTransfer(IN p_SwiftDate DATETIME, IN p_RemittersName VARCHAR(200),
  IN p_Email VARCHAR(200), IN p_AmountOfTransfer DECIMAL(18,2), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT r.RequestId FROM hd_Request r INNER JOIN hd_RequestSwiftTransfer s ON s.RequestId = r.RequestId
    WHERE r.RequestStatusId = 901 AND s.SwiftDate = p_SwiftDate AND s.RemittersName = p_RemittersName
      AND s.Email = p_Email AND s.AmountOfTransfer = p_AmountOfTransfer;
END$$

-- SaveSwiftRequest: the request and its SWIFT transfer.
CREATE OR REPLACE PROCEDURE pr_hd_RequestSwiftTransfer(IN p_LoginId INT, IN p_AccountId INT, IN p_OrgElementId INT,
  IN p_RequestStatusId INT, IN p_RequestDateTime DATETIME, IN p_RequestDetails VARCHAR(1000), IN p_RequestType INT,
  IN p_SwiftDate DATETIME, IN p_RemittersName VARCHAR(200), IN p_RemittersAddress VARCHAR(500),
  IN p_ContactName VARCHAR(200), IN p_PhoneNumber VARCHAR(30), IN p_Email VARCHAR(200),
  IN p_AmountOfTransfer DECIMAL(18,2), IN p_Fee DECIMAL(18,2), IN p_TransferAmount DECIMAL(18,2), IN p_CurrencyId INT,
  IN p_IntermediaryBank VARCHAR(200), IN p_SwiftBICCode VARCHAR(20), IN p_BeneficiaryBankAcNo VARCHAR(50),
  IN p_BeneficiaryName VARCHAR(200), IN p_BeneficiaryBank VARCHAR(200), IN p_BeneficiaryAcNo VARCHAR(50),
  IN p_Swift_Mandatory VARCHAR(200), IN p_BeneficiaryBankAdd VARCHAR(500), IN p_DestinationCountry VARCHAR(100),
  IN p_BankIdentifier VARCHAR(50), IN p_PaymentDetails VARCHAR(500), IN p_IsChargesBy TINYINT(1), IN p_CreatedBy INT,
  IN p_CreatedOn DATETIME, OUT error VARCHAR(500))
BEGIN
  DECLARE v_id INT;
  SET error = '';
  INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestType, RequestDateTime, RequestDetails)
    VALUES (p_LoginId, p_AccountId, p_OrgElementId, p_RequestStatusId, p_RequestType, p_RequestDateTime, p_RequestDetails);
  SET v_id = LAST_INSERT_ID();
  INSERT INTO hd_RequestSwiftTransfer (RequestId, SwiftDate, RemittersName, RemittersAddress, ContactName, PhoneNumber,
      Email, AmountOfTransfer, Fee, TransferAmount, CurrencyId, IntermediaryBank, SwiftBICCode, BeneficiaryBankAcNo,
      BeneficiaryName, BeneficiaryBank, BeneficiaryAcNo, Swift_Mandatory, BeneficiaryBankAdd, DestinationCountry,
      BankIdentifier, PaymentDetails, IsChargesBy, CreatedBy, CreatedOn)
    VALUES (v_id, p_SwiftDate, p_RemittersName, p_RemittersAddress, p_ContactName, p_PhoneNumber,
      p_Email, p_AmountOfTransfer, p_Fee, p_TransferAmount, p_CurrencyId, p_IntermediaryBank, p_SwiftBICCode,
      p_BeneficiaryBankAcNo, p_BeneficiaryName, p_BeneficiaryBank, p_BeneficiaryAcNo, p_Swift_Mandatory,
      p_BeneficiaryBankAdd, p_DestinationCountry, p_BankIdentifier, p_PaymentDetails, p_IsChargesBy, p_CreatedBy, p_CreatedOn);
  SELECT v_id AS RequestId;
END$$

-- Get_WireTransferDetails
CREATE OR REPLACE PROCEDURE pr_hd_GetWireTransferRequest(IN p_Requestid INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT s.RequestId, s.SwiftDate, s.RemittersName, s.RemittersAddress, s.ContactName, s.PhoneNumber, s.Email,
      s.AmountOfTransfer, s.Fee, s.TransferAmount, s.CurrencyId, c.CurrencyDescription, s.IntermediaryBank, s.SwiftBICCode,
      s.BeneficiaryBankAcNo, s.BeneficiaryName, s.BeneficiaryBank, s.BeneficiaryAcNo, s.Swift_Mandatory,
      s.BeneficiaryBankAdd, s.DestinationCountry, s.BankIdentifier, s.PaymentDetails, s.IsChargesBy, rs.StatusText,
      r.RemarkByBankOfficer
    FROM hd_RequestSwiftTransfer s INNER JOIN hd_Request r ON r.RequestId = s.RequestId
    LEFT JOIN g_Currency c ON c.CurrencyID = s.CurrencyId
    LEFT JOIN hd_RequestStatus rs ON rs.RequestStatusId = r.RequestStatusId
    WHERE s.RequestId = p_Requestid;
END$$

-- SaveDepositeRequest: the request and its deposit application; the new ids go back in p_RequestId and DepositApplicationId.
CREATE OR REPLACE PROCEDURE pr_hdCRUDDepositeAccRequest(IN p_LoginId INT, IN p_AccountId INT, IN p_OrgElementId INT,
  IN p_RequestStatusId INT, IN p_RequestType INT, IN p_DepositTypeID INT, IN p_CurrencyTypeID INT,
  IN p_AccStatementFrequencyTypeID INT, IN p_IsChequeBookRequired SMALLINT, IN p_Remarks VARCHAR(500),
  IN p_LinkedCheckingAccountID INT, IN p_Period INT, IN p_DepositAmount DECIMAL(18,2), INOUT p_RequestId INT,
  INOUT DepositApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestType, RequestDateTime, RequestDetails)
    VALUES (p_LoginId, p_AccountId, p_OrgElementId, p_RequestStatusId, p_RequestType, NOW(), p_Remarks);
  SET p_RequestId = LAST_INSERT_ID();
  INSERT INTO hd_RequestDepositApp (RequestId, DepositTypeID, AccStatementFrequencyTypeID, CurrencyTypeID,
      IsChequeBookRequired, Remarks, LinkedCheckingAccountID, Period, DepositAmount)
    VALUES (p_RequestId, p_DepositTypeID, p_AccStatementFrequencyTypeID, p_CurrencyTypeID,
      p_IsChequeBookRequired, p_Remarks, p_LinkedCheckingAccountID, p_Period, p_DepositAmount);
  SET DepositApplicationId = LAST_INSERT_ID();
END$$

-- GetCheckingAccounts: the login's active savings (78) and current (79) accounts, of one currency when p_CurrencyID <> 0.
CREATE OR REPLACE PROCEDURE pr_hd_getCheckingAccountsToLink(IN p_LoginId VARCHAR(20), IN p_IsSingleDB INT,
  IN p_CurrencyID INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.AccountId, a.AccountNumberForDisplay, h.HeadName, a.orgelementid AS OrgElementId,
      IFNULL(h.currencyid, (SELECT CurrencyID FROM g_Currency WHERE isdomestic = 1)) AS CurrencyId
    FROM hd_LoginAccount la
    INNER JOIN b_Account a ON a.AccountId = la.AccountId AND a.orgelementid = la.OrgElementId
    INNER JOIN g_AccountHead h ON h.AccountHeadId = a.AccountHeadId
    WHERE la.LoginId = p_LoginId AND a.IsActive = 1 AND h.AccountTypeCode IN (78, 79)
      AND (IFNULL(p_CurrencyID, 0) = 0
           OR IFNULL(h.currencyid, (SELECT CurrencyID FROM g_Currency WHERE isdomestic = 1)) = p_CurrencyID)
    ORDER BY a.AccountNumberForDisplay;
END$$

DELIMITER ;

INSERT IGNORE INTO b_Code (CodeId, Description, Maincode) VALUES
  (75, 'Fixed Deposit', 'AT'), (78, 'Savings Account', 'AT'), (79, 'Current Account', 'AT'),
  (236, 'Monthly', 'PF'), (237, 'Quarterly', 'PF'), (238, 'Half Yearly', 'PF'), (239, 'Yearly', 'PF'),
  (240, 'On Maturity', 'PF'), (241, 'None', 'PF');
INSERT IGNORE INTO g_AccountHead (AccountHeadId, HeadName, AccountTypeCode, currencyid) VALUES
  (811, 'Personal Loan', 81, NULL), (812, 'Education Loan', 81, NULL),
  (961, 'Home Loan', 1354, NULL), (962, 'Loan against Deposit', 1354, NULL);
INSERT IGNORE INTO g_BankList (BankListId, BankName) VALUES ('STB', 'State Bank'), ('HDB', 'Harbour Bank'), ('CNB', 'Canal Bank');
INSERT IGNORE INTO g_BankBranch (BranchId, BankListId, BranchName, IFSCCode) VALUES
  ('STB001', 'STB', 'Main Street', 'STBK0000001'), ('STB002', 'STB', 'Market Road', 'STBK0000002'),
  ('HDB001', 'HDB', 'Harbour Front', 'HDBK0000001'), ('CNB001', 'CNB', 'Canal Side', 'CNBK0000001');
