-- Stand-in for the SQL Server objects of the calculators (EMI chart, FD/RD reckoners, repayment and FD payment schedules).
-- Codes: period units 1 = days, 2 = months, 3 = years; frequencies are months (1 monthly, 3 quarterly, 12 yearly);
-- an FD's calculation method 0/NULL = simple interest, paid out at the payment frequency if one is given, else
-- compound; loan methods 1031 equated instalments, 1033/1036 equal principal with interest at its own frequency,
-- 1037 flat total interest, 1038 sale value, 1039 rental. Interest for m months (and days at 12/365 of a month) on a
-- balance B is B*R*m/1200, or compounded every c months when a compounding frequency c is given.
DELIMITER $$

-- Months from a to b: whole months (a month end to the next month end counts as one), then days at 12/365 of a month.
CREATE OR REPLACE FUNCTION fn_MonthsBetween(a DATE, b DATE) RETURNS DOUBLE DETERMINISTIC
BEGIN
  DECLARE m INT DEFAULT TIMESTAMPDIFF(MONTH, a, b);
  IF a + INTERVAL (m + 1) MONTH <= b THEN
    SET m = m + 1;
  END IF;
  RETURN m + DATEDIFF(b, a + INTERVAL m MONTH) * 12e0 / 365;
END$$

-- A repayment schedule: one row per principal or interest date, computed from the inputs. The k-th date of each
-- series is k periods on from its first date (or from the disbursement, one period before a first date not given),
-- and interest runs for the months between the dates' places in their series.
CREATE OR REPLACE PROCEDURE pr_b_getRepaySch(IN p_method INT, IN p_noOfInstl INT, IN p_PrinRepayFreq INT, IN p_IntRepayFreq INT,
  IN p_CompFreq INT, IN p_amount DECIMAL(18,2), IN p_disbDate DATE, IN p_firstInstDate DATE, IN p_firstIntInstDate DATE,
  IN p_period VARCHAR(20), IN p_periodUnit INT, IN p_rate DOUBLE, IN p_totalInterest DECIMAL(18,2),
  IN p_saleValue DECIMAL(18,2), IN p_rentalAmount DECIMAL(18,2), OUT error VARCHAR(500))
BEGIN
  DECLARE pf, f, n, k, j, r, op, oi INT DEFAULT 0;
  DECLARE bp, bi, pd, idt, d DATE;
  DECLARE bal, prin, intr, emi DECIMAL(18,2) DEFAULT 0;
  DECLARE i, acc, mon, total, pp, ip, prev DOUBLE DEFAULT 0;
  SET error = '';
  SET pf = IF(p_PrinRepayFreq > 0, p_PrinRepayFreq, 1);
  SET f = IF(p_method IN (1033, 1036) AND p_IntRepayFreq > 0, p_IntRepayFreq, pf);
  SET mon = fn_PeriodInMonths(p_period, p_periodUnit);
  SET n = IF(p_noOfInstl > 0, p_noOfInstl, FLOOR(mon / pf));
  -- each series' base date, its offset in periods and its place in months from the disbursement
  SET op = IF(p_firstInstDate > p_disbDate, 0, 1), bp = IF(op = 0, p_firstInstDate, p_disbDate);
  SET oi = IF(p_method NOT IN (1033, 1036), op, IF(p_firstIntInstDate > p_disbDate, 0, 1));
  SET bi = IF(p_method NOT IN (1033, 1036), bp, IF(oi = 0, p_firstIntInstDate, p_disbDate));
  SET pp = fn_MonthsBetween(p_disbDate, bp), ip = fn_MonthsBetween(p_disbDate, bi), bal = p_amount;
  SET i = IF(p_CompFreq > 0, POW(1 + p_rate * p_CompFreq / 1200, pf * 1e0 / p_CompFreq) - 1, p_rate * pf / 1200);
  IF n < 1 THEN
    SET error = 'Give the number of instalments or a loan period of at least one instalment';
  ELSE
    SET emi = CASE WHEN p_method = 1039 THEN p_rentalAmount WHEN i = 0 THEN p_amount / n
                   ELSE p_amount * i * POW(1 + i, n) / (POW(1 + i, n) - 1) END;
    SET total = IF(p_method = 1037, p_totalInterest, p_saleValue - p_amount);
  END IF;
  DROP TEMPORARY TABLE IF EXISTS t_RepaySch;
  CREATE TEMPORARY TABLE t_RepaySch (InstallmentNo INT, InstallmentDate DATE, OpeningBalance DECIMAL(18,2),
    Principal DECIMAL(18,2), Interest DECIMAL(18,2), Installment DECIMAL(18,2), ClosingBalance DECIMAL(18,2));
  WHILE k < n AND bal > 0 DO
    SET pd = bp + INTERVAL (k + op) * pf MONTH, idt = bi + INTERVAL (j + oi) * f MONTH, d = LEAST(pd, idt);
    SET mon = IF(d = idt, ip + (j + oi) * f, pp + (k + op) * pf) - prev;
    SET acc = IF(p_CompFreq > 0, (acc + bal) * POW(1 + p_rate * p_CompFreq / 1200, mon / p_CompFreq) - bal, acc + bal * p_rate * mon / 1200);
    SET prev = prev + mon, prin = 0, intr = 0;
    IF d = idt OR (d = pd AND k = n - 1) THEN
      SET intr = ROUND(acc, 2), acc = 0;
    END IF;
    IF d = idt THEN
      SET j = j + 1;
    END IF;
    IF d = pd THEN
      SET k = k + 1;
      IF p_method IN (1037, 1038) THEN
        SET intr = ROUND(total * k / n, 2) - ROUND(total * (k - 1) / n, 2);
      END IF;
      SET prin = IF(k = n, bal, LEAST(bal, IF(p_method IN (1033, 1036, 1037, 1038), ROUND(p_amount / n, 2), emi - intr)));
    END IF;
    SET r = r + 1;
    INSERT INTO t_RepaySch VALUES (r, d, bal, prin, intr, prin + intr, bal - prin);
    SET bal = bal - prin;
  END WHILE;
  SELECT * FROM t_RepaySch ORDER BY InstallmentNo;
  DROP TEMPORARY TABLE t_RepaySch;
END$$

-- EMI chart: monthly equated instalments from the opening date, or the given instalment amount.
CREATE OR REPLACE PROCEDURE Pr_c_EMIChart(IN AccountOpenDate DATE, IN LoanAmount DOUBLE, IN RateofInterest DOUBLE,
  IN InstallmentAmount DOUBLE, IN Period INT, OUT error VARCHAR(500))
BEGIN
  CALL pr_b_getRepaySch(IF(InstallmentAmount > 0, 1039, 1031), Period, 1, 1, 0, LoanAmount, AccountOpenDate, NULL, NULL,
    Period, 2, RateofInterest, NULL, NULL, InstallmentAmount, error);
END$$

-- Urban repayment schedule: instalments every installmentApplicationFrequency months, none past the expiry date.
CREATE OR REPLACE PROCEDURE pr_c_LoanRepayment(IN p_emiCalculationType INT, IN p_interestCompoundingFrequency INT,
  IN p_installmentApplicationFrequency INT, IN p_disbursedAmount DECIMAL(18,2), IN p_disbursementDate DATE,
  IN p_firstInstallmentDate DATE, IN p_periodInMonths VARCHAR(20), IN p_interestRate DOUBLE, IN p_expiryDate DATE,
  OUT error VARCHAR(500))
BEGIN
  DECLARE f INT DEFAULT IF(p_installmentApplicationFrequency > 0, p_installmentApplicationFrequency, 1);
  DECLARE fp DATE DEFAULT IF(p_firstInstallmentDate > p_disbursementDate, p_firstInstallmentDate, p_disbursementDate + INTERVAL f MONTH);
  DECLARE n INT DEFAULT FLOOR(CAST(p_periodInMonths AS DECIMAL(12,4)) / f);
  IF p_expiryDate >= fp THEN
    SET n = LEAST(n, FLOOR(TIMESTAMPDIFF(MONTH, fp, p_expiryDate) / f) + 1);
  END IF;
  CALL pr_b_getRepaySch(IF(p_emiCalculationType IN (1033, 1036), 1033, 1031), n, f, f, p_interestCompoundingFrequency,
    p_disbursedAmount, p_disbursementDate, p_firstInstallmentDate, p_firstInstallmentDate, p_periodInMonths, 2, p_interestRate, NULL, NULL, NULL, error);
END$$

-- FD and RD reckoner: interest and maturity amount.
CREATE OR REPLACE PROCEDURE pr_b_RdFdReadyRecknor_V3(IN p_accountTypeCode VARCHAR(10), IN p_Amount DECIMAL(18,2),
  IN p_InterestRate DOUBLE, IN p_Period INT, IN p_PeriodUnit INT, IN p_CalculationMethod INT,
  IN p_PaymentFrequency INT, IN p_CompoundingFrequency INT, OUT p_out_InterestAmount DECIMAL(18,2),
  OUT p_out_MaturityAmount DECIMAL(18,2), OUT error VARCHAR(500))
BEGIN
  DECLARE m DOUBLE DEFAULT fn_PeriodInMonths(p_Period, p_PeriodUnit);
  DECLARE c INT DEFAULT IF(p_CompoundingFrequency > 0, p_CompoundingFrequency, IF(p_PaymentFrequency > 0, p_PaymentFrequency, 3));
  DECLARE q DOUBLE DEFAULT POW(1 + p_InterestRate / 400, 1e0 / 3);
  SET error = '';
  IF p_accountTypeCode = 'rd' THEN
    -- the instalment paid k months before maturity grows to A*q^k, q = (1 + R/400)^(1/3): sum for k = 1..n
    SET p_out_MaturityAmount = ROUND(IF(q = 1, p_Amount * FLOOR(m), p_Amount * q * (POW(q, FLOOR(m)) - 1) / (q - 1)), 2);
    SET p_out_InterestAmount = p_out_MaturityAmount - p_Amount * FLOOR(m);
  ELSEIF p_CalculationMethod > 0 THEN
    SET p_out_InterestAmount = ROUND(p_Amount * (POW(1 + p_InterestRate * c / 1200, m / c) - 1), 2);
    SET p_out_MaturityAmount = p_Amount + p_out_InterestAmount;
  ELSE
    SET p_out_InterestAmount = ROUND(p_Amount * p_InterestRate * m / 1200, 2);
    SET p_out_MaturityAmount = p_Amount + IF(p_PaymentFrequency > 0, 0, p_out_InterestAmount);
  END IF;
END$$

-- The FD or RD schemes whose amount and period limits (compared in months) hold the deposit.
CREATE OR REPLACE PROCEDURE pr_b_GetSchemeByAmountAndPeriod(IN p_DepositAmount DECIMAL(18,2), IN p_DepositPeriod INT,
  IN p_PeriodUnit INT, IN p_DepositDate DATETIME, IN p_ExtraInterestRate DECIMAL(9,4), IN p_isFd INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT DepositSchemeId, schemeName AS SchemeName, InterestRate + IFNULL(p_ExtraInterestRate, 0) AS InterestRate,
         MinAmount, MaxAmount, MinPeriod, MaxPeriod, PeriodUnit
  FROM d_DepositScheme
  WHERE IsFD = p_isFd AND p_DepositAmount BETWEEN MinAmount AND MaxAmount
    AND fn_PeriodInMonths(p_DepositPeriod, p_PeriodUnit)
        BETWEEN fn_PeriodInMonths(MinPeriod, PeriodUnit) AND fn_PeriodInMonths(MaxPeriod, PeriodUnit)
  ORDER BY DepositSchemeId;
END$$

-- FD payment schedule: one row per interest period from the effective date to maturity, then the total; interest
-- runs for the months between the period's dates' places in the schedule.
CREATE OR REPLACE PROCEDURE Pr_x_GenerateFDSchedule(IN p_calculationMethod INT, IN p_periodType INT, IN p_period INT,
  IN p_amount DECIMAL(18,2), IN p_interestRate DOUBLE, IN p_effectiveDate DATE, IN p_transferFrequency INT,
  IN p_paymentFrequency INT, IN p_showRecord INT, OUT p_Out_InterestAmount DECIMAL(18,2), OUT error VARCHAR(500))
BEGIN
  DECLARE maturity DATE DEFAULT fn_AddPeriod(p_effectiveDate, p_period, p_periodType);
  DECLARE f INT DEFAULT IF(p_paymentFrequency > 0, p_paymentFrequency, p_transferFrequency);
  DECLARE k INT DEFAULT 0;
  DECLARE d1 DATE DEFAULT p_effectiveDate;
  DECLARE d2 DATE;
  DECLARE bal DECIMAL(18,2) DEFAULT p_amount;
  DECLARE intr, total DECIMAL(18,2) DEFAULT 0;
  SET error = '';
  DROP TEMPORARY TABLE IF EXISTS t_FDSchedule;
  CREATE TEMPORARY TABLE t_FDSchedule (SrNo INT, FromDate DATE, ToDate DATE, Days INT, Principal DECIMAL(18,2),
    InterestAmount DECIMAL(18,2), CumulativeInterest DECIMAL(18,2), PayoutAmount DECIMAL(18,2));
  WHILE d1 < maturity DO
    SET k = k + 1;
    SET d2 = IF(f > 0, LEAST(p_effectiveDate + INTERVAL k * f MONTH, maturity), maturity);
    SET intr = ROUND(bal * p_interestRate
             * (fn_MonthsBetween(p_effectiveDate, d2) - fn_MonthsBetween(p_effectiveDate, d1)) / 1200, 2);
    SET total = total + intr;
    INSERT INTO t_FDSchedule VALUES (k, d1, d2, DATEDIFF(d2, d1), bal, intr, total,
      IF(p_calculationMethod > 0, IF(d2 = maturity, total, 0), intr));
    IF p_calculationMethod > 0 THEN
      SET bal = bal + intr;
    END IF;
    SET d1 = d2;
  END WHILE;
  SET p_Out_InterestAmount = total;
  IF p_showRecord = 1 THEN
    SELECT * FROM t_FDSchedule ORDER BY SrNo;
    SELECT total AS TotalInterestAmount;
  END IF;
  DROP TEMPORARY TABLE t_FDSchedule;
END$$

DELIMITER ;

-- Deposit schemes (1412/1413 with a profit-share frequency are listed by GetDepositScheme) and loan schemes.
INSERT IGNORE INTO d_DepositScheme (DepositSchemeId, schemeName, ProfitShareFrequency, InterestCalculationMethod,
  ProductPrinciple, AccountTypeCode, IsFD, MinAmount, MaxAmount, MinPeriod, MaxPeriod, PeriodUnit, InterestRate) VALUES
  (4001, 'Fixed Deposit - Cumulative', 3, 1, 1413, 75, 1, 1000, 10000000, 6, 120, 2, 7.5),
  (4002, 'Fixed Deposit - Monthly Interest', 1, 0, 1412, 75, 1, 10000, 10000000, 12, 60, 2, 7.25),
  (4003, 'Fixed Deposit - Short Term', NULL, 0, 1412, 75, 1, 1000, 1000000, 7, 364, 1, 6),
  (4011, 'Recurring Deposit', NULL, 1, NULL, NULL, 0, 100, 100000, 6, 120, 2, 7);
INSERT IGNORE INTO p_scheme (schemeid, name) VALUES (4101, 'Term Loan - Equated Instalments'),
  (4102, 'Term Loan - Equal Principal'), (4103, 'Agriculture Loan - Equal Principal'), (4104, 'Flat Interest Loan'),
  (4105, 'Sale Value Instalment Loan'), (4106, 'Rental Loan');
INSERT IGNORE INTO p_schemedetails (schemeid, calculationtypeid) VALUES
  (4101, 1031), (4102, 1033), (4103, 1036), (4104, 1037), (4105, 1038), (4106, 1039);
