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

DELIMITER ;
