-- Stand-in stored procedures (MariaDB) for the SQL Server procedures that the services call.
-- Conventions: parameter names are the caller's dictionary keys without "@"; OUT error is '' on success or the
-- message of a refused request; rows come back with plain SELECTs in the order and names the caller reads.
DELIMITER $$

-- AppGlobal.GetConnectionString: the connectionStrings name of an org element's database.
CREATE OR REPLACE PROCEDURE pr_hd_GetConnectionStringName(IN p_orgElementId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT ConnectionStringName FROM g_OrgElement WHERE OrgElementId = p_orgElementId;
END$$

-- A period in units (1 = days, 2 = months, 3 = years) counted in months, a day being 12/365 of a month.
CREATE OR REPLACE FUNCTION fn_PeriodInMonths(p DOUBLE, unit INT) RETURNS DOUBLE DETERMINISTIC
  RETURN CASE unit WHEN 1 THEN p * 12 / 365 WHEN 3 THEN p * 12 ELSE p END$$

-- The date a period in units (1 = days, 2 = months, 3 = years) after d.
CREATE OR REPLACE FUNCTION fn_AddPeriod(d DATETIME, p INT, unit INT) RETURNS DATETIME DETERMINISTIC
  RETURN CASE unit WHEN 1 THEN d + INTERVAL p DAY WHEN 3 THEN d + INTERVAL p YEAR ELSE d + INTERVAL p MONTH END$$

DELIMITER ;
