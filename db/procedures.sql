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

DELIMITER ;
