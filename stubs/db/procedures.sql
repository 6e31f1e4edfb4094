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

DELIMITER ;
