-- Stand-in for the SQL Server objects of trade finance: BG, SG and LC applications, amendments, history, inquiry.
-- Status of an application: 'Saved' -> 'Submitted' (awaits the bank) -> 'Accepted' or 'Rejected'.

CREATE TABLE IF NOT EXISTS BGType (
  BGTypeId INT PRIMARY KEY,
  BGTypeName VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS BGApplication (
  BGApplicationId INT AUTO_INCREMENT PRIMARY KEY,
  AccountId INT,
  ApplicantName VARCHAR(200),
  ApplicantAddress VARCHAR(500),
  BGNo VARCHAR(50),
  Purpose VARCHAR(500),
  Beneficiary VARCHAR(200),
  Currency VARCHAR(20),
  LimitSanctioned DECIMAL(18,2),
  GuranteeAmount DECIMAL(18,2),
  SanctionDate DATETIME,
  ExpiryDate DATETIME,
  GuaranteeFromDate DATETIME,
  GuaranteeToDate DATETIME,
  ClaimFromDate DATETIME,
  ClaimToDate DATETIME,
  BGType INT NULL,
  AuthorizedBy INT,
  EnteredBy INT,
  Status VARCHAR(20) DEFAULT 'Saved',
  SubmittedOn DATETIME NULL
);

CREATE TABLE IF NOT EXISTS SGApplication (
  SGApplicationId INT AUTO_INCREMENT PRIMARY KEY,
  AccountId INT,
  SGStatus VARCHAR(5),
  ApplicantName VARCHAR(200),
  ApplicantAddress VARCHAR(500),
  ApplicantAccountNo VARCHAR(50),
  CustomerRefNo VARCHAR(50),
  ApplicantContactNo VARCHAR(50),
  ShipperName VARCHAR(200),
  ConsigneeName VARCHAR(200),
  ConsigneeAddress VARCHAR(500),
  BillOfLadingNo VARCHAR(50),
  VesselName VARCHAR(100),
  VoyageFlightNo VARCHAR(50),
  ShippingCompanyName VARCHAR(200),
  GoodsDescription VARCHAR(500),
  GoodsCurrency VARCHAR(20),
  PlaceOfLoading VARCHAR(100),
  PlaceOfDischarge VARCHAR(100),
  ShippingDocumentNo VARCHAR(50),
  ShipmentDate DATETIME,
  GoodsQty INT,
  GoodsAmount DECIMAL(18,2),
  IsCollectionBillNo TINYINT(1) DEFAULT 0,
  IsLetterOfCredit TINYINT(1) DEFAULT 0,
  IsOtherRefNo TINYINT(1) DEFAULT 0,
  AuthorizedBy INT,
  EnteredBy INT,
  Status VARCHAR(20) DEFAULT 'Saved',
  SubmittedOn DATETIME NULL
);

ALTER TABLE LCApplication
  ADD COLUMN IF NOT EXISTS IsImport TINYINT(1) DEFAULT 1,
  ADD COLUMN IF NOT EXISTS ReferenceNo VARCHAR(50),
  ADD COLUMN IF NOT EXISTS BeneficiaryName VARCHAR(200),
  ADD COLUMN IF NOT EXISTS CurrencyCode VARCHAR(3),
  ADD COLUMN IF NOT EXISTS LastShipmentDate DATETIME,
  ADD COLUMN IF NOT EXISTS ShipmentFrom VARCHAR(100),
  ADD COLUMN IF NOT EXISTS ShipmentTo VARCHAR(100),
  ADD COLUMN IF NOT EXISTS PlaceOfLoading VARCHAR(100),
  ADD COLUMN IF NOT EXISTS PlaceOfDischarge VARCHAR(100),
  ADD COLUMN IF NOT EXISTS GoodsDescription VARCHAR(500),
  ADD COLUMN IF NOT EXISTS IsPartShipments TINYINT(1) DEFAULT 0,
  ADD COLUMN IF NOT EXISTS IsTransshipment TINYINT(1) DEFAULT 0,
  ADD COLUMN IF NOT EXISTS Status VARCHAR(20) DEFAULT 'Saved',
  ADD COLUMN IF NOT EXISTS SubmittedOn DATETIME NULL;

CREATE TABLE IF NOT EXISTS LCHistory (
  LCHistoryId INT AUTO_INCREMENT PRIMARY KEY,
  ProductCode CHAR(2),
  ApplicationId INT,
  HistoryDate DATETIME,
  UserId INT,
  Action VARCHAR(30),
  IsAccepted TINYINT(1) NULL,
  Remarks VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS LCAmendment (
  LCAmendmentId INT AUTO_INCREMENT PRIMARY KEY,
  LCApplicationId INT,
  NewLCExpiryDate DATETIME,
  LCAmendmentDate DATETIME,
  LastShipmentDate DATETIME,
  OriginalLCAmount DECIMAL(18,2),
  IncreaseLCAmount DECIMAL(18,2),
  DecreaseLCAmount DECIMAL(18,2),
  NewLCAmount DECIMAL(18,2),
  NewAdditionalAmount DECIMAL(18,2),
  ShipmentFrom VARCHAR(100),
  ShipmentTo VARCHAR(100),
  NewShipmentPeriod VARCHAR(100),
  NewPlaceOfLoading VARCHAR(100),
  NewPlaceOfDischarge VARCHAR(100),
  Description VARCHAR(500),
  PrincipleAccountNo VARCHAR(50),
  FeeAccountNo VARCHAR(50),
  GoodsDescription VARCHAR(500),
  IsPartShipments TINYINT(1),
  IsTransshipment TINYINT(1),
  AuthorizedBy INT,
  EnteredBy INT,
  IsPassed TINYINT(1) DEFAULT 0
);

CREATE TABLE IF NOT EXISTS SGAmendment (
  SGAmendmentId INT AUTO_INCREMENT PRIMARY KEY,
  SGApplicationId INT,
  OriginalSGAmount DECIMAL(18,2),
  NewSGQty INT,
  NewSGAmount DECIMAL(18,2),
  NewGoodsDescription VARCHAR(500),
  AuthorizedBy INT,
  EnteredBy INT,
  CreatedBy INT
);

CREATE TABLE IF NOT EXISTS BGAmendment (
  BGAmendmentId INT AUTO_INCREMENT PRIMARY KEY,
  BGApplicationId INT,
  NewApplicantName VARCHAR(200),
  NewApplicantAddress VARCHAR(500),
  NewBeneficiary VARCHAR(200),
  OriginalBGAmount DECIMAL(18,2),
  IncreaseBGAmount DECIMAL(18,2),
  DecreaseBGAmount DECIMAL(18,2),
  NewBGAmount DECIMAL(18,2),
  AmendmentCharges DOUBLE,
  NewBGExpiryDate DATETIME,
  AuthorizedBy INT,
  EnteredBy INT,
  IsPassed TINYINT(1) DEFAULT 0
);

CREATE TABLE IF NOT EXISTS hd_RequestLCAmendment (
  RequestLCAmendmentId INT AUTO_INCREMENT PRIMARY KEY,
  RequestId INT,
  LCApplicationID INT,
  lcapplicationno VARCHAR(50),
  Amendmentdate DATETIME,
  CreatedBy INT,
  CreatedOn DATETIME
);

-- The LC, SG and BG applications side by side (an LC's account comes from LCAccountInfo).
CREATE OR REPLACE VIEW TFApplication AS
  SELECT 'LC' AS ProductCode, l.LCApplicationId AS ApplicationId, l.LCApplicationNo AS ApplicationNo, i.accountid AS AccountId,
    l.amount AS Amount, l.CurrencyCode, l.lcexpirydate AS ExpiryDate, l.Status, l.SubmittedOn
  FROM LCApplication l LEFT JOIN LCAccountInfo i ON i.LCApplicationId = l.LCApplicationId
  UNION ALL
  SELECT 'SG', SGApplicationId, BillOfLadingNo, AccountId, GoodsAmount, GoodsCurrency, NULL, Status, SubmittedOn FROM SGApplication
  UNION ALL
  SELECT 'BG', BGApplicationId, BGNo, AccountId, GuranteeAmount, Currency, ExpiryDate, Status, SubmittedOn FROM BGApplication;

DELIMITER $$

-- bank guarantee ---------------------------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE pr_hd_BGType(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BGTypeId, BGTypeName FROM BGType ORDER BY BGTypeId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_saveBGApplication(
  IN BGApplicationId INT, IN AccountId INT, IN ApplicantName VARCHAR(200), IN ApplicantAddress VARCHAR(500),
  IN LimitSanctioned DECIMAL(18,2), IN SanctionDate DATETIME, IN ExpiryDate DATETIME, IN BGNo VARCHAR(50),
  IN BGType INT, IN GuranteeAmount DECIMAL(18,2), IN Purpose VARCHAR(500), IN Beneficiary VARCHAR(200),
  IN Currency VARCHAR(20), IN GuaranteeFromDate DATETIME, IN GuaranteeToDate DATETIME, IN ClaimFromDate DATETIME,
  IN ClaimToDate DATETIME, IN AuthorizedBy INT, IN EnteredBy INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF BGApplicationId IS NULL THEN
    INSERT INTO BGApplication (AccountId, ApplicantName, ApplicantAddress, LimitSanctioned, SanctionDate, ExpiryDate,
      BGNo, BGType, GuranteeAmount, Purpose, Beneficiary, Currency, GuaranteeFromDate, GuaranteeToDate, ClaimFromDate,
      ClaimToDate, AuthorizedBy, EnteredBy, Status)
    VALUES (AccountId, ApplicantName, ApplicantAddress, LimitSanctioned, SanctionDate, ExpiryDate, BGNo, BGType,
      GuranteeAmount, Purpose, Beneficiary, Currency, GuaranteeFromDate, GuaranteeToDate, ClaimFromDate, ClaimToDate,
      AuthorizedBy, EnteredBy, 'Saved');
  ELSE
    UPDATE BGApplication b SET b.AccountId = AccountId, b.ApplicantName = ApplicantName,
      b.ApplicantAddress = ApplicantAddress, b.LimitSanctioned = LimitSanctioned, b.SanctionDate = SanctionDate,
      b.ExpiryDate = ExpiryDate, b.BGNo = BGNo, b.BGType = BGType, b.GuranteeAmount = GuranteeAmount,
      b.Purpose = Purpose, b.Beneficiary = Beneficiary, b.Currency = Currency, b.GuaranteeFromDate = GuaranteeFromDate,
      b.GuaranteeToDate = GuaranteeToDate, b.ClaimFromDate = ClaimFromDate, b.ClaimToDate = ClaimToDate,
      b.AuthorizedBy = AuthorizedBy, b.EnteredBy = EnteredBy
    WHERE b.BGApplicationId = BGApplicationId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE Pr_SB_HD_GetBGApplication(IN p_AccountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BGApplicationId, BGNo, ApplicantName, Beneficiary, GuranteeAmount, Currency, SanctionDate, ExpiryDate, Status
  FROM BGApplication WHERE AccountId = p_AccountId ORDER BY BGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_GetBgApplicationByID(IN p_BGApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM BGApplication WHERE BGApplicationId = p_BGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_BGApplication_Delete(IN p_BGApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  DELETE FROM BGApplication WHERE BGApplicationId = p_BGApplicationId AND Status = 'Saved';
  IF ROW_COUNT() = 0 THEN SET error = 'Only a saved, unsubmitted application can be deleted'; END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_Load_BGDetails(IN BGId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM BGApplication WHERE BGApplicationId = BGId;
END$$

-- Submission and the bank's answer, for LC, SG and BG alike (productCode).
CREATE OR REPLACE PROCEDURE pr_hd_saveLCSubmission(IN LCApplicationId VARCHAR(20), IN LCHistoryDate DATETIME,
  IN productCode VARCHAR(2), IN UserId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF NOT EXISTS (SELECT 1 FROM TFApplication t WHERE t.ProductCode = productCode AND t.ApplicationId = LCApplicationId) THEN
    SET error = 'No such application';
  ELSE
    IF productCode = 'LC' THEN
      UPDATE LCApplication l SET l.Status = 'Submitted', l.SubmittedOn = LCHistoryDate WHERE l.LCApplicationId = LCApplicationId;
    ELSEIF productCode = 'SG' THEN
      UPDATE SGApplication SET Status = 'Submitted', SubmittedOn = LCHistoryDate WHERE SGApplicationId = LCApplicationId;
    ELSE
      UPDATE BGApplication SET Status = 'Submitted', SubmittedOn = LCHistoryDate WHERE BGApplicationId = LCApplicationId;
    END IF;
    INSERT INTO LCHistory (ProductCode, ApplicationId, HistoryDate, UserId, Action)
    VALUES (productCode, LCApplicationId, LCHistoryDate, UserId, 'Submitted');
  END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_saveLCBankMessage(IN productCode VARCHAR(2), IN LCApplicationId INT, IN IsAccepted TINYINT(1),
  IN Remarks VARCHAR(500), IN LCHistoryDate DATETIME, IN UserId INT, OUT error VARCHAR(500))
BEGIN
  DECLARE answer VARCHAR(20) DEFAULT IF(IsAccepted, 'Accepted', 'Rejected');
  SET error = '';
  IF NOT EXISTS (SELECT 1 FROM TFApplication t WHERE t.ProductCode = productCode AND t.ApplicationId = LCApplicationId) THEN
    SET error = 'No such application';
  ELSE
    IF productCode = 'LC' THEN
      UPDATE LCApplication l SET l.Status = answer WHERE l.LCApplicationId = LCApplicationId;
    ELSEIF productCode = 'SG' THEN
      UPDATE SGApplication SET Status = answer WHERE SGApplicationId = LCApplicationId;
    ELSE
      UPDATE BGApplication SET Status = answer WHERE BGApplicationId = LCApplicationId;
    END IF;
    INSERT INTO LCHistory (ProductCode, ApplicationId, HistoryDate, UserId, Action, IsAccepted, Remarks)
    VALUES (productCode, LCApplicationId, LCHistoryDate, UserId, answer, IsAccepted, Remarks);
  END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetBgGridCount(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BGApplicationId, BGNo, ApplicantName, GuranteeAmount, Currency, SubmittedOn, COUNT(*) OVER () AS GridCount
  FROM BGApplication WHERE Status = 'Submitted' ORDER BY SubmittedOn;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetBgMessage_GridCount(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT b.BGApplicationId, b.BGNo, b.ApplicantName, b.GuranteeAmount, b.Currency, b.Status, h.IsAccepted, h.Remarks,
    h.HistoryDate AS MessageDate, COUNT(*) OVER () AS GridCount
  FROM BGApplication b JOIN LCHistory h ON h.LCHistoryId = (SELECT MAX(LCHistoryId) FROM LCHistory
    WHERE ProductCode = 'BG' AND ApplicationId = b.BGApplicationId AND IsAccepted IS NOT NULL)
  WHERE b.Status IN ('Accepted', 'Rejected') ORDER BY h.HistoryDate DESC;
END$$

-- shipping guarantee ------------------------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE pr_hd_saveSGApplication(
  IN SGApplicationId INT, IN p_SGStatus VARCHAR(5), IN AccountId INT, IN ApplicantName VARCHAR(200),
  IN ApplicantAddress VARCHAR(500), IN ApplicantAccountNo VARCHAR(50), IN CustomerRefNo VARCHAR(50),
  IN ApplicantContactNo VARCHAR(50), IN ShipperName VARCHAR(200), IN ConsigneeName VARCHAR(200),
  IN ConsigneeAddress VARCHAR(500), IN BillOfLadingNo VARCHAR(50), IN VesselName VARCHAR(100),
  IN VoyageFlightNo VARCHAR(50), IN ShipmentDate DATETIME, IN ShippingCompanyName VARCHAR(200),
  IN GoodsDescription VARCHAR(500), IN GoodsQty INT, IN GoodsAmount DECIMAL(18,2), IN GoodsCurrency VARCHAR(20),
  IN PlaceOfLoading VARCHAR(100), IN PlaceOfDischarge VARCHAR(100), IN IsCollectionBillNo TINYINT(1),
  IN IsLetterOfCredit TINYINT(1), IN IsOtherRefNo TINYINT(1), IN ShippingDocumentNo VARCHAR(50),
  IN AuthorizedBy INT, IN EnteredBy INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF SGApplicationId IS NULL THEN
    INSERT INTO SGApplication (SGStatus, AccountId, ApplicantName, ApplicantAddress, ApplicantAccountNo, CustomerRefNo,
      ApplicantContactNo, ShipperName, ConsigneeName, ConsigneeAddress, BillOfLadingNo, VesselName, VoyageFlightNo,
      ShipmentDate, ShippingCompanyName, GoodsDescription, GoodsQty, GoodsAmount, GoodsCurrency, PlaceOfLoading,
      PlaceOfDischarge, IsCollectionBillNo, IsLetterOfCredit, IsOtherRefNo, ShippingDocumentNo, AuthorizedBy, EnteredBy, Status)
    VALUES (p_SGStatus, AccountId, ApplicantName, ApplicantAddress, ApplicantAccountNo, CustomerRefNo, ApplicantContactNo,
      ShipperName, ConsigneeName, ConsigneeAddress, BillOfLadingNo, VesselName, VoyageFlightNo, ShipmentDate,
      ShippingCompanyName, GoodsDescription, GoodsQty, GoodsAmount, GoodsCurrency, PlaceOfLoading, PlaceOfDischarge,
      IFNULL(IsCollectionBillNo, 0), IFNULL(IsLetterOfCredit, 0), IFNULL(IsOtherRefNo, 0), ShippingDocumentNo,
      AuthorizedBy, EnteredBy, 'Saved');
  ELSE
    UPDATE SGApplication s SET s.SGStatus = p_SGStatus, s.AccountId = AccountId, s.ApplicantName = ApplicantName,
      s.ApplicantAddress = ApplicantAddress, s.ApplicantAccountNo = ApplicantAccountNo, s.CustomerRefNo = CustomerRefNo,
      s.ApplicantContactNo = ApplicantContactNo, s.ShipperName = ShipperName, s.ConsigneeName = ConsigneeName,
      s.ConsigneeAddress = ConsigneeAddress, s.BillOfLadingNo = BillOfLadingNo, s.VesselName = VesselName,
      s.VoyageFlightNo = VoyageFlightNo, s.ShipmentDate = ShipmentDate, s.ShippingCompanyName = ShippingCompanyName,
      s.GoodsDescription = GoodsDescription, s.GoodsQty = GoodsQty, s.GoodsAmount = GoodsAmount,
      s.GoodsCurrency = GoodsCurrency, s.PlaceOfLoading = PlaceOfLoading, s.PlaceOfDischarge = PlaceOfDischarge,
      s.IsCollectionBillNo = IFNULL(IsCollectionBillNo, 0), s.IsLetterOfCredit = IFNULL(IsLetterOfCredit, 0),
      s.IsOtherRefNo = IFNULL(IsOtherRefNo, 0), s.ShippingDocumentNo = ShippingDocumentNo,
      s.AuthorizedBy = AuthorizedBy, s.EnteredBy = EnteredBy
    WHERE s.SGApplicationId = SGApplicationId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE Pr_SB_HD_GetSGApplication(IN p_AccountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT SGApplicationId, ApplicantName, ShipperName, BillOfLadingNo, GoodsAmount, GoodsCurrency, ShipmentDate, SGStatus, Status
  FROM SGApplication WHERE AccountId = p_AccountId ORDER BY SGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_GetSGApplicationDetails(IN p_SGApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM SGApplication WHERE SGApplicationId = p_SGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_SGApplication_Delete(IN p_SGApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  DELETE FROM SGApplication WHERE SGApplicationId = p_SGApplicationId AND Status = 'Saved';
  IF ROW_COUNT() = 0 THEN SET error = 'Only a saved, unsubmitted application can be deleted'; END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_Load_SGDetails(IN SGId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM SGApplication WHERE SGApplicationId = SGId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_Get_SgGridCount(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT SGApplicationId, ApplicantName, GoodsAmount, GoodsCurrency, SubmittedOn, COUNT(*) OVER () AS GridCount
  FROM SGApplication WHERE Status = 'Submitted' ORDER BY SubmittedOn;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetSgMessage_GridCount(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT s.SGApplicationId, s.ApplicantName, s.GoodsAmount, s.GoodsCurrency, s.Status, h.IsAccepted, h.Remarks,
    h.HistoryDate AS MessageDate, COUNT(*) OVER () AS GridCount
  FROM SGApplication s JOIN LCHistory h ON h.LCHistoryId = (SELECT MAX(LCHistoryId) FROM LCHistory
    WHERE ProductCode = 'SG' AND ApplicationId = s.SGApplicationId AND IsAccepted IS NOT NULL)
  WHERE s.Status IN ('Accepted', 'Rejected') ORDER BY h.HistoryDate DESC;
END$$

-- letter of credit -------------------------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE pr_hd_Load_LcDetails(IN LCId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT l.*, i.accountid AS AccountId FROM LCApplication l LEFT JOIN LCAccountInfo i ON i.LCApplicationId = l.LCApplicationId
  WHERE l.LCApplicationId = LCId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_Get_LcGridCount(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT l.LCApplicationId, l.LCApplicationNo, i.accountid AS AccountId, l.BeneficiaryName, l.amount AS Amount,
    l.CurrencyCode, l.SubmittedOn, COUNT(*) OVER () AS GridCount
  FROM LCApplication l LEFT JOIN LCAccountInfo i ON i.LCApplicationId = l.LCApplicationId
  WHERE l.Status = 'Submitted' ORDER BY l.SubmittedOn;
END$$

-- Ongoing tasks: the applications the bank has not answered yet.
CREATE OR REPLACE PROCEDURE pr_hd_lc_GetLcList(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT ProductCode, ApplicationId, ApplicationNo, AccountId, Amount, CurrencyCode, ExpiryDate, Status, SubmittedOn
  FROM TFApplication WHERE Status IN ('Saved', 'Submitted') ORDER BY ProductCode, ApplicationId;
END$$

-- What is outstanding: the accepted, unexpired applications of the account, at the amount of their latest passed amendment.
CREATE OR REPLACE PROCEDURE pr_hd_lc_GetOutstandingAmount(IN AccountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT t.ProductCode, t.CurrencyCode, SUM(COALESCE(CASE t.ProductCode
      WHEN 'LC' THEN (SELECT a.NewLCAmount FROM LCAmendment a WHERE a.LCApplicationId = t.ApplicationId AND a.IsPassed = 1
                      AND a.NewLCAmount IS NOT NULL ORDER BY a.LCAmendmentId DESC LIMIT 1)
      WHEN 'BG' THEN (SELECT a.NewBGAmount FROM BGAmendment a WHERE a.BGApplicationId = t.ApplicationId AND a.IsPassed = 1
                      AND a.NewBGAmount IS NOT NULL ORDER BY a.BGAmendmentId DESC LIMIT 1) END, t.Amount)) AS OutstandingAmount
  FROM TFApplication t
  WHERE t.AccountId = AccountId AND t.Status = 'Accepted' AND (t.ExpiryDate IS NULL OR t.ExpiryDate >= CURDATE())
  GROUP BY t.ProductCode, t.CurrencyCode ORDER BY t.ProductCode, t.CurrencyCode;
END$$

-- LC amendment ----------------------------------------------------------------------------------------------

-- The form sends dates and amounts as text: a date as dd/mm/yyyy or yyyy-mm-dd, an amount with or without thousands commas.
CREATE OR REPLACE FUNCTION tf_TextDate(v VARCHAR(30)) RETURNS DATETIME DETERMINISTIC
  RETURN IF(v REGEXP '^[0-9]{1,2}/[0-9]{1,2}/[0-9]{4}', STR_TO_DATE(SUBSTRING_INDEX(v, ' ', 1), '%d/%m/%Y'), CAST(v AS DATETIME))$$

CREATE OR REPLACE FUNCTION tf_TextAmount(v VARCHAR(30)) RETURNS DECIMAL(18,2) DETERMINISTIC
  RETURN CAST(REPLACE(v, ',', '') AS DECIMAL(18,2))$$

CREATE OR REPLACE PROCEDURE pr_hd_saveLCAmendment(
  IN LCAmendmentId INT, IN LCApplicationId INT, IN NewLCExpiryDate VARCHAR(30), IN LCAmendmentDate VARCHAR(30),
  IN OriginalLCAmount VARCHAR(30), IN IncreaseLCAmount VARCHAR(30), IN DecreaseLCAmount VARCHAR(30),
  IN NewLCAmount VARCHAR(30), IN NewAdditionalAmount VARCHAR(30), IN ShipmentFrom VARCHAR(100), IN ShipmentTo VARCHAR(100),
  IN LastShipmentDate DATETIME, IN NewShipmentPeriod VARCHAR(100), IN NewPlaceOfLoading VARCHAR(100),
  IN NewPlaceOfDischarge VARCHAR(100), IN Description VARCHAR(500), IN PrincipleAccountNo VARCHAR(50),
  IN FeeAccountNo VARCHAR(50), IN GoodsDescription VARCHAR(500), IN IsPartShipments TINYINT(1),
  IN IsTransshipment TINYINT(1), IN AuthorizedBy INT, IN EnteredBy INT, OUT error VARCHAR(500))
BEGIN
  DECLARE original DECIMAL(18,2) DEFAULT tf_TextAmount(OriginalLCAmount);
  DECLARE newAmount DECIMAL(18,2) DEFAULT IFNULL(tf_TextAmount(NewLCAmount),
    original + IFNULL(tf_TextAmount(IncreaseLCAmount), 0) - IFNULL(tf_TextAmount(DecreaseLCAmount), 0));
  SET error = '';
  IF NOT EXISTS (SELECT 1 FROM LCApplication l WHERE l.LCApplicationId = LCApplicationId) THEN
    SET error = 'No such letter of credit';
  ELSEIF IFNULL(LCAmendmentId, 0) = 0 THEN
    INSERT INTO LCAmendment (LCApplicationId, NewLCExpiryDate, LCAmendmentDate, OriginalLCAmount, IncreaseLCAmount,
      DecreaseLCAmount, NewLCAmount, NewAdditionalAmount, ShipmentFrom, ShipmentTo, LastShipmentDate, NewShipmentPeriod,
      NewPlaceOfLoading, NewPlaceOfDischarge, Description, PrincipleAccountNo, FeeAccountNo, GoodsDescription,
      IsPartShipments, IsTransshipment, AuthorizedBy, EnteredBy)
    VALUES (LCApplicationId, tf_TextDate(NewLCExpiryDate), tf_TextDate(LCAmendmentDate), original,
      tf_TextAmount(IncreaseLCAmount), tf_TextAmount(DecreaseLCAmount), newAmount, tf_TextAmount(NewAdditionalAmount),
      ShipmentFrom, ShipmentTo, LastShipmentDate, NewShipmentPeriod, NewPlaceOfLoading, NewPlaceOfDischarge, Description,
      PrincipleAccountNo, FeeAccountNo, GoodsDescription, IsPartShipments, IsTransshipment, AuthorizedBy, EnteredBy);
  ELSE
    UPDATE LCAmendment a SET a.LCApplicationId = LCApplicationId, a.NewLCExpiryDate = tf_TextDate(NewLCExpiryDate),
      a.LCAmendmentDate = tf_TextDate(LCAmendmentDate), a.OriginalLCAmount = original,
      a.IncreaseLCAmount = tf_TextAmount(IncreaseLCAmount), a.DecreaseLCAmount = tf_TextAmount(DecreaseLCAmount),
      a.NewLCAmount = newAmount, a.NewAdditionalAmount = tf_TextAmount(NewAdditionalAmount), a.ShipmentFrom = ShipmentFrom,
      a.ShipmentTo = ShipmentTo, a.LastShipmentDate = LastShipmentDate, a.NewShipmentPeriod = NewShipmentPeriod,
      a.NewPlaceOfLoading = NewPlaceOfLoading, a.NewPlaceOfDischarge = NewPlaceOfDischarge, a.Description = Description,
      a.PrincipleAccountNo = PrincipleAccountNo, a.FeeAccountNo = FeeAccountNo, a.GoodsDescription = GoodsDescription,
      a.IsPartShipments = IsPartShipments, a.IsTransshipment = IsTransshipment, a.AuthorizedBy = AuthorizedBy,
      a.EnteredBy = EnteredBy
    WHERE a.LCAmendmentId = LCAmendmentId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_DeleteLcAmendment(IN Systemid VARCHAR(20), IN id VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  DELETE FROM LCAmendment WHERE LCAmendmentId = id AND (IFNULL(Systemid, '') = '' OR LCApplicationId = Systemid);
END$$

CREATE OR REPLACE PROCEDURE Pr_SB_HD_GetLCAmendment(IN p_Account_Id INT, IN p_passFlag INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.LCAmendmentId, a.LCApplicationId, l.LCApplicationNo, a.LCAmendmentDate, a.NewLCAmount, a.NewLCExpiryDate, a.IsPassed
  FROM LCAmendment a JOIN LCApplication l ON l.LCApplicationId = a.LCApplicationId
    JOIN LCAccountInfo i ON i.LCApplicationId = a.LCApplicationId
  WHERE i.accountid = p_Account_Id AND a.IsPassed = IFNULL(p_passFlag, 0) ORDER BY a.LCAmendmentId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_LoadLCAmendment(IN lcAmendmentId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.*, l.LCApplicationNo FROM LCAmendment a JOIN LCApplication l ON l.LCApplicationId = a.LCApplicationId
  WHERE a.LCAmendmentId = lcAmendmentId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_LoadByGridLCAmendment(IN id INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LCApplicationId, LCApplicationNo, amount AS Amount, lcexpirydate AS LCExpiryDate, ShipmentFrom, ShipmentTo,
    LastShipmentDate, PlaceOfLoading, PlaceOfDischarge, GoodsDescription, IsPartShipments, IsTransshipment
  FROM LCApplication WHERE LCApplicationId = id;
END$$

-- LC amendment request (help desk, HO) ------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE Pr_c_CheckLCAmendmentRequest(IN p_loginId INT, IN p_AccountId INT, IN p_LCApplicationID INT,
  IN p_LCApplicationNo VARCHAR(50), IN p_AmendmentDate DATETIME, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT r.RequestId FROM hd_Request r JOIN hd_RequestLCAmendment a ON a.RequestId = r.RequestId
  WHERE r.LoginId = p_loginId AND r.AccountId = p_AccountId AND a.LCApplicationID = p_LCApplicationID
    AND DATE(a.Amendmentdate) = DATE(p_AmendmentDate) AND r.RequestStatusId = 801;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_SaveLCAmendmentRequest(IN p_AccountId INT, IN p_LoginId INT, IN p_OrgElementId INT,
  IN p_RequestStatusId INT, IN p_RequestDateTime DATETIME, IN p_RequestDetails VARCHAR(1000), IN p_RequestType INT,
  IN p_LCApplicationID INT, IN p_LCApplicationNo VARCHAR(50), IN p_AmendmentDate DATETIME, IN p_CreatedBy INT,
  IN p_CreatedOn DATETIME, OUT error VARCHAR(500))
BEGIN
  DECLARE newId INT;
  SET error = '';
  INSERT INTO hd_Request (LoginId, AccountId, OrgElementId, RequestStatusId, RequestDateTime, RequestDetails, RequestType)
  VALUES (p_LoginId, p_AccountId, p_OrgElementId, p_RequestStatusId, p_RequestDateTime, p_RequestDetails, p_RequestType);
  SET newId = LAST_INSERT_ID();
  INSERT INTO hd_RequestLCAmendment (RequestId, LCApplicationID, lcapplicationno, Amendmentdate, CreatedBy, CreatedOn)
  VALUES (newId, p_LCApplicationID, p_LCApplicationNo, p_AmendmentDate, p_CreatedBy, p_CreatedOn);
  SELECT newId AS RequestId;
END$$

-- SG amendment -----------------------------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE pr_hd_saveSGAmendment(IN SGAmendmentId INT, IN SGApplicationId INT, IN OriginalSGAmount DECIMAL(18,2),
  IN NewSGQty INT, IN NewSGAmount DECIMAL(18,2), IN NewGoodsDescription VARCHAR(500), IN AuthorizedBy INT, IN EnteredBy INT,
  IN CreatedBy INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  IF SGAmendmentId IS NULL THEN
    INSERT INTO SGAmendment (SGApplicationId, OriginalSGAmount, NewSGQty, NewSGAmount, NewGoodsDescription, AuthorizedBy, EnteredBy, CreatedBy)
    VALUES (SGApplicationId, OriginalSGAmount, NewSGQty, NewSGAmount, NewGoodsDescription, AuthorizedBy, EnteredBy, CreatedBy);
  ELSE
    UPDATE SGAmendment a SET a.SGApplicationId = SGApplicationId, a.OriginalSGAmount = OriginalSGAmount, a.NewSGQty = NewSGQty,
      a.NewSGAmount = NewSGAmount, a.NewGoodsDescription = NewGoodsDescription, a.AuthorizedBy = AuthorizedBy,
      a.EnteredBy = EnteredBy
    WHERE a.SGAmendmentId = SGAmendmentId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE Pr_SB_HD_GetSGAmendment(IN p_Account_Id INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.SGAmendmentId, a.SGApplicationId, s.BillOfLadingNo, a.OriginalSGAmount, a.NewSGQty, a.NewSGAmount, a.NewGoodsDescription
  FROM SGAmendment a JOIN SGApplication s ON s.SGApplicationId = a.SGApplicationId
  WHERE s.AccountId = p_Account_Id ORDER BY a.SGAmendmentId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_GetSGAmendmentDetails(IN p_SGAmendmentId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT s.*, a.SGAmendmentId, a.OriginalSGAmount, a.NewSGQty, a.NewSGAmount, a.NewGoodsDescription
  FROM SGAmendment a JOIN SGApplication s ON s.SGApplicationId = a.SGApplicationId
  WHERE a.SGAmendmentId = p_SGAmendmentId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_SGAmendment_Delete(IN p_SGAmendmentId VARCHAR(20), IN p_SGApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  DELETE FROM SGAmendment WHERE SGAmendmentId = p_SGAmendmentId AND SGApplicationId = p_SGApplicationId;
END$$

-- BG amendment -----------------------------------------------------------------------------------------------

CREATE OR REPLACE PROCEDURE pr_hd_saveBGAmendment(IN BGAmendmentId INT, IN BGApplicationId VARCHAR(20),
  IN NewApplicantName VARCHAR(200), IN NewApplicantAddress VARCHAR(500), IN NewBeneficiary VARCHAR(200),
  IN OriginalBGAmount DECIMAL(18,2), IN IncreaseBGAmount DECIMAL(18,2), IN DecreaseBGAmount DECIMAL(18,2),
  IN NewBGAmount DECIMAL(18,2), IN AmendmentCharges DOUBLE, IN NewBGExpiryDate DATETIME, IN AuthorizedBy INT,
  IN EnteredBy INT, OUT error VARCHAR(500))
BEGIN
  DECLARE newAmount DECIMAL(18,2) DEFAULT IFNULL(NewBGAmount, OriginalBGAmount + IFNULL(IncreaseBGAmount, 0) - IFNULL(DecreaseBGAmount, 0));
  SET error = '';
  IF BGAmendmentId IS NULL THEN
    INSERT INTO BGAmendment (BGApplicationId, NewApplicantName, NewApplicantAddress, NewBeneficiary, OriginalBGAmount,
      IncreaseBGAmount, DecreaseBGAmount, NewBGAmount, AmendmentCharges, NewBGExpiryDate, AuthorizedBy, EnteredBy)
    VALUES (BGApplicationId, NewApplicantName, NewApplicantAddress, NewBeneficiary, OriginalBGAmount, IncreaseBGAmount,
      DecreaseBGAmount, newAmount, AmendmentCharges, NewBGExpiryDate, AuthorizedBy, EnteredBy);
  ELSE
    UPDATE BGAmendment a SET a.BGApplicationId = BGApplicationId, a.NewApplicantName = NewApplicantName,
      a.NewApplicantAddress = NewApplicantAddress, a.NewBeneficiary = NewBeneficiary, a.OriginalBGAmount = OriginalBGAmount,
      a.IncreaseBGAmount = IncreaseBGAmount, a.DecreaseBGAmount = DecreaseBGAmount, a.NewBGAmount = newAmount,
      a.AmendmentCharges = AmendmentCharges, a.NewBGExpiryDate = NewBGExpiryDate, a.AuthorizedBy = AuthorizedBy,
      a.EnteredBy = EnteredBy
    WHERE a.BGAmendmentId = BGAmendmentId;
  END IF;
END$$

CREATE OR REPLACE PROCEDURE Pr_SB_HD_GetBGAmendment(IN p_Account_Id INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.BGAmendmentId, a.BGApplicationId, b.BGNo, a.NewBGAmount, a.NewBGExpiryDate, a.IsPassed
  FROM BGAmendment a JOIN BGApplication b ON b.BGApplicationId = a.BGApplicationId
  WHERE b.AccountId = p_Account_Id ORDER BY a.BGAmendmentId;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_GetBgAmendmentByID(IN p_BGAmendmentID INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.*, b.BGNo, b.ApplicantName, b.ApplicantAddress, b.Beneficiary, b.GuranteeAmount, b.Currency, b.ExpiryDate
  FROM BGAmendment a JOIN BGApplication b ON b.BGApplicationId = a.BGApplicationId
  WHERE a.BGAmendmentId = p_BGAmendmentID;
END$$

CREATE OR REPLACE PROCEDURE Pr_HD_BGAmendment_Delete(IN p_BGAmendmentId INT, IN p_BGApplicationId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  DELETE FROM BGAmendment WHERE BGAmendmentId = p_BGAmendmentId AND BGApplicationId = p_BGApplicationId;
END$$

-- inquiry: a NULL or '' filter means any; text is matched with LIKE, dates against the range.
CREATE OR REPLACE PROCEDURE pr_hd_GetLCInquiry(IN p_AccountId INT, IN p_lcApplicationId INT, IN p_ReferenceNo VARCHAR(50),
  IN p_BeneficiaryName VARCHAR(200), IN p_CurrencyCode VARCHAR(3), IN p_FromShipmentDate DATETIME,
  IN p_ToShipmentDate DATETIME, IN p_IsImport TINYINT(1), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT l.LCApplicationId, l.LCApplicationNo, l.ReferenceNo, l.BeneficiaryName, l.CurrencyCode, l.amount AS Amount,
    l.LastShipmentDate, l.lcexpirydate AS LCExpiryDate, l.IsImport, l.Status
  FROM LCApplication l JOIN LCAccountInfo i ON i.LCApplicationId = l.LCApplicationId
  WHERE i.accountid = p_AccountId
    AND (p_lcApplicationId IS NULL OR l.LCApplicationId = p_lcApplicationId)
    AND (IFNULL(p_ReferenceNo, '') = '' OR l.ReferenceNo LIKE CONCAT('%', p_ReferenceNo, '%'))
    AND (IFNULL(p_BeneficiaryName, '') = '' OR l.BeneficiaryName LIKE CONCAT('%', p_BeneficiaryName, '%'))
    AND (IFNULL(p_CurrencyCode, '') = '' OR l.CurrencyCode = p_CurrencyCode)
    AND (p_FromShipmentDate IS NULL OR DATE(l.LastShipmentDate) >= DATE(p_FromShipmentDate))
    AND (p_ToShipmentDate IS NULL OR DATE(l.LastShipmentDate) <= DATE(p_ToShipmentDate))
    AND (p_IsImport IS NULL OR l.IsImport = p_IsImport)
  ORDER BY l.LCApplicationId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetSGInquiry(IN p_AccountId INT, IN p_sgApplicationId INT, IN p_ApplicantName VARCHAR(200),
  IN p_ShipperName VARCHAR(200), IN p_VoyageFlightNo VARCHAR(50), IN p_ShipperCompanyName VARCHAR(200),
  IN p_CurrencyCode VARCHAR(20), IN p_FromShipmentDate DATETIME, IN p_ToShipmentDate DATETIME, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT SGApplicationId, ApplicantName, ShipperName, BillOfLadingNo, VoyageFlightNo, ShippingCompanyName, GoodsAmount,
    GoodsCurrency, ShipmentDate, Status
  FROM SGApplication
  WHERE AccountId = p_AccountId
    AND (p_sgApplicationId IS NULL OR SGApplicationId = p_sgApplicationId)
    AND (IFNULL(p_ApplicantName, '') = '' OR ApplicantName LIKE CONCAT('%', p_ApplicantName, '%'))
    AND (IFNULL(p_ShipperName, '') = '' OR ShipperName LIKE CONCAT('%', p_ShipperName, '%'))
    AND (IFNULL(p_VoyageFlightNo, '') = '' OR VoyageFlightNo LIKE CONCAT('%', p_VoyageFlightNo, '%'))
    AND (IFNULL(p_ShipperCompanyName, '') = '' OR ShippingCompanyName LIKE CONCAT('%', p_ShipperCompanyName, '%'))
    AND (IFNULL(p_CurrencyCode, '') = '' OR GoodsCurrency = p_CurrencyCode)
    AND (p_FromShipmentDate IS NULL OR DATE(ShipmentDate) >= DATE(p_FromShipmentDate))
    AND (p_ToShipmentDate IS NULL OR DATE(ShipmentDate) <= DATE(p_ToShipmentDate))
  ORDER BY SGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetBGInquiry(IN p_AccountId INT, IN p_bgApplicationId INT, IN p_ApplicantName VARCHAR(200),
  IN p_Beneficiary VARCHAR(200), IN p_Purpose VARCHAR(500), IN p_BGNo VARCHAR(50), IN p_CurrencyCode VARCHAR(20),
  IN p_FromSanctionDate DATETIME, IN p_ToSanctionDate DATETIME, IN p_FromExpiryDate DATETIME, IN p_ToExpiryDate DATETIME,
  OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT BGApplicationId, BGNo, ApplicantName, Beneficiary, Purpose, GuranteeAmount, Currency, SanctionDate, ExpiryDate, Status
  FROM BGApplication
  WHERE AccountId = p_AccountId
    AND (p_bgApplicationId IS NULL OR BGApplicationId = p_bgApplicationId)
    AND (IFNULL(p_ApplicantName, '') = '' OR ApplicantName LIKE CONCAT('%', p_ApplicantName, '%'))
    AND (IFNULL(p_Beneficiary, '') = '' OR Beneficiary LIKE CONCAT('%', p_Beneficiary, '%'))
    AND (IFNULL(p_Purpose, '') = '' OR Purpose LIKE CONCAT('%', p_Purpose, '%'))
    AND (IFNULL(p_BGNo, '') = '' OR BGNo LIKE CONCAT('%', p_BGNo, '%'))
    AND (IFNULL(p_CurrencyCode, '') = '' OR Currency = p_CurrencyCode)
    AND (p_FromSanctionDate IS NULL OR DATE(SanctionDate) >= DATE(p_FromSanctionDate))
    AND (p_ToSanctionDate IS NULL OR DATE(SanctionDate) <= DATE(p_ToSanctionDate))
    AND (p_FromExpiryDate IS NULL OR DATE(ExpiryDate) >= DATE(p_FromExpiryDate))
    AND (p_ToExpiryDate IS NULL OR DATE(ExpiryDate) <= DATE(p_ToExpiryDate))
  ORDER BY BGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_lc_GetLCDetails(IN lcApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT l.*, i.accountid AS AccountId FROM LCApplication l LEFT JOIN LCAccountInfo i ON i.LCApplicationId = l.LCApplicationId
  WHERE l.LCApplicationId = lcApplicationId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetSGDetails(IN SGApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM SGApplication s WHERE s.SGApplicationId = SGApplicationId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetBGDetails(IN BGApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM BGApplication b WHERE b.BGApplicationId = BGApplicationId;
END$$

-- history of an application (all three products keep it in LCHistory).
CREATE OR REPLACE PROCEDURE pr_hd_lc_GetLCHistoryDetails(IN lcApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LCHistoryId, HistoryDate, Action, IsAccepted, Remarks, UserId FROM LCHistory
  WHERE ProductCode = 'LC' AND ApplicationId = lcApplicationId ORDER BY LCHistoryId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetSGHistoryDetails(IN SGApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LCHistoryId, HistoryDate, Action, IsAccepted, Remarks, UserId FROM LCHistory
  WHERE ProductCode = 'SG' AND ApplicationId = SGApplicationId ORDER BY LCHistoryId;
END$$

CREATE OR REPLACE PROCEDURE pr_hd_GetBGHistoryDetails(IN BGApplicationId VARCHAR(20), OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT LCHistoryId, HistoryDate, Action, IsAccepted, Remarks, UserId FROM LCHistory
  WHERE ProductCode = 'BG' AND ApplicationId = BGApplicationId ORDER BY LCHistoryId;
END$$

DELIMITER ;

INSERT IGNORE INTO BGType (BGTypeId, BGTypeName) VALUES
  (1, 'Performance Guarantee'), (2, 'Financial Guarantee'), (3, 'Bid Bond'), (4, 'Advance Payment Guarantee');
