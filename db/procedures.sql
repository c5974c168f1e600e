-- WELNONO stored procedures, called by the program as CALL name(?, ...).
DELIMITER //

CREATE OR REPLACE PROCEDURE SAM_sGetInitVar()
BEGIN
    SELECT Version FROM SAM_tInitVar;
END //

CREATE OR REPLACE PROCEDURE FRW_sGetAdminInfo()
BEGIN
    SELECT BnkID AS ApplicationBankID FROM SAM_tBank;
END //

-- '0' when the user's branch may not be reached through this host.
CREATE OR REPLACE PROCEDURE SAM_SVerifyURL(IN p_UserID VARCHAR(20), IN p_URL VARCHAR(100))
BEGIN
    SELECT CASE WHEN EXISTS (SELECT 1 FROM SAM_tUser u
                             WHERE u.UserID = p_UserID
                               AND NOT EXISTS (SELECT 1 FROM SAM_tBrURL x WHERE x.BrID = u.BrID AND x.URL = p_URL))
                THEN '0' ELSE '1' END AS Authorised;
END //

-- LoginStatus 0: logged in (LoginTime is the previous login); 9: default password; 10: password
-- expired; 1: wrong password, with the message code in ErrorDesc. An unknown user gives no row.
CREATE OR REPLACE PROCEDURE SAM_SVerifyUser(IN p_UserID VARCHAR(20), IN p_Pwd VARCHAR(64), IN p_LoginType VARCHAR(1))
BEGIN
    DECLARE v_Status INT;
    SELECT CASE WHEN Pwd <> p_Pwd THEN 1
                WHEN PwdStatus = 'D' THEN 9
                WHEN PwdExpDt < CURDATE() THEN 10
                ELSE 0 END
      INTO v_Status
      FROM SAM_tUser WHERE UserID = p_UserID;
    SELECT v_Status AS LoginStatus, IF(v_Status = 1, 'V117', '') AS ErrorDesc, u.UserID AS UsedId,
           u.UserGroupId, u.BrID, u.Lang, b.BnkName, DATE_FORMAT(br.BussDt, '%Y-%m-%d') AS BussDt,
           br.BrName, br.BrLCy, b.CmpName, IFNULL(DATE_FORMAT(u.LoginTime, '%d-%m-%Y %H:%i:%s'), '') AS LoginTime
      FROM SAM_tUser u
      JOIN SAM_tBranch br ON br.BrID = u.BrID
      JOIN SAM_tBank b ON b.BnkID = br.BnkID
     WHERE u.UserID = p_UserID;
    IF v_Status = 0 THEN
        UPDATE SAM_tUser SET LoginTime = NOW() WHERE UserID = p_UserID;
    END IF;
END //

CREATE OR REPLACE PROCEDURE SAM_sLogoutUser(IN p_UserID VARCHAR(20))
BEGIN
    UPDATE SAM_tUser SET LogoutTime = NOW() WHERE UserID = p_UserID;
END //

CREATE OR REPLACE PROCEDURE SAM_sAuditInsert(IN p_AccessType VARCHAR(20), IN p_UserId VARCHAR(200), IN p_ResId VARCHAR(100),
                                             IN p_OprnTime VARCHAR(30), IN p_Oprn VARCHAR(200))
BEGIN
    INSERT INTO SAM_tAudit (AccessType, UserId, ResId, OprnTime, Oprn)
    VALUES (p_AccessType, p_UserId, p_ResId, p_OprnTime, p_Oprn);
END //

-- Status '1': changed. '0': the new password is the present one or one in the password history.
-- '2': the old password is wrong.
CREATE OR REPLACE PROCEDURE SAM_sUpdUsrPwd(IN p_UserID VARCHAR(20), IN p_OldPwd VARCHAR(64), IN p_NewPwd VARCHAR(64))
BEGIN
    IF NOT EXISTS (SELECT 1 FROM SAM_tUser WHERE UserID = p_UserID AND Pwd = p_OldPwd) THEN
        SELECT '2' AS Status;
    ELSEIF p_NewPwd = p_OldPwd OR EXISTS (SELECT 1 FROM SAM_tPwdHist WHERE UserID = p_UserID AND Pwd = p_NewPwd) THEN
        SELECT '0' AS Status;
    ELSE
        INSERT INTO SAM_tPwdHist (UserID, Pwd, ChgDt) VALUES (p_UserID, p_OldPwd, NOW());
        UPDATE SAM_tUser SET Pwd = p_NewPwd, PwdStatus = 'A', PwdExpDt = DATE_ADD(CURDATE(), INTERVAL 90 DAY)
         WHERE UserID = p_UserID;
        SELECT '1' AS Status;
    END IF;
END //

-- A customer logs in under the staff user named by p_UserType; the row carries the customer in
-- CusID. LoginStatus 0: logged in; 1: wrong password (ErrorDesc V117). An unknown customer gives
-- no row.
CREATE OR REPLACE PROCEDURE CES_SVerifyUser(IN p_CusID VARCHAR(20), IN p_Pwd VARCHAR(64), IN p_LoginType VARCHAR(1), IN p_UserType VARCHAR(20))
BEGIN
    SELECT IF(c.Pwd = p_Pwd, 0, 1) AS LoginStatus, IF(c.Pwd = p_Pwd, '', 'V117') AS ErrorDesc,
           u.UserID AS UsedId, u.UserGroupId, c.BrID, u.Lang, b.BnkName, DATE_FORMAT(br.BussDt, '%Y-%m-%d') AS BussDt,
           br.BrName, br.BrLCy, b.CmpName, c.CusID
      FROM CES_tUser c
      JOIN SAM_tUser u ON u.UserID = p_UserType
      JOIN SAM_tBranch br ON br.BrID = c.BrID
      JOIN SAM_tBank b ON b.BnkID = br.BnkID
     WHERE c.CusID = p_CusID;
END //

-- A row when the customer's password is p_Pwd ('' while no password is set).
CREATE OR REPLACE PROCEDURE CES_sPassVerifyUser(IN p_CusID VARCHAR(20), IN p_Pwd VARCHAR(64))
BEGIN
    SELECT CusID FROM CES_tUser WHERE CusID = p_CusID AND Pwd = p_Pwd;
END //

-- Sets the customer's password; a row when the customer exists.
CREATE OR REPLACE PROCEDURE CES_sUpdateUserPass(IN p_CusID VARCHAR(20), IN p_Pwd VARCHAR(64))
BEGIN
    UPDATE CES_tUser SET Pwd = p_Pwd WHERE CusID = p_CusID;
    SELECT CusID FROM CES_tUser WHERE CusID = p_CusID;
END //

-- The user's roles: id and name.
CREATE OR REPLACE PROCEDURE SAM_sUserGroups(IN p_UserID VARCHAR(20))
BEGIN
    SELECT g.GrpID, g.GrpName
      FROM SAM_tUserRole r JOIN SAM_tUserGroup g ON g.GrpID = r.GrpID
     WHERE r.UserID = p_UserID
     ORDER BY g.GrpName;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetUsrDefaultGrp(IN p_UserID VARCHAR(20))
BEGIN
    SELECT UserGroupId FROM SAM_tUser WHERE UserID = p_UserID;
END //

-- The messages for the user's branch, oldest first.
CREATE OR REPLACE PROCEDURE SAM_sUserMarquee(IN p_UserID VARCHAR(20))
BEGIN
    SELECT m.Msg
      FROM SAM_tMarquee m
     WHERE m.BrID IS NULL OR m.BrID = (SELECT BrID FROM SAM_tUser WHERE UserID = p_UserID)
     ORDER BY m.MarqueeID;
END //

-- Level 'M': the modules the role may open. Otherwise the menu tree of module p_MdlID: its groups
-- (MnuID first), then their screens (the group's MnuID first, then the screen's). Names are the
-- user's own where the user has set one.
CREATE OR REPLACE PROCEDURE SAM_sFetchMenu(IN p_Lvl VARCHAR(1), IN p_UserID VARCHAR(20), IN p_RoleID VARCHAR(20), IN p_MdlID VARCHAR(10))
BEGIN
    IF p_Lvl = 'M' THEN
        SELECT m.MnuID, COALESCE(pm.Det, m.MnuName) AS MnuName
          FROM SAM_tMenu m
          JOIN SAM_tRoleMenu r ON r.MnuID = m.MnuID AND r.GrpID = p_RoleID
          LEFT JOIN SAM_tPersonalMenu pm ON pm.MenuID = m.MnuID AND pm.UserID = p_UserID
         WHERE m.MnuLevel = 1
         ORDER BY m.MenuSlNo;
    ELSE
        SELECT g.MnuID, COALESCE(pm.Det, g.MnuName) AS MnuName
          FROM SAM_tMenu g
          JOIN SAM_tRoleMenu r ON r.MnuID = g.MnuID AND r.GrpID = p_RoleID
          LEFT JOIN SAM_tPersonalMenu pm ON pm.MenuID = g.MnuID AND pm.UserID = p_UserID
         WHERE g.ParentID = p_MdlID
         ORDER BY g.MenuSlNo;
        SELECT s.ParentID, s.MnuID, COALESCE(pm.Det, s.MnuName) AS MnuName, s.ProgramName, s.ScreenID,
               CONCAT(md.MnuName, ' > ', g.MnuName, ' > ', s.MnuName) AS MenuPath, r.AccessRights, 'N' AS IsChild
          FROM SAM_tMenu s
          JOIN SAM_tRoleMenu r ON r.MnuID = s.MnuID AND r.GrpID = p_RoleID
          JOIN SAM_tMenu g ON g.MnuID = s.ParentID
          JOIN SAM_tRoleMenu rg ON rg.MnuID = g.MnuID AND rg.GrpID = p_RoleID
          JOIN SAM_tMenu md ON md.MnuID = g.ParentID
          LEFT JOIN SAM_tPersonalMenu pm ON pm.MenuID = s.MnuID AND pm.UserID = p_UserID
         WHERE g.ParentID = p_MdlID
         ORDER BY g.MenuSlNo, s.MenuSlNo;
    END IF;
END //

-- The screen with this GetIt acronym, when the role may open it.
CREATE OR REPLACE PROCEDURE SAM_sGetMenuPage(IN p_Acronym VARCHAR(20), IN p_UserID VARCHAR(20), IN p_RoleID VARCHAR(20))
BEGIN
    SELECT s.ProgramName, s.MnuLevel AS Hlevel, s.MnuID, COALESCE(pm.Det, s.MnuName) AS MnuName, s.MenuSlNo, s.HelpPath,
           r.AccessRights, s.ScreenID, CONCAT(md.MnuName, ' > ', g.MnuName, ' > ', s.MnuName) AS MenuPath, 'N' AS IsChild
      FROM SAM_tMenu s
      JOIN SAM_tRoleMenu r ON r.MnuID = s.MnuID AND r.GrpID = p_RoleID
      JOIN SAM_tMenu g ON g.MnuID = s.ParentID
      JOIN SAM_tMenu md ON md.MnuID = g.ParentID
      LEFT JOIN SAM_tPersonalMenu pm ON pm.MenuID = s.MnuID AND pm.UserID = p_UserID
     WHERE s.Acronym = p_Acronym;
END //

-- The query text or procedure of a list purpose (column 0) and its kind (column 2).
CREATE OR REPLACE PROCEDURE FRW_SSELQUERY(IN p_Purpose VARCHAR(30))
BEGIN
    SELECT Query, Purpose, QryType FROM FRW_tSelQuery WHERE Purpose = p_Purpose;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetMenuName(IN p_MenuID VARCHAR(10))
BEGIN
    SELECT MnuName FROM SAM_tMenu WHERE MnuID = p_MenuID;
END //

CREATE OR REPLACE PROCEDURE SAM_sPersonalMenuSelect(IN p_MenuID VARCHAR(10), IN p_UserID VARCHAR(20))
BEGIN
    SELECT Det AS UserDefnMenuName FROM SAM_tPersonalMenu WHERE MenuID = p_MenuID AND UserID = p_UserID;
END //

-- p_Xml holds one Table1 row: UserID, MenuID, Det, CrtdDt, CrtdBy.
CREATE OR REPLACE PROCEDURE SAM_sPersonalMenuInsert(IN p_Xml TEXT)
BEGIN
    INSERT INTO SAM_tPersonalMenu (UserID, MenuID, Det, CrtdDt, CrtdBy)
    VALUES (ExtractValue(p_Xml, '//Table1/UserID'), ExtractValue(p_Xml, '//Table1/MenuID'), ExtractValue(p_Xml, '//Table1/Det'),
            ExtractValue(p_Xml, '//Table1/CrtdDt'), ExtractValue(p_Xml, '//Table1/CrtdBy'));
END //

CREATE OR REPLACE PROCEDURE SAM_sPersonalMenuUpdate(IN p_Xml TEXT)
BEGIN
    UPDATE SAM_tPersonalMenu
       SET Det = ExtractValue(p_Xml, '//Table1/Det'), CrtdDt = ExtractValue(p_Xml, '//Table1/CrtdDt'),
           CrtdBy = ExtractValue(p_Xml, '//Table1/CrtdBy')
     WHERE UserID = ExtractValue(p_Xml, '//Table1/UserID') AND MenuID = ExtractValue(p_Xml, '//Table1/MenuID');
END //

CREATE OR REPLACE PROCEDURE SAM_sPersonalMenuDelete(IN p_MenuID VARCHAR(10), IN p_UserID VARCHAR(20))
BEGIN
    DELETE FROM SAM_tPersonalMenu WHERE MenuID = p_MenuID AND UserID = p_UserID;
END //

-- The branch of a user who logs in through the directory.
CREATE OR REPLACE PROCEDURE SAM_sGetBrIDForADSUsr(IN p_UserID VARCHAR(20))
BEGIN
    SELECT BrID FROM SAM_tUser WHERE UserID = p_UserID;
END //

-- Look-up list of the branches whose name holds the text (TTSelector.aspx?VN=SAM_sSelBranch:<text>).
CREATE OR REPLACE PROCEDURE SAM_sSelBranch(IN p_BrName VARCHAR(100))
BEGIN
    SELECT BrID, BrName FROM SAM_tBranch WHERE BrName LIKE CONCAT('%', p_BrName, '%') ORDER BY BrID;
END //

DELIMITER ;

-- End-of-day tasks
DELIMITER //

CREATE OR REPLACE PROCEDURE SAM_sTaskStatusInsert(IN p_TaskID VARCHAR(20), IN p_TaskName VARCHAR(100), IN p_TaskLevel VARCHAR(10),
                                                  IN p_ParamNames VARCHAR(500), IN p_ParamValues VARCHAR(500), IN p_RecordCount INT,
                                                  IN p_FailedCount INT, IN p_BusnsDt VARCHAR(30), IN p_Status VARCHAR(500),
                                                  IN p_ErrMsg VARCHAR(500), IN p_UserID VARCHAR(20))
BEGIN
    INSERT INTO SAM_tTaskStatus (TaskID, TaskName, TaskLevel, ParamNames, ParamValues, RecordCount, FailedCount, BusnsDt, Status, ErrMsg, UserID)
    VALUES (p_TaskID, p_TaskName, p_TaskLevel, p_ParamNames, p_ParamValues, p_RecordCount, p_FailedCount, p_BusnsDt, p_Status, p_ErrMsg, p_UserID);
END //

CREATE OR REPLACE PROCEDURE SAM_sAuditSelect()
BEGIN
    SELECT AccessType, UserId, ResId, OprnTime, Oprn FROM SAM_tAudit ORDER BY AuditID;
END //

CREATE OR REPLACE PROCEDURE SAM_sAuditDelete()
BEGIN
    DELETE FROM SAM_tAudit;
END //

DELIMITER ;
