-- Stand-in for the SQL Server objects of AppGlobal.svc: system messages, account basic details, menus, module name, e-mail config.

CREATE TABLE IF NOT EXISTS hd_SysMessage (
  MessageCode VARCHAR(20) PRIMARY KEY,
  MessageText VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS hd_Module (
  ModuleId INT PRIMARY KEY,
  ModuleName VARCHAR(100)
);

ALTER TABLE hd_Login ADD COLUMN IF NOT EXISTS ModuleId INT NULL;

DELIMITER $$

-- AppGlobal.GetSysMessages
CREATE OR REPLACE PROCEDURE pr_hd_GetSysMessages(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT MessageCode, MessageText FROM hd_SysMessage ORDER BY MessageCode;
END$$

-- AppGlobal.GetAccountBasicDetails (branch connection)
CREATE OR REPLACE PROCEDURE pr_hd_GetAccountBasicDetails(IN p_accountId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT a.AccountId, a.AccountNumberForDisplay, h.HeadName, c.ClientName, a.Balance
  FROM b_Account a
  JOIN g_AccountHead h ON h.AccountHeadId = a.AccountHeadId
  LEFT JOIN g_GlobalClient c ON c.ClientId = a.GlobalClientId
  WHERE a.AccountId = p_accountId;
END$$

-- AppGlobal.GetMenus: the child menus of a menu that an account type may use
CREATE OR REPLACE PROCEDURE pr_hd_GetMenus(IN p_menuId INT, IN p_accountTypeCode INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT m.MenuId, m.ParentMenuId, m.MenuName, m.PageUrl, m.SortOrder
  FROM hd_Menu m
  JOIN hd_MenuAccountType t ON t.MenuId = m.MenuId
  WHERE m.ParentMenuId = p_menuId AND t.AccountTypeCode = p_accountTypeCode
  ORDER BY m.SortOrder, m.MenuId;
END$$

-- AppGlobal.GetMenusByLoginUser: the child menus of a menu that the accounts of a login may use
CREATE OR REPLACE PROCEDURE pr_hd_GetMenusByLoginUser(IN p_menuId INT, IN p_loginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT m.MenuId, m.ParentMenuId, m.MenuName, m.PageUrl, m.SortOrder
  FROM hd_Menu m
  WHERE m.ParentMenuId = p_menuId
    AND EXISTS (SELECT 1 FROM hd_LoginAccount la
                JOIN b_Account a ON a.AccountId = la.AccountId AND a.orgelementid = la.OrgElementId
                JOIN g_AccountHead h ON h.AccountHeadId = a.AccountHeadId
                JOIN hd_MenuAccountType t ON t.AccountTypeCode = h.AccountTypeCode
                WHERE la.LoginId = p_loginId AND t.MenuId = m.MenuId)
  ORDER BY m.SortOrder, m.MenuId;
END$$

-- AppGlobal.GetModuleName
CREATE OR REPLACE PROCEDURE pr_hd_GetModuleName(IN p_loginId INT, OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT md.ModuleName FROM hd_Login l JOIN hd_Module md ON md.ModuleId = l.ModuleId WHERE l.LoginId = p_loginId;
END$$

-- AppGlobal.GetClientEmailConfig
CREATE OR REPLACE PROCEDURE pr_hd_GetClientEmailConfig(OUT error VARCHAR(500))
BEGIN
  SET error = '';
  SELECT * FROM hd_emailconfig ORDER BY EmailConfigId LIMIT 1;
END$$

DELIMITER ;

INSERT IGNORE INTO hd_SysMessage (MessageCode, MessageText) VALUES
  ('MSG001', 'Your request has been submitted.'),
  ('MSG002', 'Your session has expired. Please sign in again.'),
  ('MSG003', 'Your Account is not active please contact to branch.');
INSERT IGNORE INTO hd_Module (ModuleId, ModuleName) VALUES (1, 'Help Desk'), (2, 'Internet Banking');
