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

-- business options
-- The settlement options of an operation at a branch and on a menu.
CREATE OR REPLACE PROCEDURE SAM_sSelOprsSetlmntOptns(IN p_OprID VARCHAR(10), IN p_BrID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT o.SetlmntID, o.SetlmntName, o.GLHeadIdCD, o.GLHeadID, o.GLHeadGrp, o.AutoCr, o.IDHID, o.VchType
      FROM SAM_tOprSetlmnt s JOIN SAM_tSetlmntOptn o ON o.SetlmntID = s.SetlmntID
     WHERE s.OprID = p_OprID AND (s.BrID IS NULL OR s.BrID = p_BrID) AND (s.MnuID IS NULL OR s.MnuID = p_MnuID)
     ORDER BY o.SetlmntID;
END //

-- One option of the operation on the menu, with the columns of SAM_sSelOprsSetlmntOptns.
CREATE OR REPLACE PROCEDURE SAM_sSelOptionName(IN p_SetlmntID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT o.SetlmntID, o.SetlmntName, o.GLHeadIdCD, o.GLHeadID, o.GLHeadGrp, o.AutoCr, o.IDHID, o.VchType
      FROM SAM_tOprSetlmnt s JOIN SAM_tSetlmntOptn o ON o.SetlmntID = s.SetlmntID
     WHERE s.OprID = p_OprID AND s.SetlmntID = p_SetlmntID AND (s.MnuID IS NULL OR s.MnuID = p_MnuID)
     LIMIT 1;
END //

-- 'Y' when the option of the operation is open for entry on the menu, else 'N'.
CREATE OR REPLACE PROCEDURE SAM_sSelEntryAllowed(IN p_OprID VARCHAR(10), IN p_MnuID VARCHAR(10), IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT IF(EXISTS (SELECT 1 FROM SAM_tOptnEntry WHERE OprID = p_OprID AND MnuID = p_MnuID AND SetlmntID = p_SetlmntID),
              'Y', 'N') AS EntryAllowed;
END //

-- A row when the screen's own fields stand for the option.
CREATE OR REPLACE PROCEDURE SAM_sSelOptnFrmUIMap(IN p_MnuID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT SetlmntID FROM SAM_tOprSetlmnt
     WHERE OprID = p_OprID AND SetlmntID = p_SetlmntID AND (MnuID IS NULL OR MnuID = p_MnuID) AND UIMap = 'Y';
END //

-- The general-ledger heads of the operation, in order, with the general-ledger head each posts to;
-- they are the same for each of its options (p_SetlmntID '' for all).
CREATE OR REPLACE PROCEDURE SAM_sSelOprsOptions(IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT h.GLHeadName, h.OptnTypeID, h.MainHead, h.WaiveAllowed, h.`Default`, h.GLHeadName AS OptnType, g.GLHeadID, g.GLHeadIdCD, g.VchType
      FROM SAM_tOprHead h LEFT JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
     WHERE h.OprID = p_OprID
       AND (IFNULL(p_SetlmntID, '') = '' OR EXISTS (SELECT 1 FROM SAM_tOprSetlmnt s WHERE s.OprID = p_OprID AND s.SetlmntID = p_SetlmntID))
     ORDER BY h.SlNo;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetGridXML(IN p_OprID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT XMLDet1, XMLDet2, XMLDet3, XMLID FROM SAM_tGridXML WHERE OprID = p_OprID AND MnuID = p_MnuID;
END //

-- 'Y' when the operation posts, on the menu, to a write-off account, else 'N'.
CREATE OR REPLACE PROCEDURE SAM_sSelWOAcct(IN p_OprID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT IF(EXISTS (SELECT 1 FROM SAM_tWOAcct WHERE OprID = p_OprID AND MnuID = p_MnuID), 'Y', 'N') AS WOAcct;
END //

-- The charges taken with the option of the operation, the amount each is worked on (Amt) and the
-- account it is credited to (PrdID, AcctID).
CREATE OR REPLACE PROCEDURE SAM_sGetChrgs(IN p_MnuID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10), IN p_BrID VARCHAR(10),
                                          IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_BusnsDt VARCHAR(10))
BEGIN
    SELECT c.PrdChrgID, c.Amt, c.Yrs, c.Mnths, c.Days, c.CalcDays, c.IsAdjChrg, c.AllowSingleTime, c.ChrgBOID,
           o.OprName AS OprtnName, c.ChrgPrdID AS PrdID, c.ChrgAcctID AS AcctID
      FROM SAM_tOprChrg c JOIN SAM_tOprtn o ON o.OprID = c.ChrgBOID
     WHERE c.OprID = p_OprID AND c.SetlmntID = p_SetlmntID
     ORDER BY c.PrdChrgID;
END //

-- SAM_sGetChrgs, where a percentage charge is worked on the transaction amount.
CREATE OR REPLACE PROCEDURE SAM_sGetChrgs1(IN p_MnuID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10), IN p_BrID VARCHAR(10),
                                           IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_BusnsDt VARCHAR(10), IN p_TxnAmount DECIMAL(18,2))
BEGIN
    SELECT c.PrdChrgID, IF(c.Pct > 0, p_TxnAmount, c.Amt) AS Amt, c.Yrs, c.Mnths, c.Days, c.CalcDays, c.IsAdjChrg,
           c.AllowSingleTime, c.ChrgBOID, o.OprName AS OprtnName, c.ChrgPrdID AS PrdID, c.ChrgAcctID AS AcctID
      FROM SAM_tOprChrg c JOIN SAM_tOprtn o ON o.OprID = c.ChrgBOID
     WHERE c.OprID = p_OprID AND c.SetlmntID = p_SetlmntID
     ORDER BY c.PrdChrgID;
END //

-- One charge worked on an amount: the percentage of it for a percentage charge, else the amount.
CREATE OR REPLACE PROCEDURE SAM_sChrgRoutine(IN p_PrdID VARCHAR(10), IN p_PrdChrgID VARCHAR(10), IN p_Amt DECIMAL(18,2), IN p_Yrs INT,
                                             IN p_Mnths INT, IN p_Days INT, IN p_CalcDays INT, IN p_BrID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT IF(Pct > 0, ROUND(p_Amt * Pct / 100, 2), p_Amt) AS ChrgAmt, OptnTypeID
      FROM SAM_tOprChrg WHERE PrdChrgID = p_PrdChrgID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelPrdBalnType(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT BalnType FROM SAM_tPrdType WHERE PrdID = p_PrdID;
END //

-- The product of the operation and its type; p_PrdID, when given, must be that product.
CREATE OR REPLACE PROCEDURE SAM_sSelOprtnPrdID(IN p_OprID VARCHAR(10), IN p_PrdID VARCHAR(10))
BEGIN
    SELECT o.PrdID, p.PrdType
      FROM SAM_tOprtn o JOIN SAM_tPrdType p ON p.PrdID = o.PrdID
     WHERE o.OprID = p_OprID AND (IFNULL(p_PrdID, '') = '' OR o.PrdID = p_PrdID);
END //

-- Where the IDH entry stands; p_AcctID, when given, must be its account.
CREATE OR REPLACE PROCEDURE SAM_sSelIDHParam(IN p_AcctID VARCHAR(20), IN p_IDHPK VARCHAR(20))
BEGIN
    SELECT HdrPK, InsGrpID, InsGrpSlNo FROM IDH_tParam
     WHERE IDHPK = p_IDHPK AND (IFNULL(p_AcctID, '') = '' OR AcctID = p_AcctID);
END //

-- The legs of an IDH entry of the operation, one per general-ledger head, with its option's fields.
CREATE OR REPLACE PROCEDURE SAM_sSelIDHDetails(IN p_MnuID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_HdrPK VARCHAR(20),
                                               IN p_InsGrpID VARCHAR(20), IN p_InsGrpSlNo INT, IN p_AcctID VARCHAR(20))
BEGIN
    SELECT e.GLHeadName, e.TxnAmt, e.TxnBrID, e.LSASRefNo AS TXTLSASRefNo, e.TxnPrdID, e.TxnAcctNo, e.AOprtnID, e.TxnJVNo,
           e.InstrSlNo AS instrslno, e.InstrNo, IFNULL(e.InstrDt, '') AS InstrDt, e.DrawnBnk, e.DrawnBr, o.GLHeadIdCD,
           o.GLHeadID AS GLHead, IFNULL(e.ValueDt, '') AS ValueDt, IFNULL(e.AvailDt, '') AS AvailDt, e.Narration,
           e.SetlmntID AS SetGLHeadID, e.PKID AS PK_ID, o.IDHID, o.AutoCr, o.GLHeadGrp, o.VchType, e.InsGrpSlNo, e.TokenNo, e.TmpVch
      FROM IDH_tEntry e JOIN SAM_tSetlmntOptn o ON o.SetlmntID = e.SetlmntID
      LEFT JOIN SAM_tOprHead h ON h.OprID = e.OprID AND h.GLHeadName = e.GLHeadName
     WHERE e.HdrPK = p_HdrPK AND e.InsGrpID = p_InsGrpID AND e.InsGrpSlNo = p_InsGrpSlNo AND e.OprID = p_OprID
     ORDER BY h.SlNo;
END //

-- The approval levels the screen's operation needs at the branch.
CREATE OR REPLACE PROCEDURE SAM_sSelApprvLvl(IN p_ScrID VARCHAR(20), IN p_OprID VARCHAR(10), IN p_BrID VARCHAR(10))
BEGIN
    SELECT ApprvLvl, GrpID FROM SAM_tApprvLvl
     WHERE ScrID = p_ScrID AND OprID = p_OprID AND BrID = p_BrID
     ORDER BY ApprvLvl;
END //

DELIMITER ;

-- instrument ledger posting
DELIMITER //

-- Screen framework, query view and business look-ups
DELIMITER //

-- The number of approvals the entries of a menu need; 0 when they need none.
CREATE OR REPLACE PROCEDURE FRW_sChkApprv(IN p_MnuID VARCHAR(10))
BEGIN
    SELECT COALESCE((SELECT ApprvLvl FROM FRW_tApprvLvl WHERE MnuID = p_MnuID), 0) AS ApprvLvl;
END //

CREATE OR REPLACE PROCEDURE FRW_sUnAuthFetch(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10))
BEGIN
    SELECT XmlStr, PKID FROM FRW_tUnAuth WHERE MnuID = p_MnuID AND ScrMVal = p_ScrMVal AND OprBrID = p_OprBrID;
END //

CREATE OR REPLACE PROCEDURE FRW_sUnAuthGet(IN p_PKID VARCHAR(20))
BEGIN
    SELECT XmlStr, PKID FROM FRW_tUnAuth WHERE PKID = p_PKID;
END //

-- Removes a screen's waiting entries for a key at a branch; the number removed.
CREATE OR REPLACE PROCEDURE FRW_sUnAuthDelRecs(IN p_ScrID VARCHAR(20), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10))
BEGIN
    DELETE FROM FRW_tUnAuth WHERE ScrID = p_ScrID AND ScrMVal = p_ScrMVal AND OprBrID = p_OprBrID;
    SELECT ROW_COUNT() AS Deleted;
END //

CREATE OR REPLACE PROCEDURE FRW_sGetUnAuthId(IN p_ScrID VARCHAR(20), IN p_ScrMVal VARCHAR(100))
BEGIN
    SELECT PKID FROM FRW_tUnAuth WHERE ScrID = p_ScrID AND ScrMVal = p_ScrMVal;
END //

-- The approvals still pending for a ledger transaction; p_Xml holds its HeaderDetail row (ScrID,
-- BrID, InsGrpID, ...).
CREATE OR REPLACE PROCEDURE SAM_sSelPenApprvLvl(IN p_Xml TEXT)
BEGIN
    SELECT COALESCE(MAX(PendLvl), 0) AS PendLvl FROM FRW_tUnAuth
     WHERE ScrID = ExtractValue(p_Xml, '//HeaderDetail/ScrID') AND ScrMVal = ExtractValue(p_Xml, '//HeaderDetail/InsGrpID')
       AND OprBrID = ExtractValue(p_Xml, '//HeaderDetail/BrID');
END //

-- The approvals still pending for the entry p_MainVal of a menu at a branch.
CREATE OR REPLACE PROCEDURE SAM_sSelPenApprvLvlEnt(IN p_MnuID VARCHAR(10), IN p_MainVal VARCHAR(100), IN p_OprBrID VARCHAR(10))
BEGIN
    SELECT COALESCE(MAX(PendLvl), 0) AS PendLvl FROM FRW_tUnAuth
     WHERE MnuID = p_MnuID AND ScrMVal = p_MainVal AND OprBrID = p_OprBrID;
END //

-- Keeps a draft; its id.
CREATE OR REPLACE PROCEDURE FRW_sDraftInsert(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10), IN p_ScrID VARCHAR(20),
                                             IN p_Xml LONGTEXT, IN p_UserID VARCHAR(20), IN p_LogDt VARCHAR(30))
BEGIN
    INSERT INTO FRW_tDraft (MnuID, ScrID, ScrMVal, OprBrID, XmlStr, CrtdBy, CrtdDt)
    VALUES (p_MnuID, p_ScrID, p_ScrMVal, p_OprBrID, p_Xml, p_UserID, p_LogDt);
    SELECT LAST_INSERT_ID() AS PKID;
END //

CREATE OR REPLACE PROCEDURE FRW_sDraftGet(IN p_PKID VARCHAR(20))
BEGIN
    SELECT XmlStr, PKID FROM FRW_tDraft WHERE PKID = p_PKID;
END //

CREATE OR REPLACE PROCEDURE FRW_sDraftDelete(IN p_PKID VARCHAR(20))
BEGIN
    DELETE FROM FRW_tDraft WHERE PKID = p_PKID;
    SELECT ROW_COUNT() AS Deleted;
END //

-- The next number of a series (Value, ClientVal with the series' prefix and suffix, ErrMsg); 1 for a new series.
CREATE OR REPLACE PROCEDURE FRW_sSeqGetNext(IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10))
BEGIN
    SELECT COALESCE(MAX(LastValue), 0) + 1 AS Value,
           CONCAT(COALESCE(MAX(Prefix), ''), COALESCE(MAX(LastValue), 0) + 1, COALESCE(MAX(Suffix), '')) AS ClientVal, '' AS ErrMsg
      FROM FRW_tSeq WHERE Purpose = p_Purpose AND BrID = p_BrID;
END //

-- The series of a purpose at a branch: its last number (no row when it is not set up).
CREATE OR REPLACE PROCEDURE FRW_sSeqGetCurrent(IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10))
BEGIN
    SELECT LastValue AS Value FROM FRW_tSeq WHERE Purpose = p_Purpose AND BrID = p_BrID;
END //

-- Sets up a series; the number of series set up (0 when it was there).
CREATE OR REPLACE PROCEDURE FRW_sSeqInit(IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10), IN p_Last INT, IN p_Prefix VARCHAR(10), IN p_Suffix VARCHAR(10))
BEGIN
    INSERT IGNORE INTO FRW_tSeq (Purpose, BrID, LastValue, Prefix, Suffix) VALUES (p_Purpose, p_BrID, p_Last, p_Prefix, p_Suffix);
    SELECT ROW_COUNT() AS Done;
END //

-- Whether a transaction needs approval: the number of approval levels of its screen, operation
-- and branch (the HeaderDetail row of the approval XML); 0 when it is approved at once.
CREATE OR REPLACE PROCEDURE FRW_sChkApprvTXN(IN p_Xml LONGTEXT)
BEGIN
    SELECT COUNT(*) AS ApprvLvl FROM SAM_tApprvLvl
     WHERE ScrID = ExtractValue(p_Xml, '/descendant::HeaderDetail[1]/ScrID')
       AND OprID = ExtractValue(p_Xml, '/descendant::HeaderDetail[1]/OprtnID')
       AND BrID = ExtractValue(p_Xml, '/descendant::HeaderDetail[1]/BrID');
END //

CREATE OR REPLACE PROCEDURE SAM_sSelOprtnType(IN p_OprID VARCHAR(10))
BEGIN
    SELECT OprType FROM SAM_tOprType WHERE OprID = p_OprID;
END //

-- 'Y' when the operation is a cash exchange (it writes no voucher).
CREATE OR REPLACE PROCEDURE SAM_sGetCshExBOID(IN p_OprID VARCHAR(10))
BEGIN
    SELECT IFNULL(MAX(CshEx), 'N') AS CshEx FROM SAM_tOprType WHERE OprID = p_OprID;
END //

-- The category of a product and the ledger its accounts stand in.
CREATE OR REPLACE PROCEDURE SAM_sGetPrdCatgy(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT PrdType AS PrdCatgy, PrdType AS Ldgr FROM SAM_tPrdType WHERE PrdID = p_PrdID;
END //

-- 'Y' when the operation's product stands in the inter-branch (IBT) ledger.
CREATE OR REPLACE PROCEDURE SAM_sIsIBTLedger(IN p_OprID VARCHAR(10))
BEGIN
    SELECT IF(EXISTS (SELECT 1 FROM SAM_tOprtn o JOIN SAM_tPrdType p ON p.PrdID = o.PrdID
                       WHERE o.OprID = p_OprID AND p.PrdType = 'IBT'), 'Y', 'N') AS IsIBT;
END //

-- Reads the HeaderLdgr and DetailLdgr rows of a ledger XML (attributes, at any depth) into the
-- session's tmp_LdgrHdr and tmp_LdgrDet; a detail line belongs to the header of its TxnID.
CREATE OR REPLACE PROCEDURE SAM_sLdgrRead(IN p_Xml LONGTEXT)
BEGIN
    DECLARE n, i INT;
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrHdr;
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrDet;
    CREATE TEMPORARY TABLE tmp_LdgrHdr (SlNo INT, InsGrpID VARCHAR(20), TxnID VARCHAR(20), Ldgr VARCHAR(10), BrID VARCHAR(10),
        PrdID VARCHAR(10), AcctID VARCHAR(20), OprBrID VARCHAR(10), OprID VARCHAR(10), OprType VARCHAR(10), BusnsDt VARCHAR(30),
        CyID VARCHAR(5), JVNo VARCHAR(20), FASTxnID VARCHAR(20), Approve CHAR(1), CrtdBy VARCHAR(20), CrtdDt VARCHAR(30));
    CREATE TEMPORARY TABLE tmp_LdgrDet (SlNo INT, TxnID VARCHAR(20), Ldgr VARCHAR(10), OptnTypeID VARCHAR(10), TxnType CHAR(1), Amount DECIMAL(18,2),
        SetlmntID VARCHAR(10), ContraOprtnID VARCHAR(10), TxnBrID VARCHAR(10), TxnPrdID VARCHAR(10), TxnACNo VARCHAR(20),
        ValueDt VARCHAR(30), Narration VARCHAR(200));
    SET n = ExtractValue(p_Xml, 'count(//HeaderLdgr[@TxnID])'), i = 1;
    WHILE i <= n DO
        INSERT INTO tmp_LdgrHdr VALUES (i,
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@InsGrpID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@TxnID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@Ldgr')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@BrID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@PrdID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@AcctID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@OprBrID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@OprID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@OprType')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@BusnsDt')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@CyFK')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@JVNo')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@FASTxnID')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@Approve')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@CrtdBy')),
            ExtractValue(p_Xml, CONCAT('/descendant::HeaderLdgr[@TxnID][', i, ']/@CrtdDt')));
        SET i = i + 1;
    END WHILE;
    SET n = ExtractValue(p_Xml, 'count(//DetailLdgr[@TxnID])'), i = 1;
    WHILE i <= n DO
        INSERT INTO tmp_LdgrDet VALUES (i,
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@TxnID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@Ldgr')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@OptnTypeID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@TxnType')),
            CAST(IFNULL(NULLIF(ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@Amount')), ''), '0') AS DECIMAL(18,2)),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@SetlmntID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@ContraOprtnID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@TxnBrID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@TxnPrdID')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@TxnACNo')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@ValueDt')),
            ExtractValue(p_Xml, CONCAT('/descendant::DetailLdgr[@TxnID][', i, ']/@Narration')));
        SET i = i + 1;
    END WHILE;
END //

-- The record version of each account of a ledger XML, one result per header.
CREATE OR REPLACE PROCEDURE SAM_sGetAcctRVER(IN p_Xml LONGTEXT, IN p_Purp VARCHAR(10))
BEGIN
    DECLARE n, i INT;
    CALL SAM_sLdgrRead(p_Xml);
    SELECT COUNT(*) INTO n FROM tmp_LdgrHdr;
    SET i = 1;
    WHILE i <= n DO
        SELECT h.TxnID, a.BrID, a.PrdID, a.AcctID, a.RVersion
          FROM tmp_LdgrHdr h JOIN SAM_tInstAcct a ON a.BrID = h.BrID AND a.PrdID = h.PrdID AND a.AcctID = h.AcctID
         WHERE h.SlNo = i;
        SET i = i + 1;
    END WHILE;
END //

-- Business rule BR001: the entries of the ledger XML read into tmp_LdgrHdr/tmp_LdgrDet take an
-- account that may not go below zero below its balance (kept on the side of its product's
-- BalnType: credits raise a credit-side balance, debits a debit-side one). One row per account that breaks it.
CREATE OR REPLACE PROCEDURE SAM_sLdgrBalnBreach()
BEGIN
    SELECT 'BR001' AS MsgID, a.BrID, a.PrdID, a.AcctID
      FROM (SELECT h.BrID, h.PrdID, h.AcctID, SUM(IF(d.TxnType = 'C', d.Amount, -d.Amount)) AS Net
              FROM tmp_LdgrHdr h JOIN tmp_LdgrDet d ON d.TxnID = h.TxnID AND d.Ldgr = h.Ldgr
             GROUP BY h.BrID, h.PrdID, h.AcctID) t
      JOIN SAM_tInstAcct a ON a.BrID = t.BrID AND a.PrdID = t.PrdID AND a.AcctID = t.AcctID
      LEFT JOIN SAM_tPrdType p ON p.PrdID = a.PrdID
     WHERE a.AllowNeg = 'N' AND a.Baln + t.Net * IF(p.BalnType = 'D', -1, 1) < 0;
END //

-- The business rule check of FnBrValidation for BR001, on the operation's XML.
CREATE OR REPLACE PROCEDURE SAM_sBRChkBaln(IN p_Xml LONGTEXT)
BEGIN
    CALL SAM_sLdgrRead(p_Xml);
    CALL SAM_sLdgrBalnBreach();
END //

CREATE OR REPLACE PROCEDURE SAM_sSelBusRules(IN p_OprID VARCHAR(10), IN p_OprTag VARCHAR(10))
BEGIN
    SELECT RuleSP FROM SAM_tBusRule WHERE OprID = p_OprID AND (OprTag IS NULL OR OprTag = p_OprTag);
END //

-- Moves the balances of the approved entries of tmp_LdgrHdr/tmp_LdgrDet by p_Sign (1 to post,
-- -1 to take out) and raises their accounts' record versions.
CREATE OR REPLACE PROCEDURE SAM_sLdgrBaln(IN p_Sign INT)
BEGIN
    UPDATE SAM_tInstAcct a
      JOIN (SELECT h.BrID, h.PrdID, h.AcctID, SUM(IF(d.TxnType = 'C', d.Amount, -d.Amount)) AS Net
              FROM tmp_LdgrHdr h JOIN tmp_LdgrDet d ON d.TxnID = h.TxnID AND d.Ldgr = h.Ldgr
             WHERE h.Approve = 'Y'
             GROUP BY h.BrID, h.PrdID, h.AcctID) t ON a.BrID = t.BrID AND a.PrdID = t.PrdID AND a.AcctID = t.AcctID
      LEFT JOIN SAM_tPrdType p ON p.PrdID = a.PrdID
       SET a.Baln = a.Baln + p_Sign * t.Net * IF(p.BalnType = 'D', -1, 1), a.RVersion = a.RVersion + 1;
END //

-- Posts the entries of a ledger XML after taking out those of the delete XML (by group, ledger and
-- transaction); an entry already posted under the same keys is replaced. Status '-1', or '0' and the code of the business rule broken (BR001) when
-- p_AllowOverride is 0; nothing is written then.
CREATE OR REPLACE PROCEDURE SAM_sInstLdgrPost(IN p_Xml LONGTEXT, IN p_DelXml LONGTEXT, IN p_AllowOverride INT)
proc: BEGIN
    DECLARE v_Breach VARCHAR(10);
    CALL SAM_sLdgrRead(p_DelXml);
    DELETE FROM tmp_LdgrDet;
    INSERT INTO tmp_LdgrDet (TxnID, Ldgr, TxnType, Amount)
    SELECT d.TxnID, d.Ldgr, d.TxnType, d.Amount FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.OprBrID = d.OprBrID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    UPDATE tmp_LdgrHdr h JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.OprBrID = h.OprBrID AND s.Ldgr = h.Ldgr AND s.TxnID = h.TxnID
       SET h.BrID = s.BrID, h.PrdID = s.PrdID, h.AcctID = s.AcctID, h.Approve = s.Approve;
    CALL SAM_sLdgrBaln(-1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.OprBrID = d.OprBrID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.OprBrID = s.OprBrID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;

    CALL SAM_sLdgrRead(p_Xml);
    IF p_AllowOverride = 0 THEN
        SELECT MIN('BR001') INTO v_Breach
          FROM (SELECT h.BrID, h.PrdID, h.AcctID, SUM(IF(d.TxnType = 'C', d.Amount, -d.Amount)) AS Net
                  FROM tmp_LdgrHdr h JOIN tmp_LdgrDet d ON d.TxnID = h.TxnID AND d.Ldgr = h.Ldgr
                 GROUP BY h.BrID, h.PrdID, h.AcctID) t
          JOIN SAM_tInstAcct a ON a.BrID = t.BrID AND a.PrdID = t.PrdID AND a.AcctID = t.AcctID
          LEFT JOIN SAM_tPrdType p ON p.PrdID = a.PrdID
         WHERE a.AllowNeg = 'N' AND a.Baln + t.Net * IF(p.BalnType = 'D', -1, 1) < 0;
        IF v_Breach IS NOT NULL THEN
            SELECT '0' AS Status, v_Breach AS MsgCode;
            LEAVE proc;
        END IF;
    END IF;
    -- An entry that comes without its transaction (an approval) is the waiting entry of its group
    -- on the same account and ledger.
    UPDATE tmp_LdgrDet d JOIN tmp_LdgrHdr h ON h.TxnID = d.TxnID AND h.Ldgr = d.Ldgr
      JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.OprBrID = h.OprBrID AND s.Ldgr = h.Ldgr AND s.BrID = h.BrID AND s.PrdID = h.PrdID AND s.AcctID = h.AcctID AND s.Approve = 'N'
       SET d.TxnID = s.TxnID
     WHERE TRIM(h.TxnID) = '';
    UPDATE tmp_LdgrHdr h
      JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.OprBrID = h.OprBrID AND s.Ldgr = h.Ldgr AND s.BrID = h.BrID AND s.PrdID = h.PrdID AND s.AcctID = h.AcctID AND s.Approve = 'N'
       SET h.TxnID = s.TxnID
     WHERE TRIM(h.TxnID) = '';
    -- An entry posted again (an approval, a modification) takes the place of the one already there.
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrOld;
    CREATE TEMPORARY TABLE tmp_LdgrOld AS
    SELECT s.InsGrpID, s.OprBrID, s.Ldgr, s.TxnID, s.BrID, s.PrdID, s.AcctID, s.Approve
      FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.OprBrID = s.OprBrID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;
    UPDATE SAM_tInstAcct a
      JOIN (SELECT o.BrID, o.PrdID, o.AcctID, SUM(IF(d.TxnType = 'C', d.Amount, -d.Amount)) AS Net
              FROM tmp_LdgrOld o JOIN SAM_tInstLdgrDet d ON d.InsGrpID = o.InsGrpID AND d.OprBrID = o.OprBrID AND d.Ldgr = o.Ldgr AND d.TxnID = o.TxnID
             WHERE o.Approve = 'Y'
             GROUP BY o.BrID, o.PrdID, o.AcctID) t ON a.BrID = t.BrID AND a.PrdID = t.PrdID AND a.AcctID = t.AcctID
      LEFT JOIN SAM_tPrdType p ON p.PrdID = a.PrdID
       SET a.Baln = a.Baln - t.Net * IF(p.BalnType = 'D', -1, 1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrOld o ON o.InsGrpID = d.InsGrpID AND o.OprBrID = d.OprBrID AND o.Ldgr = d.Ldgr AND o.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrOld o ON o.InsGrpID = s.InsGrpID AND o.OprBrID = s.OprBrID AND o.Ldgr = s.Ldgr AND o.TxnID = s.TxnID;
    INSERT INTO SAM_tInstLdgrHdr (InsGrpID, TxnID, Ldgr, BrID, PrdID, AcctID, OprBrID, OprID, OprType, BusnsDt, CyID, JVNo, FASTxnID,
                                  Approve, CrtdBy, CrtdDt, LstApprvdBy, LstApprvdDt)
    SELECT InsGrpID, TxnID, Ldgr, BrID, PrdID, AcctID, OprBrID, OprID, OprType, BusnsDt, CyID, JVNo, FASTxnID, IF(Approve = 'Y', 'Y', 'N'),
           CrtdBy, CrtdDt, IF(Approve = 'Y', CrtdBy, NULL), IF(Approve = 'Y', CrtdDt, NULL)
      FROM tmp_LdgrHdr;
    INSERT INTO SAM_tInstLdgrDet (InsGrpID, OprBrID, Ldgr, TxnID, SlNo, OptnTypeID, TxnType, Amount, SetlmntID, ContraOprtnID, TxnBrID, TxnPrdID,
                                  TxnACNo, ValueDt, Narration)
    SELECT h.InsGrpID, h.OprBrID, d.Ldgr, d.TxnID, d.SlNo, d.OptnTypeID, d.TxnType, d.Amount, d.SetlmntID, d.ContraOprtnID, d.TxnBrID, d.TxnPrdID,
           d.TxnACNo, d.ValueDt, d.Narration
      FROM tmp_LdgrDet d JOIN tmp_LdgrHdr h ON h.TxnID = d.TxnID AND h.Ldgr = d.Ldgr;
    CALL SAM_sLdgrBaln(1);
    SELECT '-1' AS Status, '' AS MsgCode;
END //

-- Links the voucher's FAS transaction to the posted group.
CREATE OR REPLACE PROCEDURE SAM_sILFASTxnID_UPD(IN p_FASXml LONGTEXT, IN p_InsGrpID VARCHAR(20), IN p_BusnDt VARCHAR(30), IN p_FASTxnID VARCHAR(20))
BEGIN
    UPDATE SAM_tInstLdgrHdr SET FASTxnID = p_FASTxnID
     WHERE InsGrpID = p_InsGrpID AND OprBrID = ExtractValue(p_FASXml, '/descendant::TransactionDetails[1]/@OprtngBrID');
    SELECT '-1' AS Status;
END //

-- Records the charges of an ITEMDET XML (elements) as demanded from the account.
CREATE OR REPLACE PROCEDURE SAM_sOnTxnDmdChrg_INS(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_ChrgXml LONGTEXT,
        IN p_BusnsDt VARCHAR(30), IN p_UsrID VARCHAR(20), IN p_Yrs INT, IN p_Mnths INT, IN p_Days INT, IN p_CalcDays INT,
        IN p_PrdChrgID VARCHAR(10), IN p_BOXml LONGTEXT)
BEGIN
    DECLARE n, i INT;
    SET n = ExtractValue(p_ChrgXml, 'count(//ITEMDET)'), i = 1;
    WHILE i <= n DO
        INSERT INTO SAM_tDmdChrg (BrID, PrdID, AcctID, CyID, PrdChrgID, Amt, BusnsDt, CrtdBy)
        VALUES (p_BrID, p_PrdID, p_AcctID, ExtractValue(p_ChrgXml, CONCAT('/descendant::ITEMDET[', i, ']/CyID')),
                IFNULL(NULLIF(ExtractValue(p_ChrgXml, CONCAT('/descendant::ITEMDET[', i, ']/PrdChrgID')), ''), p_PrdChrgID),
                CAST(IFNULL(NULLIF(ExtractValue(p_ChrgXml, CONCAT('/descendant::ITEMDET[', i, ']/TxnAmount')), ''), '0') AS DECIMAL(18,2)),
                p_BusnsDt, p_UsrID);
        SET i = i + 1;
    END WHILE;
    SELECT '-1' AS Status, '' AS Message;
END //

-- The interest work an operation type starts on an account: interest is worked by the end-of-day
-- routines here, so no operation type starts an offset entry on the transaction itself.
CREATE OR REPLACE PROCEDURE SAM_sGetIntCalcPurpose(IN p_OprType VARCHAR(10), IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
        IN p_BusnsDt VARCHAR(30), IN p_ValueDt VARCHAR(30), IN p_UsrID VARCHAR(20), IN p_OnTxnAmt VARCHAR(20), IN p_Lang VARCHAR(10),
        IN p_InsGrpID VARCHAR(20), IN p_IGrpSlNo INT)
BEGIN
    SELECT '-1' AS Status, '' AS Result;
END //

-- One voucher row.
CREATE OR REPLACE PROCEDURE FAS_sVoucher_INS(IN p_TxnID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_BusnDt VARCHAR(30), IN p_VchType VARCHAR(10),
        IN p_VchNo VARCHAR(20), IN p_PrdID VARCHAR(10), IN p_GLHeadID VARCHAR(20), IN p_AcctID VARCHAR(20), IN p_AcctBrID VARCHAR(10),
        IN p_ValDt VARCHAR(30), IN p_TxnType VARCHAR(10), IN p_DrAmt VARCHAR(20), IN p_CrAmt VARCHAR(20), IN p_CyID VARCHAR(5),
        IN p_Narration VARCHAR(200), IN p_InitFrom VARCHAR(10), IN p_CrtdBy VARCHAR(20), IN p_CrtdDt VARCHAR(30))
BEGIN
    INSERT INTO FAS_tVoucher (TxnID, BrID, BusnDt, VchType, VchNo, PrdID, GLHeadID, AcctID, AcctBrID, ValDt, TxnType, DrAmt, CrAmt, CyID,
                              Narration, InitFrom, CrtdBy, CrtdDt)
    VALUES (p_TxnID, p_BrID, IFNULL(p_BusnDt, ''), IFNULL(p_VchType, ''), IFNULL(p_VchNo, ''), IFNULL(p_PrdID, ''), IFNULL(p_GLHeadID, ''),
            IFNULL(p_AcctID, ''), IFNULL(p_AcctBrID, ''), IFNULL(p_ValDt, ''), IFNULL(p_TxnType, ''),
            CAST(IFNULL(NULLIF(p_DrAmt, ''), '0') AS DECIMAL(18,2)), CAST(IFNULL(NULLIF(p_CrAmt, ''), '0') AS DECIMAL(18,2)),
            IFNULL(p_CyID, ''), IFNULL(p_Narration, ''), IFNULL(p_InitFrom, ''), IFNULL(p_CrtdBy, ''), IFNULL(p_CrtdDt, ''));
END //

-- Takes out the rows of one voucher of a transaction.
CREATE OR REPLACE PROCEDURE FAS_sVoucher_DEL(IN p_TxnID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_VchNo VARCHAR(20))
BEGIN
    DELETE FROM FAS_tVoucher WHERE TxnID = p_TxnID AND BrID = p_BrID AND VchNo = p_VchNo;
END //

-- Writes the IBTRegister row of a register XML (attributes) for the originating branch (p_Opp
-- 'N') or the opposite one ('Y'), as responded (p_Resp).
CREATE OR REPLACE PROCEDURE IBT_sRegisterWrite(IN p_Xml LONGTEXT, IN p_Opp CHAR(1), IN p_Resp CHAR(1))
BEGIN
    INSERT INTO IBT_tRegister (IBTNo, Opp, OrgBrId, OrgTxnId, OrgOprId, MainLdgr, MainAcctId, OppBrId, OppAcctId, TxnAmt, ResAppr, BusnsDt)
    VALUES (ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@IBTNo'), p_Opp,
            ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@OrgBrId'), ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@OrgTxnId'),
            ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@OrgOprId'), ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@MainLdgr'),
            ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@MainAcctId'), ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@OppBrId'),
            ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@OppAcctId'),
            CAST(IFNULL(NULLIF(ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@TxnAmt'), ''), '0') AS DECIMAL(18,2)),
            IF(p_Resp = 'Y', 'Y', ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@ResAppr')),
            ExtractValue(p_Xml, '/descendant::IBTRegister[1]/@BusnsDt'))
    ON DUPLICATE KEY UPDATE ResAppr = VALUES(ResAppr);
    SELECT '-1' AS Status;
END //

CREATE OR REPLACE PROCEDURE IBT_sRegister_INS(IN p_Xml LONGTEXT)
BEGIN
    CALL IBT_sRegisterWrite(p_Xml, 'N', 'N');
END //

CREATE OR REPLACE PROCEDURE IBT_sOppRegister_INS(IN p_Xml LONGTEXT, IN p_Resp CHAR(1))
BEGIN
    CALL IBT_sRegisterWrite(p_Xml, 'Y', p_Resp);
END //

-- Takes out a posted group at its operating branch: only its unapproved entries when p_UnAuth is
-- 'Y', else all of them, giving back the balances the approved ones moved. '-1' and the number of
-- entries taken out.
CREATE OR REPLACE PROCEDURE SAM_sInstLdgr_DEL(IN p_OprBrID VARCHAR(10), IN p_InsGrpID VARCHAR(20), IN p_BusnDt VARCHAR(30), IN p_Ldgr VARCHAR(10), IN p_UnAuth CHAR(1))
BEGIN
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrHdr;
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrDet;
    CREATE TEMPORARY TABLE tmp_LdgrHdr AS
    SELECT InsGrpID, OprBrID, Ldgr, TxnID, BrID, PrdID, AcctID, Approve FROM SAM_tInstLdgrHdr
     WHERE InsGrpID = p_InsGrpID AND OprBrID = p_OprBrID AND (p_UnAuth <> 'Y' OR Approve <> 'Y');
    CREATE TEMPORARY TABLE tmp_LdgrDet AS
    SELECT d.TxnID, d.Ldgr, d.TxnType, d.Amount FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.OprBrID = d.OprBrID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    CALL SAM_sLdgrBaln(-1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.OprBrID = d.OprBrID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.OprBrID = s.OprBrID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;
    SELECT '-1' AS Status, ROW_COUNT() AS Deleted;
END //

-- The general-ledger heads an operation posts to (the same for each of its options).
CREATE OR REPLACE PROCEDURE SAM_sGetGLHeadDetl(IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10), IN p_PrdID VARCHAR(10))
BEGIN
    SELECT h.GLHeadName, h.GLHeadName AS OptnType, h.OptnTypeID, g.GLHeadID, g.GLHeadIdCD, g.VchType
      FROM SAM_tOprHead h JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
     WHERE h.OprID = p_OprID
     ORDER BY h.SlNo;
END //

-- The settlement side of an operation's heads: for each head, the general-ledger head of the
-- option it is settled by, on the other side.
CREATE OR REPLACE PROCEDURE SAM_sSelGLHeadDetls(IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10), IN p_PrdID VARCHAR(10))
BEGIN
    SELECT h.GLHeadName, h.GLHeadName AS OptnType, h.OptnTypeID, s.GLHeadID, IF(g.GLHeadIdCD = 'C', 'D', 'C') AS GLHeadIdCD, s.VchType
      FROM SAM_tOprHead h JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
      JOIN SAM_tSetlmntOptn s ON s.SetlmntID = p_SetlmntID
     WHERE h.OprID = p_OprID
     ORDER BY h.SlNo;
END //

-- How an amount of an operation is taken up by the option types of its heads: all of it by the
-- main head.
CREATE OR REPLACE PROCEDURE SAM_sGetODAmt(IN p_OprID VARCHAR(10), IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                          IN p_Amt DECIMAL(18,2), IN p_BusnDt VARCHAR(30))
BEGIN
    SELECT OptnTypeID, p_Amt AS OptnAmt FROM SAM_tOprHead WHERE OprID = p_OprID AND MainHead = 'Y';
END //

CREATE OR REPLACE PROCEDURE SAM_sGetTfrMnuID(IN p_OprID VARCHAR(10), IN p_ContraOprtnID VARCHAR(10), IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT MnuID FROM SAM_tTfrMnu WHERE OprID = p_OprID AND ContraOprtnID = p_ContraOprtnID AND SetlmntID = p_SetlmntID;
END //

-- The product and account of entry p_SlNo (from 0, in transaction order) of a posted group in a ledger.
CREATE OR REPLACE PROCEDURE SAM_sMnInstLdgrDet_SEL(IN p_OprBrID VARCHAR(10), IN p_InsGrpID VARCHAR(20), IN p_BusnDt VARCHAR(30), IN p_Ldgr VARCHAR(10), IN p_SlNo INT)
BEGIN
    SELECT PrdID, AcctID FROM SAM_tInstLdgrHdr
     WHERE InsGrpID = p_InsGrpID AND OprBrID = p_OprBrID AND Ldgr = p_Ldgr
     ORDER BY TxnID LIMIT p_SlNo, 1;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelIDHAcctDet(IN p_LdgrNo INT, IN p_PrdID VARCHAR(10))
BEGIN
    SELECT AcctPrdID, AcctID FROM SAM_tLdgrAcct WHERE LdgrNo = p_LdgrNo AND PrdID = p_PrdID;
END //

-- The cash account (account, product) of a cashier in a currency.
CREATE OR REPLACE PROCEDURE CSH_sSelCashAcctDetl(IN p_BrID VARCHAR(10), IN p_CshrID VARCHAR(20), IN p_CyID VARCHAR(5))
BEGIN
    SELECT AcctID, PrdID FROM CSH_tCashAcct WHERE BrID = p_BrID AND CshrID = p_CshrID AND CyID = p_CyID;
END //

CREATE OR REPLACE PROCEDURE CSH_sSelVaultAcctDetl(IN p_BrID VARCHAR(10), IN p_CyID VARCHAR(5))
BEGIN
    SELECT AcctID, PrdID FROM CSH_tCashAcct WHERE BrID = p_BrID AND CshrID = 'VAULT' AND CyID = p_CyID;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetAutoPost(IN p_PrdID VARCHAR(10), IN p_ContraOprtnID VARCHAR(10))
BEGIN
    SELECT AutoOprID FROM SAM_tAutoPost WHERE PrdID = p_PrdID AND ContraOprtnID = p_ContraOprtnID;
END //

-- Whether the account's branch must approve the option of an operation taken at another branch:
-- 'Y' when the operation has approval levels at a branch other than the operating one.
CREATE OR REPLACE PROCEDURE SAM_sGetIBTAcctApprvl(IN p_OprBrID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT IF(EXISTS (SELECT 1 FROM SAM_tApprvLvl WHERE OprID = p_OprID AND BrID <> p_OprBrID), 'Y', 'N') AS AcctBrchApprvReqd;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetIBTFrmAutoBO(IN p_AutoBO VARCHAR(20), IN p_BrID VARCHAR(10))
BEGIN
    SELECT AOprtnID, OprtnType, TxnProduct, TxnAcNo FROM IBT_tAutoBO WHERE AutoBO = p_AutoBO AND BrID = p_BrID;
END //

-- The deposit ledger entries of a posted group, with the columns of a vault entry.
CREATE OR REPLACE PROCEDURE DEP_sInstLdgr_SEL(IN p_MnuID VARCHAR(10), IN p_OprBrID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_BusnDt VARCHAR(30),
        IN p_InsGrpID VARCHAR(20), IN p_VchType VARCHAR(10), IN p_JVNo VARCHAR(20), IN p_Apprv CHAR(1))
BEGIN
    SELECT h.BrID, h.PrdID, h.AcctID, h.OprBrID, h.TxnID, h.JVNo, h.FASTxnID, 'I' AS GrdRecStatus, d.SlNo AS InsGrpSlNo, '0' AS TokenNo,
           d.TxnBrID, d.TxnPrdID, d.TxnACNo, d.TxnACNo AS TxnAcctNo, h.JVNo AS TxnJVNo, '' AS TxnChqNo, '' AS TxnChqDt, '' AS TxnChqSlno,
           '' AS instrslno, '' AS InstrNo, '' AS InstrDt, '' AS TxnDraweeBnk, '' AS TxnDraweeBrn, '' AS DrawnBnk, '' AS DrawnBr,
           '' AS TxnInFavourof, '' AS InFavourOf, d.ValueDt, d.ValueDt AS AvailDt, d.Narration
      FROM SAM_tInstLdgrHdr h JOIN SAM_tInstLdgrDet d ON d.InsGrpID = h.InsGrpID AND d.OprBrID = h.OprBrID AND d.Ldgr = h.Ldgr AND d.TxnID = h.TxnID
     WHERE h.InsGrpID = p_InsGrpID AND h.OprBrID = p_OprBrID AND h.OprID = p_OprID AND h.Ldgr = 'DEP';
END //

-- The operation that takes up an amount of an option type of a product for a purpose (such as a
-- penalty collection).
CREATE OR REPLACE PROCEDURE SAM_sGetXsIntRev(IN p_MnuID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_OptnTypeID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_Purpose VARCHAR(30))
BEGIN
    SELECT o.OprID AS AOprtnID, o.OprName AS OprtnName, o.PrdID AS TxnProduct, g.GLHeadID AS TxnACNo, s.SetlmntID, h.GLHeadName AS HeadName,
           s.GLHeadGrp, s.VchType, s.GLHeadIdCD AS GLType, s.GLHeadID AS GLHead, s.AutoCr, s.IDHID
      FROM SAM_tOprHead h JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
      JOIN SAM_tOprtn o ON o.OprID = h.OprID
      JOIN SAM_tOprSetlmnt os ON os.OprID = h.OprID JOIN SAM_tSetlmntOptn s ON s.SetlmntID = os.SetlmntID
     WHERE h.OprID = p_OprID AND h.OptnTypeID = p_OptnTypeID
     LIMIT 1;
END //

-- Takes number p_Value of a series, or the next free one when it is taken (Changed '1'). A p_BrID
-- that is no branch (some callers pass their error text there) takes the bank-wide series ''.
CREATE OR REPLACE PROCEDURE FRW_sSeqSetNext(IN p_Value VARCHAR(20), IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10))
BEGIN
    DECLARE v_Last INT DEFAULT 0;
    DECLARE v_Value INT;
    IF NOT EXISTS (SELECT 1 FROM SAM_tBranch WHERE BrID = p_BrID) THEN
        SET p_BrID = '';
    END IF;
    SELECT COALESCE(MAX(LastValue), 0) INTO v_Last FROM FRW_tSeq WHERE Purpose = p_Purpose AND BrID = p_BrID FOR UPDATE;
    SET v_Value = IF(CAST(p_Value AS INT) > v_Last, CAST(p_Value AS INT), v_Last + 1);
    INSERT INTO FRW_tSeq (Purpose, BrID, LastValue) VALUES (p_Purpose, p_BrID, v_Value)
        ON DUPLICATE KEY UPDATE LastValue = v_Value;
    SELECT v_Value AS Value, IF(v_Value = CAST(p_Value AS INT), '0', '1') AS Changed;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelBrName(IN p_BrID VARCHAR(10))
BEGIN
    SELECT BrName FROM SAM_tBranch WHERE BrID = p_BrID;
END //

-- A row when the branch is on file.
CREATE OR REPLACE PROCEDURE SAM_sIsValidBrId(IN p_BrID VARCHAR(10), IN p_OprBrID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT BrID FROM SAM_tBranch WHERE BrID = p_BrID;
END //

CREATE OR REPLACE PROCEDURE SAM_sFetchAcronym(IN p_MnuID VARCHAR(10))
BEGIN
    SELECT Acronym FROM SAM_tMenu WHERE MnuID = p_MnuID AND Acronym IS NOT NULL;
END //

-- The input type and query of a query view purpose.
CREATE OR REPLACE PROCEDURE SAM_SelPurp(IN p_Purp VARCHAR(20))
BEGIN
    SELECT InputType, Query FROM SAM_tQryVw WHERE Purp = p_Purp;
END //

-- Look-up list of the query view's queries (TTSelector.aspx?VN=SAM_sSelQryVw).
CREATE OR REPLACE PROCEDURE SAM_sSelQryVw()
BEGIN
    SELECT Purp, QryName, InputType, Query FROM SAM_tQryVw ORDER BY Purp;
END //

-- The query view's example procedure: the staff users of a branch.
CREATE OR REPLACE PROCEDURE SAM_sQryBrUsers(IN p_BrId VARCHAR(10))
BEGIN
    SELECT UserID, UserGroupId, Lang FROM SAM_tUser WHERE BrID = p_BrId ORDER BY UserID;
END //

CREATE OR REPLACE PROCEDURE sSelPrdHeadID(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT PrdHeadID FROM SAM_tPrdHead WHERE PrdID = p_PrdID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelProductName(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT PrdDesc FROM SAM_tPrdMst WHERE PrdID = p_PrdID;
END //

CREATE OR REPLACE PROCEDURE sCSHSelCashierName(IN p_CashierID VARCHAR(20))
BEGIN
    SELECT CashierName FROM CSH_tCashier WHERE CashierID = p_CashierID;
END //

CREATE OR REPLACE PROCEDURE sSelCustName(IN p_CusID VARCHAR(20))
BEGIN
    SELECT CusName FROM CUS_tCusMst WHERE CusID = p_CusID;
END //

-- The customer who holds the loan account p_LnNo.
CREATE OR REPLACE PROCEDURE LON_sSelCustName(IN p_LnNo VARCHAR(20))
BEGIN
    SELECT c.CusName
      FROM SAM_tAcctMst a
      JOIN SAM_tPrdMst p ON p.PrdID = a.PrdID AND p.PrdType = 'LON'
      JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.AcctID = p_LnNo;
END //

-- The account number when the account is on file at the branch under the product.
CREATE OR REPLACE PROCEDURE SAM_sSelAcctID(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT AcctID FROM SAM_tAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID;
END //

DELIMITER ;

-- Accounts and their enquiries, customer images
DELIMITER //

-- Transaction enquiry: blank text, a 1900-01-01 date and an upper amount of 0 leave that
-- condition open; p_TdyTxn 'Y' takes the business date's transactions; p_Unauth 'Y' the
-- unauthorised ones, else the authorised ones.
CREATE OR REPLACE PROCEDURE SAM_sTxnEnquiry(IN p_TdyTxn VARCHAR(1), IN p_TranId VARCHAR(20), IN p_BrId VARCHAR(10),
                                            IN p_PrdId VARCHAR(10), IN p_AcctId VARCHAR(20), IN p_CrDr VARCHAR(1),
                                            IN p_StrtDt DATE, IN p_EndDt DATE, IN p_LowAmt DOUBLE, IN p_UpAmt DOUBLE,
                                            IN p_EntBy VARCHAR(20), IN p_AuthBy VARCHAR(20), IN p_BusnsDt DATE,
                                            IN p_Unauth VARCHAR(1), IN p_Ledger VARCHAR(10))
BEGIN
    SELECT TxnID, BrID, PrdID, AcctID, DATE_FORMAT(TxnDt, '%d-%m-%Y') AS TxnDt, CrDr, Amount, Ledger,
           InstType, InstID, Narration, EntBy, IFNULL(AuthBy, '') AS AuthBy
      FROM SAM_tTxn
     WHERE (p_TranId = '' OR TxnID = p_TranId)
       AND (p_BrId = '' OR BrID = p_BrId)
       AND (p_PrdId = '' OR PrdID = p_PrdId)
       AND (p_AcctId = '' OR AcctID = p_AcctId)
       AND (p_CrDr = '' OR CrDr = p_CrDr)
       AND (p_TdyTxn <> 'Y' OR TxnDt = p_BusnsDt)
       AND (p_TdyTxn = 'Y' OR p_StrtDt = '1900-01-01' OR TxnDt >= p_StrtDt)
       AND (p_TdyTxn = 'Y' OR p_EndDt = '1900-01-01' OR TxnDt <= p_EndDt)
       AND Amount >= p_LowAmt AND (p_UpAmt = 0 OR Amount <= p_UpAmt)
       AND (p_EntBy = '' OR EntBy = p_EntBy)
       AND (p_AuthBy = '' OR AuthBy = p_AuthBy)
       AND (p_Ledger = '' OR Ledger = p_Ledger)
       AND IF(p_Unauth = 'Y', AuthBy IS NULL, AuthBy IS NOT NULL)
     ORDER BY SAM_tTxn.TxnDt, TxnID;
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdIDChk(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT PrdID, PrdDesc FROM SAM_tPrdMst WHERE PrdID = p_PrdID;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctIDChk(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT AcctID, CusID FROM SAM_tAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID;
END //

CREATE OR REPLACE PROCEDURE CUS_sCusIDChk(IN p_CusID VARCHAR(20))
BEGIN
    SELECT CusID, CusName FROM CUS_tCusMst WHERE CusID = p_CusID;
END //

CREATE OR REPLACE PROCEDURE CUS_sImgIDChk(IN p_CusID VARCHAR(20))
BEGIN
    SELECT Purpose, ImgType, ImgPath FROM CUS_tImgDetl WHERE CusID = p_CusID;
END //

CREATE OR REPLACE PROCEDURE CUS_sImgSel(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30))
BEGIN
    SELECT ImgPath FROM CUS_tImgDetl WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctCustID(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT CusID FROM SAM_tAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID;
END //

-- Account enquiry tabs: one row of captions and values, or the rows of a grid.
CREATE OR REPLACE PROCEDURE SAM_sAcctEnqDetails(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT a.AcctID AS `Account Id`, p.PrdDesc AS `Product`, c.CusID AS `Customer Id`, c.CusName AS `Customer Name`,
           DATE_FORMAT(a.OpenDt, '%d-%m-%Y') AS `Opening Date`,
           CASE a.Status WHEN 'A' THEN 'Active' WHEN 'C' THEN 'Closed' ELSE 'Dormant' END AS `Status`,
           a.SanctnAmt AS `Sanctioned Amount`
      FROM SAM_tAcctMst a
      JOIN SAM_tPrdMst p ON p.PrdID = a.PrdID
      JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.BrID = p_BrID AND a.PrdID = p_PrdID AND a.AcctID = p_AcctID;
END //

-- Balance as at the date from the authorised transactions; liens are held back from it.
CREATE OR REPLACE PROCEDURE SAM_sAcctEnqBalance(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_Dt DATE)
BEGIN
    SELECT a.AcctID AS `Account Id`, DATE_FORMAT(p_Dt, '%d-%m-%Y') AS `As On`,
           IFNULL(SUM(IF(t.CrDr = 'C', t.Amount, 0)), 0) AS `Total Credits`,
           IFNULL(SUM(IF(t.CrDr = 'D', t.Amount, 0)), 0) AS `Total Debits`,
           IFNULL(SUM(IF(t.CrDr = 'C', t.Amount, -t.Amount)), 0) AS `Balance`,
           (SELECT IFNULL(SUM(l.LienAmt), 0) FROM SAM_tLien l
             WHERE l.BrID = a.BrID AND l.PrdID = a.PrdID AND l.AcctID = a.AcctID) AS `Lien Amount`
      FROM SAM_tAcctMst a
      LEFT JOIN SAM_tTxn t ON t.BrID = a.BrID AND t.PrdID = a.PrdID AND t.AcctID = a.AcctID
                          AND t.AuthBy IS NOT NULL AND t.TxnDt <= p_Dt
     WHERE a.BrID = p_BrID AND a.PrdID = p_PrdID AND a.AcctID = p_AcctID
     GROUP BY a.BrID, a.PrdID, a.AcctID;
END //

-- The schedule from p_FrDt to p_ToDt (NULL: all of it).
CREATE OR REPLACE PROCEDURE LON_sAcctEnqSchedule(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                                 IN p_FrDt DATE, IN p_ToDt DATE)
BEGIN
    SELECT InstNo AS `Inst No`, DATE_FORMAT(DueDt, '%d-%m-%Y') AS `Due Date`, Principal, Interest,
           Principal + Interest AS `EMI`, PaidAmt AS `Paid`
      FROM LON_tSchedule
     WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID
       AND (p_FrDt IS NULL OR DueDt >= p_FrDt) AND (p_ToDt IS NULL OR DueDt <= p_ToDt)
     ORDER BY InstNo;
END //

CREATE OR REPLACE PROCEDURE LON_sAcctEnqSchdlRange(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT DATE_FORMAT(MIN(s.DueDt), '%Y-%m-%d') AS FirstDueDt, DATE_FORMAT(MAX(s.DueDt), '%Y-%m-%d') AS LastDueDt,
           DATE_FORMAT(a.OpenDt, '%Y-%m-%d') AS OpenDt
      FROM LON_tSchedule s
      JOIN SAM_tAcctMst a ON a.BrID = s.BrID AND a.PrdID = s.PrdID AND a.AcctID = s.AcctID
     WHERE s.BrID = p_BrID AND s.PrdID = p_PrdID AND s.AcctID = p_AcctID
     GROUP BY a.OpenDt;
END //

-- Instalments due by the branch's business date and not paid in full.
CREATE OR REPLACE PROCEDURE LON_sAcctEnqArrear(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT s.InstNo AS `Inst No`, DATE_FORMAT(s.DueDt, '%d-%m-%Y') AS `Due Date`, s.Principal + s.Interest AS `Due`,
           s.PaidAmt AS `Paid`, s.Principal + s.Interest - s.PaidAmt AS `Arrear`
      FROM LON_tSchedule s
      JOIN SAM_tBranch b ON b.BrID = s.BrID
     WHERE s.BrID = p_BrID AND s.PrdID = p_PrdID AND s.AcctID = p_AcctID
       AND s.DueDt <= b.BussDt AND s.PaidAmt < s.Principal + s.Interest
     ORDER BY s.InstNo;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqROI(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT AcctID AS `Account Id`, IntRate AS `Rate Of Interest`
      FROM SAM_tAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND IntRate <> 0;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqRisk(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT RiskCat AS `Risk Category`, DATE_FORMAT(RiskDt, '%d-%m-%Y') AS `Classified On`
      FROM SAM_tAcctMst WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND RiskCat IS NOT NULL;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqPF_RC(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT ChrgType AS `Charge`, DATE_FORMAT(ChrgDt, '%d-%m-%Y') AS `Date`, Amount
      FROM SAM_tAcctChrg WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND ChrgType IN ('PF', 'RC')
     ORDER BY ChrgDt;
END //

CREATE OR REPLACE PROCEDURE LON_sRefiAccounts(IN p_RefinanceID VARCHAR(20))
BEGIN
    SELECT BrID AS `Branch`, PrdID AS `Product`, AcctID AS `Account Id`, DATE_FORMAT(RefiDt, '%d-%m-%Y') AS `Refinanced On`,
           RefiAmt AS `Amount`
      FROM LON_tRefinance WHERE RefinanceID = p_RefinanceID ORDER BY BrID, PrdID, AcctID;
END //

-- Active loans not yet refinanced under the id.
CREATE OR REPLACE PROCEDURE LON_sRefiEligible(IN p_RefinanceID VARCHAR(20))
BEGIN
    SELECT a.BrID AS `Branch`, a.PrdID AS `Product`, a.AcctID AS `Account Id`, a.SanctnAmt AS `Sanctioned Amount`
      FROM SAM_tAcctMst a
      JOIN SAM_tPrdMst p ON p.PrdID = a.PrdID AND p.PrdType = 'LON'
     WHERE a.Status = 'A'
       AND NOT EXISTS (SELECT 1 FROM LON_tRefinance r WHERE r.RefinanceID = p_RefinanceID
                          AND r.BrID = a.BrID AND r.PrdID = a.PrdID AND r.AcctID = a.AcctID)
     ORDER BY a.BrID, a.PrdID, a.AcctID;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqTxn(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                            IN p_FrDt DATE, IN p_ToDt DATE)
BEGIN
    SELECT TxnID AS `Txn Id`, DATE_FORMAT(TxnDt, '%d-%m-%Y') AS `Date`, Narration,
           IF(CrDr = 'D', Amount, 0) AS `Debit`, IF(CrDr = 'C', Amount, 0) AS `Credit`
      FROM SAM_tTxn
     WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND AuthBy IS NOT NULL
       AND TxnDt BETWEEN p_FrDt AND p_ToDt
     ORDER BY TxnDt, TxnID;
END //

CREATE OR REPLACE PROCEDURE LON_sAcctEnqPDC(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                            IN p_FrDt DATE, IN p_ToDt DATE)
BEGIN
    SELECT ChqNo AS `Cheque No`, DATE_FORMAT(ChqDt, '%d-%m-%Y') AS `Cheque Date`, Amount, Status
      FROM LON_tPDC
     WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND ChqDt BETWEEN p_FrDt AND p_ToDt
     ORDER BY ChqDt;
END //

CREATE OR REPLACE PROCEDURE DEP_sAcctEnqTDS(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                            IN p_FrDt DATE, IN p_ToDt DATE)
BEGIN
    SELECT DATE_FORMAT(TDSDt, '%d-%m-%Y') AS `Date`, IntAmt AS `Interest`, TDSAmt AS `TDS`
      FROM DEP_tTDS
     WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND TDSDt BETWEEN p_FrDt AND p_ToDt
     ORDER BY TDSDt;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqChqBook(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT FromChqNo AS `From Cheque No`, ToChqNo AS `To Cheque No`, DATE_FORMAT(IssueDt, '%d-%m-%Y') AS `Issued On`
      FROM SAM_tChqBook WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID ORDER BY FromChqNo;
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqStopChq(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT ChqNo AS `Cheque No`, DATE_FORMAT(StopDt, '%d-%m-%Y') AS `Stopped On`, Reason
      FROM SAM_tStopChq WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID ORDER BY ChqNo;
END //

-- Cheques used in the account's transactions, numbers p_FrChqNo to p_ToChqNo (NULL: open).
CREATE OR REPLACE PROCEDURE SAM_sAcctEnqUsedChq(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20),
                                                IN p_FrChqNo VARCHAR(20), IN p_ToChqNo VARCHAR(20))
BEGIN
    SELECT InstID AS `Cheque No`, DATE_FORMAT(TxnDt, '%d-%m-%Y') AS `Date`, Amount, TxnID AS `Txn Id`
      FROM SAM_tTxn
     WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID AND InstType = 'CHQ'
       AND (p_FrChqNo IS NULL OR CAST(InstID AS UNSIGNED) >= CAST(p_FrChqNo AS UNSIGNED))
       AND (p_ToChqNo IS NULL OR CAST(InstID AS UNSIGNED) <= CAST(p_ToChqNo AS UNSIGNED))
     ORDER BY CAST(InstID AS UNSIGNED);
END //

CREATE OR REPLACE PROCEDURE SAM_sAcctEnqLien(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT LienID AS `Lien Id`, DATE_FORMAT(LienDt, '%d-%m-%Y') AS `Date`, LienAmt AS `Amount`, Remarks
      FROM SAM_tLien WHERE BrID = p_BrID AND PrdID = p_PrdID AND AcctID = p_AcctID ORDER BY LienDt;
END //

-- The number of the role's menu entries that open the screen.
CREATE OR REPLACE PROCEDURE SAM_sIsMnuValid(IN p_ScrID VARCHAR(20), IN p_RoleID VARCHAR(20))
BEGIN
    SELECT COUNT(*) AS Valid FROM SAM_tMenu m JOIN SAM_tRoleMenu r ON r.MnuID = m.MnuID
     WHERE m.ScreenID = p_ScrID AND r.GrpID = p_RoleID;
END //

-- Waiting entries of the screens (FRW_tUnAuth): queue, change, approve, remove.
CREATE OR REPLACE PROCEDURE FRW_sUnAuthInsert(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10), IN p_ScrID VARCHAR(20),
                                              IN p_Xml LONGTEXT, IN p_UserID VARCHAR(20), IN p_LogDt VARCHAR(30))
BEGIN
    INSERT INTO FRW_tUnAuth (MnuID, ScrID, ScrMVal, OprBrID, PendLvl, XmlStr, CrtdBy, CrtdDt)
    VALUES (p_MnuID, p_ScrID, p_ScrMVal, p_OprBrID, COALESCE((SELECT ApprvLvl FROM FRW_tApprvLvl WHERE MnuID = p_MnuID), 1),
            p_Xml, p_UserID, p_LogDt);
    SELECT LAST_INSERT_ID() AS PKID;
END //

CREATE OR REPLACE PROCEDURE FRW_sUnAuthUpdate(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10), IN p_Xml LONGTEXT,
                                              IN p_ModBy VARCHAR(20), IN p_ModDt VARCHAR(30))
BEGIN
    UPDATE FRW_tUnAuth SET XmlStr = p_Xml WHERE MnuID = p_MnuID AND ScrMVal = p_ScrMVal AND OprBrID = p_OprBrID;
    SELECT ROW_COUNT() AS Updated;
END //

-- Status 0: none waits; 5: the approver queued it; 3: approved, approvals still pending; 1: the
-- last approval, with the entry's row in a second result.
CREATE OR REPLACE PROCEDURE FRW_sUnAuthApprove(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10), IN p_UserID VARCHAR(20))
BEGIN
    DECLARE v_PKID INT;
    DECLARE v_Lvl INT;
    DECLARE v_By VARCHAR(20);
    SELECT PKID, PendLvl, CrtdBy INTO v_PKID, v_Lvl, v_By FROM FRW_tUnAuth
     WHERE MnuID = p_MnuID AND ScrMVal = p_ScrMVal AND OprBrID = p_OprBrID LIMIT 1;
    IF v_PKID IS NULL THEN
        SELECT '0' AS Status;
    ELSEIF v_By = p_UserID THEN
        SELECT '5' AS Status;
    ELSEIF v_Lvl > 1 THEN
        UPDATE FRW_tUnAuth SET PendLvl = PendLvl - 1 WHERE PKID = v_PKID;
        SELECT '3' AS Status;
    ELSE
        SELECT '1' AS Status;
        SELECT XmlStr, PKID FROM FRW_tUnAuth WHERE PKID = v_PKID;
    END IF;
END //

CREATE OR REPLACE PROCEDURE FRW_sUnAuthDelete(IN p_MnuID VARCHAR(10), IN p_ScrMVal VARCHAR(100), IN p_OprBrID VARCHAR(10))
BEGIN
    DELETE FROM FRW_tUnAuth WHERE MnuID = p_MnuID AND ScrMVal = p_ScrMVal AND OprBrID = p_OprBrID;
    SELECT ROW_COUNT() AS Deleted;
END //

DELIMITER ;

-- Product configuration
DELIMITER //

-- The items of a list purpose: text, value.
CREATE OR REPLACE PROCEDURE SAM_sListItem(IN p_Purpose VARCHAR(30))
BEGIN
    SELECT ItemText, ItemValue FROM SAM_tListItem WHERE Purpose = p_Purpose ORDER BY SlNo;
END //

CREATE OR REPLACE PROCEDURE SAM_sGetPrdDefault(IN p_PrdCtgy VARCHAR(10))
BEGIN
    SELECT XmlStr AS xmlstr FROM SAM_tPrdDefault WHERE PrdCtgy = p_PrdCtgy;
END //

-- The configurations kept and not yet sent for approval.
CREATE OR REPLACE PROCEDURE SAM_sGet_PrdConfigXML()
BEGIN
    SELECT PkID AS pkid, PrdID AS `Product Id`, ExtractValue(XmlStr, '//General/@prdName') AS `Product Name`,
           CrtdBy AS `Created By`, CrtdDt AS `Create Date`
      FROM SAM_tPrdConfig WHERE Status = 'Saved' ORDER BY PkID;
END //

-- The configurations in a status: Approve (sent for approval) or Approved.
CREATE OR REPLACE PROCEDURE SAM_sGet_PrdConfigFor(IN p_Status VARCHAR(10))
BEGIN
    SELECT PkID AS pkid, PrdID AS `Product Id`, ExtractValue(XmlStr, '//General/@prdName') AS `Product Name`,
           CrtdBy AS `Created By`, CrtdDt AS `Create Date`
      FROM SAM_tPrdConfig WHERE Status = p_Status ORDER BY PkID;
END //

CREATE OR REPLACE PROCEDURE SAM_sGet_PrdConfigXMLID(IN p_PkID VARCHAR(20))
BEGIN
    SELECT PkID AS pkid, XmlStr AS xmlstr FROM SAM_tPrdConfig WHERE PkID = p_PkID;
END //

-- The latest configuration of a product id.
CREATE OR REPLACE PROCEDURE SAM_sChkPrdConfigPrdID(IN p_PrdID VARCHAR(20))
BEGIN
    SELECT PkID FROM SAM_tPrdConfig WHERE PrdID = p_PrdID ORDER BY PkID DESC LIMIT 1;
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdConfigIns(IN p_PrdID VARCHAR(20), IN p_Xml MEDIUMTEXT, IN p_User VARCHAR(20))
BEGIN
    INSERT INTO SAM_tPrdConfig (PrdID, XmlStr, Status, CrtdBy, CrtdDt)
    VALUES (p_PrdID, p_Xml, 'Saved', p_User, DATE_FORMAT(NOW(), '%d/%m/%Y'));
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdConfigUpd(IN p_PkID VARCHAR(20), IN p_PrdID VARCHAR(20), IN p_Xml MEDIUMTEXT, IN p_User VARCHAR(20))
BEGIN
    UPDATE SAM_tPrdConfig SET PrdID = p_PrdID, XmlStr = p_Xml WHERE PkID = p_PkID;
END //

-- Sends a configuration for approval; one without an id is kept first.
CREATE OR REPLACE PROCEDURE SAM_sPrdConfigSndAprov(IN p_PkID VARCHAR(20), IN p_PrdID VARCHAR(20), IN p_Xml MEDIUMTEXT, IN p_User VARCHAR(20))
BEGIN
    IF COALESCE(p_PkID, '') = '' THEN
        INSERT INTO SAM_tPrdConfig (PrdID, XmlStr, Status, CrtdBy, CrtdDt)
        VALUES (p_PrdID, p_Xml, 'Approve', p_User, DATE_FORMAT(NOW(), '%d/%m/%Y'));
    ELSE
        UPDATE SAM_tPrdConfig SET PrdID = p_PrdID, XmlStr = p_Xml, Status = 'Approve' WHERE PkID = p_PkID;
    END IF;
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdConfigAprv(IN p_PkID VARCHAR(20), IN p_Xml MEDIUMTEXT, IN p_ApprvdBy VARCHAR(20), IN p_ApprvdDt VARCHAR(30))
BEGIN
    UPDATE SAM_tPrdConfig SET XmlStr = p_Xml, Status = 'Approved', ApprvdBy = p_ApprvdBy, ApprvdDt = p_ApprvdDt WHERE PkID = p_PkID;
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdCreate(IN p_PrdID VARCHAR(10), IN p_PrdDesc VARCHAR(100), IN p_PrdCtgy VARCHAR(10))
BEGIN
    INSERT INTO SAM_tPrdMst (PrdID, PrdDesc, PrdType) VALUES (p_PrdID, p_PrdDesc, p_PrdCtgy);
END //

-- A modified product: its fields, and its interest rates cleared for the new ones.
CREATE OR REPLACE PROCEDURE SAM_sPrdUpdate(IN p_PrdID VARCHAR(10), IN p_PrdDesc VARCHAR(100), IN p_PrdCtgy VARCHAR(10))
BEGIN
    UPDATE SAM_tPrdMst SET PrdDesc = p_PrdDesc, PrdType = p_PrdCtgy WHERE PrdID = p_PrdID;
    DELETE FROM SAM_tPrdIntRate WHERE PrdID = p_PrdID;
END //

CREATE OR REPLACE PROCEDURE SAM_sPrdIntRateIns(IN p_PrdID VARCHAR(20), IN p_EffDate VARCHAR(10), IN p_Type VARCHAR(10),
    IN p_DurSlabType VARCHAR(10), IN p_DurSlabLower VARCHAR(20), IN p_DurSlabUpper VARCHAR(20),
    IN p_AmtSlabType VARCHAR(10), IN p_AmtSlabLower VARCHAR(20), IN p_AmtSlabUpper VARCHAR(20),
    IN p_AmtPercentSlabType VARCHAR(10), IN p_AmtPercentSlabLower VARCHAR(20), IN p_AmtPercentSlabUpper VARCHAR(20),
    IN p_ROI VARCHAR(20), IN p_PenalROI VARCHAR(20), IN p_Penalty VARCHAR(20), IN p_ExpiryROI VARCHAR(20), IN p_PreClsROI VARCHAR(20))
BEGIN
    INSERT INTO SAM_tPrdIntRate (PrdID, EffDate, Type, DurSlabType, DurSlabLower, DurSlabUpper, AmtSlabType, AmtSlabLower, AmtSlabUpper,
                                 AmtPercentSlabType, AmtPercentSlabLower, AmtPercentSlabUpper, ROI, PenalROI, Penalty, ExpiryROI, PreClsROI)
    VALUES (p_PrdID, p_EffDate, p_Type, p_DurSlabType, p_DurSlabLower, p_DurSlabUpper, p_AmtSlabType, p_AmtSlabLower, p_AmtSlabUpper,
            p_AmtPercentSlabType, p_AmtPercentSlabLower, p_AmtPercentSlabUpper, p_ROI, p_PenalROI, p_Penalty, p_ExpiryROI, p_PreClsROI);
END //

-- The interest rates of a product.
CREATE OR REPLACE PROCEDURE LON_SPFetchIntDetl(IN p_PrdID VARCHAR(20))
BEGIN
    SELECT EffDate, Type, DurSlabType, DurSlabLower, DurSlabUpper, AmtSlabType, AmtSlabLower, AmtSlabUpper,
           AmtPercentSlabType, AmtPercentSlabLower, AmtPercentSlabUpper, ROI, PenalROI, Penalty, ExpiryROI, PreClsROI
      FROM SAM_tPrdIntRate WHERE PrdID = p_PrdID ORDER BY SlNo;
END //

-- A row when the product has interest rates.
CREATE OR REPLACE PROCEDURE LON_SPchkIntPrdid(IN p_PrdID VARCHAR(20))
BEGIN
    SELECT PrdID FROM SAM_tPrdIntRate WHERE PrdID = p_PrdID LIMIT 1;
END //

DELIMITER ;

-- Cash denominations
DELIMITER //

-- The notes and coins of a currency, highest value first.
CREATE OR REPLACE PROCEDURE FRW_sGetDenomValues(IN p_CyID VARCHAR(5))
BEGIN
    SELECT DenomID, DenomName, DenomVal FROM FRW_tDenomination WHERE CyID = p_CyID ORDER BY DenomVal DESC;
END //

DELIMITER ;

-- Customer images and data export
DELIMITER //

-- The approved image of a customer, purpose and type.
CREATE OR REPLACE PROCEDURE CUS_sImgExist(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30))
BEGIN
    SELECT CusID, Purpose, ImgType, ImgPath FROM CUS_tImgDetl WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
END //

-- Records an uploaded image to wait for approval; gives the row when it is recorded, and records
-- nothing when that customer, purpose and type already wait.
CREATE OR REPLACE PROCEDURE CUS_sInsImg(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30),
                                        IN p_ImgPath VARCHAR(200), IN p_CrtdBy VARCHAR(20))
BEGIN
    IF NOT EXISTS (SELECT 1 FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType) THEN
        INSERT INTO CUS_tImgDetlUnAuth (CusID, Purpose, ImgType, ImgPath, CrtdBy) VALUES (p_CusID, p_Purpose, p_ImgType, p_ImgPath, p_CrtdBy);
        SELECT CusID, Purpose, ImgType, ImgPath FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
    END IF;
END //

-- Removes an approved image; gives one row when it was there.
CREATE OR REPLACE PROCEDURE CUS_sDelImg(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30))
BEGIN
    DECLARE v_Deleted INT;
    DELETE FROM CUS_tImgDetl WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
    SET v_Deleted = ROW_COUNT();
    SELECT v_Deleted AS Deleted FROM DUAL WHERE v_Deleted > 0;
END //

CREATE OR REPLACE PROCEDURE CUS_sGetImgUploadPath()
BEGIN
    SELECT ImgUpPath FROM CUS_tImgConfig;
END //

-- The waiting image of a customer and type when someone other than p_UserID uploaded it.
CREATE OR REPLACE PROCEDURE CUS_sImgChUsrID(IN p_CusID VARCHAR(20), IN p_ImgType VARCHAR(30), IN p_UserID VARCHAR(20))
BEGIN
    SELECT CusID, ImgType, CrtdBy FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND ImgType = p_ImgType AND CrtdBy <> p_UserID;
END //

CREATE OR REPLACE PROCEDURE CUS_sImgSelUnAuth(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30))
BEGIN
    SELECT CusID, Purpose, ImgType, ImgPath FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
END //

-- Moves a waiting image into the approved ones; gives the approved row.
CREATE OR REPLACE PROCEDURE CUS_sApproveImg(IN p_CusID VARCHAR(20), IN p_Purpose VARCHAR(10), IN p_ImgType VARCHAR(30))
BEGIN
    DECLARE v_Approved INT;
    INSERT INTO CUS_tImgDetl (CusID, Purpose, ImgType, ImgPath)
    SELECT CusID, Purpose, ImgType, ImgPath FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
    SET v_Approved = ROW_COUNT();
    DELETE FROM CUS_tImgDetlUnAuth WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType;
    SELECT CusID, Purpose, ImgType, ImgPath FROM CUS_tImgDetl
     WHERE CusID = p_CusID AND Purpose = p_Purpose AND ImgType = p_ImgType AND v_Approved > 0;
END //

-- The bank's business date: the date its branches work on, the earliest when they differ.
CREATE OR REPLACE PROCEDURE SAM_sGetBussDt()
BEGIN
    SELECT DATE_FORMAT(MIN(BussDt), '%Y-%m-%d') AS BussDt FROM SAM_tBranch;
END //

DELIMITER ;

-- transaction look-ups
DELIMITER //

-- The product when the list (a menu id, or BPV, BPVST, GLST) offers it.
CREATE OR REPLACE PROCEDURE SAM_sSelPrdInList(IN p_ListID VARCHAR(10), IN p_PrdID VARCHAR(10))
BEGIN
    SELECT p.PrdDesc FROM SAM_tPrdList l JOIN SAM_tPrdMst p ON p.PrdID = l.PrdID
     WHERE l.ListID = p_ListID AND l.PrdID = p_PrdID;
END //

-- A GL head: a product of type GL.
CREATE OR REPLACE PROCEDURE SAM_sSelGLHead(IN p_GLHeadID VARCHAR(10))
BEGIN
    SELECT PrdDesc FROM SAM_tPrdMst WHERE PrdID = p_GLHeadID AND PrdType = 'GL';
END //

-- The GL head as a head of the product, one row an option type.
CREATE OR REPLACE PROCEDURE SAM_sSelPrdGLHead(IN p_GLHeadID VARCHAR(10), IN p_PrdID VARCHAR(10))
BEGIN
    SELECT g.PrdDesc, h.OptnTypeID FROM SAM_tPrdGLHead h JOIN SAM_tPrdMst g ON g.PrdID = h.GLHeadID
     WHERE h.GLHeadID = p_GLHeadID AND h.PrdID = p_PrdID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelAccount(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT c.CusName AS ApplicantName FROM SAM_tAcctMst a JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.BrID = p_BrID AND a.PrdID = p_PrdID AND a.AcctID = p_AcctID;
END //

-- The account when the GL head is a head of its product.
CREATE OR REPLACE PROCEDURE SAM_sSelAcctGLHead(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_GLHeadID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT c.CusName AS ApplicantName FROM SAM_tAcctMst a JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.BrID = p_BrID AND a.PrdID = p_PrdID AND a.AcctID = p_AcctID
       AND EXISTS (SELECT 1 FROM SAM_tPrdGLHead h WHERE h.PrdID = a.PrdID AND h.GLHeadID = p_GLHeadID);
END //

-- The due date (dd-mm-yyyy) of a loan account's first instalment not paid in full; the column is
-- left out when every instalment is paid.
CREATE OR REPLACE PROCEDURE LON_sSelDueDt(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT DATE_FORMAT((SELECT MIN(s.DueDt) FROM LON_tSchedule s
                         WHERE s.BrID = a.BrID AND s.PrdID = a.PrdID AND s.AcctID = a.AcctID
                           AND s.PaidAmt < s.Principal + s.Interest), '%d-%m-%Y') AS DueDt, c.CusName
      FROM SAM_tAcctMst a JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.BrID = p_BrID AND a.PrdID = p_PrdID AND a.AcctID = p_AcctID;
END //

-- The customer of each loan account numbered p_AcctID, at any branch, with post-dated cheques
-- still to be presented.
CREATE OR REPLACE PROCEDURE CLG_sSelPDCAcct(IN p_AcctID VARCHAR(20))
BEGIN
    SELECT c.CusName AS Cusname FROM SAM_tAcctMst a JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE a.AcctID = p_AcctID
       AND EXISTS (SELECT 1 FROM LON_tPDC d WHERE d.BrID = a.BrID AND d.PrdID = a.PrdID AND d.AcctID = a.AcctID
                                               AND d.Status = 'Pending');
END //

-- The loan account's post-dated cheques still to be presented, one row a cheque, with the
-- instalment it pays and the date it expires (a cheque is valid for three months from its date).
CREATE OR REPLACE PROCEDURE CLG_sSelPDCCheques(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT d.AcctID AS Acctid, c.CusName AS Memlname, CAST(d.Amount AS CHAR) AS EMIamt, d.PrdID,
           DATE_FORMAT(d.ChqDt, '%d-%m-%Y') AS ChequeDate, DATE_FORMAT(DATE_ADD(d.ChqDt, INTERVAL 3 MONTH), '%d-%m-%Y') AS ExpiryDt
      FROM LON_tPDC d
      JOIN SAM_tAcctMst a ON a.BrID = d.BrID AND a.PrdID = d.PrdID AND a.AcctID = d.AcctID
      JOIN CUS_tCusMst c ON c.CusID = a.CusID
     WHERE d.BrID = p_BrID AND d.PrdID = p_PrdID AND d.AcctID = p_AcctID AND d.Status = 'Pending'
     ORDER BY d.ChqDt;
END //

CREATE OR REPLACE PROCEDURE CLG_sSelDrwBank(IN p_BankCode VARCHAR(10))
BEGIN
    SELECT BnkName FROM CLG_tBank WHERE BankCode = p_BankCode;
END //

CREATE OR REPLACE PROCEDURE CLG_sSelDrwBankBr(IN p_BankCode VARCHAR(10), IN p_BankBrCode VARCHAR(10))
BEGIN
    SELECT OBBrName FROM CLG_tBankBr WHERE BankCode = p_BankCode AND BankBrCode = p_BankBrCode;
END //

-- The BRS (bank) accounts of a branch, through which its clearing goes.
CREATE OR REPLACE PROCEDURE CLG_sSelBRSAcct(IN p_BrID VARCHAR(10))
BEGIN
    SELECT a.AcctID FROM SAM_tAcctMst a JOIN SAM_tPrdMst p ON p.PrdID = a.PrdID
     WHERE a.BrID = p_BrID AND p.PrdType = 'BRS';
END //

-- The branch when it has a BRS account.
CREATE OR REPLACE PROCEDURE CLG_sSelClrBranch(IN p_BrID VARCHAR(10))
BEGIN
    SELECT b.BrName FROM SAM_tBranch b
     WHERE b.BrID = p_BrID
       AND EXISTS (SELECT 1 FROM SAM_tAcctMst a JOIN SAM_tPrdMst p ON p.PrdID = a.PrdID WHERE a.BrID = b.BrID AND p.PrdType = 'BRS');
END //

CREATE OR REPLACE PROCEDURE SAM_sSelOperation(IN p_OprID VARCHAR(10))
BEGIN
    SELECT OprName FROM SAM_tOprtn WHERE OprID = p_OprID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelOprProduct(IN p_OprID VARCHAR(10))
BEGIN
    SELECT OprName AS OprtnName, PrdID FROM SAM_tOprtn WHERE OprID = p_OprID AND PrdID IS NOT NULL;
END //

-- The operation when it has a settlement option at the branch on the menu.
CREATE OR REPLACE PROCEDURE SAM_sSelMnuOperation(IN p_MnuID VARCHAR(10), IN p_BrID VARCHAR(10), IN p_OprID VARCHAR(10))
BEGIN
    SELECT o.OprName FROM SAM_tOprtn o
     WHERE o.OprID = p_OprID
       AND EXISTS (SELECT 1 FROM SAM_tOprSetlmnt s WHERE s.OprID = o.OprID AND (s.BrID IS NULL OR s.BrID = p_BrID)
                                                     AND (s.MnuID IS NULL OR s.MnuID = p_MnuID));
END //

-- The drawee bank and branch of a MICR number.
CREATE OR REPLACE PROCEDURE CLG_sGetMICRBranchBank(IN p_MICRNo VARCHAR(9))
BEGIN
    SELECT r.BankCode, b.BnkName, r.BankBrCode, r.OBBrName FROM CLG_tBankBr r JOIN CLG_tBank b ON b.BankCode = r.BankCode
     WHERE r.MICRNo = p_MICRNo;
END //

-- Deletes a transaction of the branch's business date (dd-mm-yyyy) that is not yet authorised;
-- the number deleted.
CREATE OR REPLACE PROCEDURE SAM_sDelTxn(IN p_BrID VARCHAR(10), IN p_BusnsDt VARCHAR(10), IN p_TxnID VARCHAR(20))
BEGIN
    DELETE FROM SAM_tTxn
     WHERE BrID = p_BrID AND TxnDt = STR_TO_DATE(p_BusnsDt, '%d-%m-%Y') AND TxnID = p_TxnID AND AuthBy IS NULL;
    SELECT ROW_COUNT() AS Deleted;
END //

CREATE OR REPLACE PROCEDURE FRW_tGetchequeType()
BEGIN
    SELECT ChqTypeID, ChqTypeName FROM FRW_tChequeType ORDER BY ChqTypeID;
END //

-- The number of the branch's next draft for the operation, drawn on the account.
CREATE OR REPLACE PROCEDURE REM_sGetDDCurVal(IN p_BrID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    SELECT CAST(CurValue AS CHAR) AS CurValue FROM REM_tDDSeries WHERE BrID = p_BrID AND OprID = p_OprID AND AcctID = p_AcctID;
END //

-- Moves the series past the draft number just issued; the next number.
CREATE OR REPLACE PROCEDURE REM_sSetDDNextVal(IN p_BrID VARCHAR(10), IN p_OprID VARCHAR(10), IN p_CurValue BIGINT)
BEGIN
    UPDATE REM_tDDSeries SET CurValue = p_CurValue + 1 WHERE BrID = p_BrID AND OprID = p_OprID;
    SELECT CAST(CurValue AS CHAR) AS CurValue FROM REM_tDDSeries WHERE BrID = p_BrID AND OprID = p_OprID;
END //

CREATE OR REPLACE PROCEDURE REM_sGetAutoGenFlag()
BEGIN
    SELECT AutoGenFlag FROM REM_tParam;
END //

CREATE OR REPLACE PROCEDURE CLG_sSelClrType(IN p_ClrOption VARCHAR(10))
BEGIN
    SELECT ClrTypeID, ClrTypeName FROM CLG_tClrType WHERE ClrOption = p_ClrOption ORDER BY ClrTypeID;
END //

CREATE OR REPLACE PROCEDURE CLG_sSelClrTypeScr(IN p_ClrOption VARCHAR(10))
BEGIN
    SELECT ClrTypeID, ClrTypeName FROM CLG_tClrType WHERE ClrOption = p_ClrOption AND EntryScr = 'Y' ORDER BY ClrTypeID;
END //

CREATE OR REPLACE PROCEDURE CLG_sSelClrTypeOpenClose(IN p_ClrOption VARCHAR(10))
BEGIN
    SELECT ClrTypeID, ClrTypeName FROM CLG_tClrType WHERE ClrOption = p_ClrOption AND OpenCloseScr = 'Y' ORDER BY ClrTypeID;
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

-- Puts the branch's balances into buckets by the days from the value date to p_Dt of each balance
-- (its repricing, maturity or the earlier of both), replacing an earlier run of the same kind.
CREATE OR REPLACE PROCEDURE ALM_sBucket(IN p_ValueDt DATE, IN p_BrID VARCHAR(10), IN p_ALMType VARCHAR(10))
BEGIN
    DELETE FROM ALM_tResult WHERE BrID = p_BrID AND ValueDt = p_ValueDt AND ALMType = p_ALMType;
    INSERT INTO ALM_tResult (BrID, ValueDt, ALMType, Bucket, Amount)
    SELECT p_BrID, p_ValueDt, p_ALMType,
           CASE WHEN d <= 30 THEN '0-30' WHEN d <= 90 THEN '31-90' WHEN d <= 180 THEN '91-180'
                WHEN d <= 365 THEN '181-365' ELSE '>365' END AS Bucket, SUM(Balance)
    FROM (SELECT Balance, DATEDIFF(CASE p_ALMType WHEN 'IR' THEN RepriceDt WHEN 'Time' THEN MaturityDt
                                                  ELSE LEAST(COALESCE(RepriceDt, MaturityDt), MaturityDt) END, p_ValueDt) AS d
          FROM ALM_tBalance WHERE BrID = p_BrID AND (p_ALMType <> 'IR' OR RepriceDt IS NOT NULL)) b
    GROUP BY Bucket;
    SELECT COUNT(*) AS Balances FROM ALM_tBalance WHERE BrID = p_BrID AND (p_ALMType <> 'IR' OR RepriceDt IS NOT NULL);
END //

CREATE OR REPLACE PROCEDURE ALM_sIRALMCalc(IN p_ValueDt DATE, IN p_BrID VARCHAR(10))
BEGIN
    CALL ALM_sBucket(p_ValueDt, p_BrID, 'IR');
END //

CREATE OR REPLACE PROCEDURE ALM_sTimeALMCalc(IN p_ValueDt DATE, IN p_BrID VARCHAR(10))
BEGIN
    CALL ALM_sBucket(p_ValueDt, p_BrID, 'Time');
END //

CREATE OR REPLACE PROCEDURE ALM_sIRTimeALMCalc(IN p_ValueDt DATE, IN p_BrID VARCHAR(10))
BEGIN
    CALL ALM_sBucket(p_ValueDt, p_BrID, 'IRTime');
END //

-- End-of-day tasks
DELIMITER //

-- The entries an end-of-day task proposes, one row each, for EOD_sLdgrRows.
CREATE OR REPLACE PROCEDURE EOD_sPostInit()
BEGIN
    DROP TEMPORARY TABLE IF EXISTS tmp_EODPost;
    CREATE TEMPORARY TABLE tmp_EODPost (SlNo INT AUTO_INCREMENT PRIMARY KEY, BrID VARCHAR(10), PrdID VARCHAR(10), AcctID VARCHAR(20),
        CyID VARCHAR(5), TxnType CHAR(1), Amount DECIMAL(18,2), GLHeadID VARCHAR(20), TxnPrdID VARCHAR(10), TxnACNo VARCHAR(20));
END //

-- The entries of tmp_EODPost as one approved group of the branch (the next IGRP number): its
-- HeaderLdgr rows, its DetailLdgr rows (one each, joined by TxnID and HdrUnqID) and its voucher
-- (TransactionDetails). Nothing when there is no entry.
CREATE OR REPLACE PROCEDURE EOD_sLdgrRows(IN p_Ldgr VARCHAR(10), IN p_OprID VARCHAR(10), IN p_BrID VARCHAR(10), IN p_BusnsDt VARCHAR(30),
                                          IN p_LoginID VARCHAR(20), IN p_Narration VARCHAR(200))
BEGIN
    DECLARE v_Grp INT;
    IF EXISTS (SELECT 1 FROM tmp_EODPost) THEN
        INSERT INTO FRW_tSeq (Purpose, BrID, LastValue) VALUES ('IGRP', p_BrID, 1) ON DUPLICATE KEY UPDATE LastValue = LastValue + 1;
        SELECT LastValue INTO v_Grp FROM FRW_tSeq WHERE Purpose = 'IGRP' AND BrID = p_BrID;
        SELECT v_Grp AS InsGrpID, CONCAT(p_OprID, v_Grp, '-', SlNo) AS TxnID, SlNo AS HdrUnqID, p_Ldgr AS Ldgr, BrID, PrdID, AcctID,
               p_BrID AS OprBrID, p_OprID AS OprID, 'EOD' AS OprType, p_BusnsDt AS BusnsDt, CyID AS CyFK, CONCAT(p_OprID, v_Grp) AS JVNo,
               '' AS FASTxnID, 'Y' AS Approve, p_LoginID AS CrtdBy, p_BusnsDt AS CrtdDt, '0' AS MnLdgrInsGrpID, '0' AS MnLdgrInsGrpSlNo,
               '0' AS RVersion
          FROM tmp_EODPost ORDER BY SlNo;
        SELECT CONCAT(p_OprID, v_Grp, '-', SlNo) AS TxnID, SlNo AS HdrUnqID, p_Ldgr AS Ldgr, '1' AS OptnTypeID, TxnType, Amount, 'TRF' AS SetlmntID,
               p_OprID AS ContraOprtnID, BrID AS TxnBrID, TxnPrdID, TxnACNo, p_BusnsDt AS ValueDt, p_Narration AS Narration
          FROM tmp_EODPost ORDER BY SlNo;
        SELECT p_BrID AS OprtngBrID, 'JV' AS VchType, CONCAT(p_OprID, v_Grp) AS VchNo, PrdID, GLHeadID, AcctID, BrID AS AcctBrID,
               p_BusnsDt AS ValDt, TxnType, IF(TxnType = 'D', Amount, 0) AS DrAmt, IF(TxnType = 'C', Amount, 0) AS CrAmt, CyID,
               p_Narration AS Narration, p_OprID AS InitFrom
          FROM tmp_EODPost ORDER BY SlNo;
    END IF;
END //

-- The P&L transfer of the branch: each income or expense account with a balance is emptied into
-- the branch's P&L account, which takes the opposite side.
CREATE OR REPLACE PROCEDURE PL_sGetLdgrDetl(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10))
BEGIN
    CALL EOD_sPostInit();
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT a.BrID, a.PrdID, a.AcctID, a.CyID, IF(a.Baln > 0, 'D', 'C'), ABS(a.Baln), l.GLHeadID, p.PrdID, p.AcctID
      FROM PL_tLdgrAcct l
      JOIN SAM_tInstAcct a ON a.BrID = l.BrID AND a.PrdID = l.PrdID AND a.AcctID = l.AcctID
      JOIN PL_tLdgrAcct p ON p.BrID = l.BrID AND p.PLAcct = 'Y'
     WHERE l.BrID = p_BrID AND l.PLAcct = 'N' AND a.Baln <> 0
     ORDER BY l.PrdID, l.AcctID;
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT p.BrID, p.PrdID, p.AcctID, pa.CyID, IF(e.TxnType = 'D', 'C', 'D'), e.Amount, p.GLHeadID, e.PrdID, e.AcctID
      FROM tmp_EODPost e
      JOIN PL_tLdgrAcct p ON p.BrID = e.BrID AND p.PLAcct = 'Y'
      JOIN SAM_tInstAcct pa ON pa.BrID = p.BrID AND pa.PrdID = p.PrdID AND pa.AcctID = p.AcctID
     ORDER BY e.SlNo;
    CALL EOD_sLdgrRows('PL', 'PLTRF', p_BrID, p_ValueDt, p_LoginID, 'P&L transfer');
END //

-- The interest accrued on the branch's accounts of the purpose up to p_Busndt, each against its
-- interest account; the accrual is kept (AccruedAmt) and the next one runs from p_Busndt.
CREATE OR REPLACE PROCEDURE IRC_sAccruProposal(IN p_BrID VARCHAR(10), IN p_Busndt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_Purpose VARCHAR(20))
BEGIN
    CALL EOD_sPostInit();
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT r.BrID, r.PrdID, r.AcctID, a.CyID, IF(r.Purpose = 'ODPROPOSAL', 'D', 'C'),
           ROUND(ABS(a.Baln) * r.Rate / 100 * DATEDIFF(p_Busndt, r.FromDt) / 365, 2), r.GLHeadID, r.IntPrdID, r.IntAcctID
      FROM IRC_tAccrual r JOIN SAM_tInstAcct a ON a.BrID = r.BrID AND a.PrdID = r.PrdID AND a.AcctID = r.AcctID
     WHERE r.BrID = p_BrID AND r.Purpose = p_Purpose AND ROUND(ABS(a.Baln) * r.Rate / 100 * DATEDIFF(p_Busndt, r.FromDt) / 365, 2) > 0
     ORDER BY r.PrdID, r.AcctID;
    CALL IRC_sAccruContra(p_Purpose);
    UPDATE IRC_tAccrual r JOIN tmp_EODPost e ON e.BrID = r.BrID AND e.PrdID = r.PrdID AND e.AcctID = r.AcctID
       SET r.AccruedAmt = e.Amount, r.FromDt = p_Busndt
     WHERE r.Purpose = p_Purpose;
    CALL EOD_sLdgrRows('IRC', 'ACCRU', p_BrID, p_Busndt, p_LoginID, p_Purpose);
END //

-- The interest accounts' side of the accruals in tmp_EODPost.
CREATE OR REPLACE PROCEDURE IRC_sAccruContra(IN p_Purpose VARCHAR(20))
BEGIN
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT e.BrID, r.IntPrdID, r.IntAcctID, e.CyID, IF(e.TxnType = 'D', 'C', 'D'), e.Amount, r.IntGLHeadID, e.PrdID, e.AcctID
      FROM tmp_EODPost e JOIN IRC_tAccrual r ON r.BrID = e.BrID AND r.PrdID = e.PrdID AND r.AcctID = e.AcctID AND r.Purpose = p_Purpose
     ORDER BY e.SlNo;
END //

-- Takes back the branch's accruals still posted, each on the side opposite to its proposal.
CREATE OR REPLACE PROCEDURE IRC_sAccruReversal(IN p_BrID VARCHAR(10), IN p_Busndt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_Purpose VARCHAR(20))
BEGIN
    CALL EOD_sPostInit();
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT r.BrID, r.PrdID, r.AcctID, a.CyID, IF(r.Purpose = 'ODPROPOSAL', 'C', 'D'), r.AccruedAmt, r.GLHeadID, r.IntPrdID, r.IntAcctID
      FROM IRC_tAccrual r JOIN SAM_tInstAcct a ON a.BrID = r.BrID AND a.PrdID = r.PrdID AND a.AcctID = r.AcctID
     WHERE r.BrID = p_BrID AND r.AccruedAmt > 0
     ORDER BY r.Purpose, r.PrdID, r.AcctID;
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT e.BrID, r.IntPrdID, r.IntAcctID, e.CyID, IF(e.TxnType = 'D', 'C', 'D'), e.Amount, r.IntGLHeadID, e.PrdID, e.AcctID
      FROM tmp_EODPost e JOIN IRC_tAccrual r ON r.BrID = e.BrID AND r.PrdID = e.PrdID AND r.AcctID = e.AcctID AND r.AccruedAmt > 0
     ORDER BY e.SlNo;
    UPDATE IRC_tAccrual SET AccruedAmt = 0 WHERE BrID = p_BrID AND AccruedAmt > 0;
    CALL EOD_sLdgrRows('IRC', 'ACCRUREV', p_BrID, p_Busndt, p_LoginID, p_Purpose);
END //

-- Renews the term deposits due on p_BusnsDt: those of the screen's DataSet XML (its
-- DEP_tDepAcctMst rows), or with no XML every one of the branch and product (or the one account).
-- Each renewed deposit is credited its interest for the term from its interest account and runs
-- another period. A screen call that is not approved only proposes the entries.
CREATE OR REPLACE PROCEDURE ARC_sAutoRenewal(IN p_BusnsDt VARCHAR(30), IN p_ValueDt VARCHAR(30), IN p_UsrID VARCHAR(20), IN p_BrID VARCHAR(10),
        IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_Approve CHAR(1), IN p_DsXML LONGTEXT, IN p_Source VARCHAR(10))
BEGIN
    DECLARE n, i INT;
    DROP TEMPORARY TABLE IF EXISTS tmp_ARCAcct;
    CREATE TEMPORARY TABLE tmp_ARCAcct (BrID VARCHAR(10), PrdID VARCHAR(10), AcctID VARCHAR(20));
    IF IFNULL(p_DsXML, '') = '' THEN
        INSERT INTO tmp_ARCAcct SELECT BrID, PrdID, AcctID FROM DEP_tDepAcctMst
         WHERE BrID = p_BrID AND PrdID = p_PrdID AND (IFNULL(p_AcctID, '') = '' OR AcctID = p_AcctID);
    ELSE
        SET n = ExtractValue(p_DsXML, 'count(//DEP_tDepAcctMst)'), i = 1;
        WHILE i <= n DO
            INSERT INTO tmp_ARCAcct VALUES (ExtractValue(p_DsXML, CONCAT('/descendant::DEP_tDepAcctMst[', i, ']/BrID')),
                ExtractValue(p_DsXML, CONCAT('/descendant::DEP_tDepAcctMst[', i, ']/PrdID')),
                ExtractValue(p_DsXML, CONCAT('/descendant::DEP_tDepAcctMst[', i, ']/AcctID')));
            SET i = i + 1;
        END WHILE;
    END IF;
    CALL EOD_sPostInit();
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT d.BrID, d.PrdID, d.AcctID, a.CyID, 'C', ROUND(d.DepAmt * d.IntRate / 100 * d.PeriodDays / 365, 2), d.GLHeadID, d.IntPrdID, d.IntAcctID
      FROM tmp_ARCAcct t
      JOIN DEP_tDepAcctMst d ON d.BrID = t.BrID AND d.PrdID = t.PrdID AND d.AcctID = t.AcctID
      JOIN SAM_tInstAcct a ON a.BrID = d.BrID AND a.PrdID = d.PrdID AND a.AcctID = d.AcctID
     WHERE d.AutoRenew = 'Y' AND d.MaturityDt <= p_BusnsDt
     ORDER BY d.BrID, d.PrdID, d.AcctID;
    INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
    SELECT e.BrID, d.IntPrdID, d.IntAcctID, e.CyID, 'D', e.Amount, d.IntGLHeadID, e.PrdID, e.AcctID
      FROM tmp_EODPost e JOIN DEP_tDepAcctMst d ON d.BrID = e.BrID AND d.PrdID = e.PrdID AND d.AcctID = e.AcctID
     ORDER BY e.SlNo;
    IF IFNULL(p_Source, '') <> 'SCR' OR p_Approve = 'Y' THEN
        UPDATE DEP_tDepAcctMst d JOIN tmp_EODPost e ON e.BrID = d.BrID AND e.PrdID = d.PrdID AND e.AcctID = d.AcctID
           SET d.DepAmt = d.DepAmt + e.Amount, d.MaturityDt = DATE_ADD(d.MaturityDt, INTERVAL d.PeriodDays DAY);
    END IF;
    CALL EOD_sLdgrRows('DEP', 'ARENEW', IF(IFNULL(p_BrID, '') = '', (SELECT MIN(BrID) FROM tmp_ARCAcct), p_BrID), p_BusnsDt, p_UsrID, 'Deposit renewal');
END //

-- The lines of a screen's journal (its ITEMDET rows: BrID, PrdID, AcctID, TxnType D or C,
-- TxnAmount, GLHeadID) as entries of tmp_EODPost.
CREATE OR REPLACE PROCEDURE EOD_sScrLines(IN p_Xml LONGTEXT)
BEGIN
    DECLARE n, i INT;
    CALL EOD_sPostInit();
    SET n = ExtractValue(p_Xml, 'count(//ITEMDET)'), i = 1;
    WHILE i <= n DO
        INSERT INTO tmp_EODPost (BrID, PrdID, AcctID, CyID, TxnType, Amount, GLHeadID, TxnPrdID, TxnACNo)
        SELECT a.BrID, a.PrdID, a.AcctID, a.CyID, ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/TxnType')),
               CAST(ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/TxnAmount')) AS DECIMAL(18,2)),
               ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/GLHeadID')), '', ''
          FROM SAM_tInstAcct a
         WHERE a.BrID = ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/BrID'))
           AND a.PrdID = ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/PrdID'))
           AND a.AcctID = ExtractValue(p_Xml, CONCAT('/descendant::ITEMDET[', i, ']/AcctID'));
        SET i = i + 1;
    END WHILE;
END //

-- The journal, dividend, fixed-asset and cash entries of a screen, as one group of the branch.
CREATE OR REPLACE PROCEDURE JL_sGetLdgrDetl(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_Xml LONGTEXT)
BEGIN
    CALL EOD_sScrLines(p_Xml);
    CALL EOD_sLdgrRows('JL', 'JLPOST', p_BrID, p_ValueDt, p_LoginID, 'Journal');
END //

CREATE OR REPLACE PROCEDURE JL_sGetLdgrDetl_DIV(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_Xml LONGTEXT)
BEGIN
    CALL EOD_sScrLines(p_Xml);
    CALL EOD_sLdgrRows('JL', 'JLDIV', p_BrID, p_ValueDt, p_LoginID, 'Dividend');
END //

CREATE OR REPLACE PROCEDURE FAM_sGetLdgrDetl(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_Xml LONGTEXT)
BEGIN
    CALL EOD_sScrLines(p_Xml);
    CALL EOD_sLdgrRows('FAM', 'FAMPOST', p_BrID, p_ValueDt, p_LoginID, 'Fixed assets');
END //

CREATE OR REPLACE PROCEDURE FAM_sGetLdgrDetlDEP(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_Xml LONGTEXT)
BEGIN
    CALL EOD_sScrLines(p_Xml);
    CALL EOD_sLdgrRows('DEP', 'FAMDEP', p_BrID, p_ValueDt, p_LoginID, 'Fixed assets');
END //

CREATE OR REPLACE PROCEDURE JLCash_sGetLdgrDetl(IN p_ValueDt VARCHAR(30), IN p_LoginID VARCHAR(20), IN p_BrID VARCHAR(10), IN p_Xml LONGTEXT)
BEGIN
    CALL EOD_sScrLines(p_Xml);
    CALL EOD_sLdgrRows('CSH', 'JLCASH', p_BrID, p_ValueDt, p_LoginID, 'Cash journal');
END //

-- The distinct debit accounts of the branch's standing instructions due on p_BusnsDt and not yet
-- run that day.
CREATE OR REPLACE PROCEDURE SAM_sSelSIDistAcct(IN p_BrID VARCHAR(10), IN p_BusnsDt VARCHAR(30))
BEGIN
    SELECT DISTINCT DrPrdID AS PrdID, DrAcctID AS AcctID FROM SI_tSettings
     WHERE BrID = p_BrID AND NextDt <= p_BusnsDt AND (LastRunDt IS NULL OR LastRunDt < p_BusnsDt)
     ORDER BY DrPrdID, DrAcctID;
END //

-- The due instructions of one debit account, with the type of their credit operation.
CREATE OR REPLACE PROCEDURE SAM_sSelCrAccts(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_BusnsDt VARCHAR(30))
BEGIN
    SELECT s.SIID, s.DrBOID, s.CrBOID, s.AmtSetlmnt, s.DrBrID, s.CrBrID, s.DrPrdID, s.CrPrdID, s.DrAcctID, s.CrAcctID, s.TxnAmount,
           IFNULL(t.OprType, '') AS OprtnType
      FROM SI_tSettings s LEFT JOIN SAM_tOprType t ON t.OprID = s.CrBOID
     WHERE s.BrID = p_BrID AND s.DrPrdID = p_PrdID AND s.DrAcctID = p_AcctID AND s.NextDt <= p_BusnsDt
       AND (s.LastRunDt IS NULL OR s.LastRunDt < p_BusnsDt)
     ORDER BY s.SIID;
END //

-- The ledger (the type of its product: DEP, LON, ...) an operation posts to.
CREATE OR REPLACE PROCEDURE SAM_sSelPayOutCrLdgr(IN p_OprID VARCHAR(10))
BEGIN
    SELECT p.PrdType FROM SAM_tOprtn o JOIN SAM_tPrdType p ON p.PrdID = o.PrdID WHERE o.OprID = p_OprID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelPayOutOppSetlmnt(IN p_SetlmntID VARCHAR(10))
BEGIN
    SELECT SetlmntName FROM SAM_tSetlmntOptn WHERE SetlmntID = p_SetlmntID;
END //

-- The main head of an operation on an account (OptnType, OptnTypeID) with its general-ledger head
-- and side, which the instruction's amount is taken up by.
CREATE OR REPLACE PROCEDURE SAM_sSIDrOprAcctDetl(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_OprID VARCHAR(10),
                                                 IN p_Amount DECIMAL(18,2))
BEGIN
    SELECT h.GLHeadName AS OptnType, h.OptnTypeID, g.GLHeadID, g.GLHeadIdCD AS GLHeadIDCD
      FROM SAM_tOprHead h JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
     WHERE h.OprID = p_OprID AND h.MainHead = 'Y'
     ORDER BY h.SlNo;
END //

-- The heads of the credit operation on the credit account, with their general-ledger heads.
CREATE OR REPLACE PROCEDURE SAM_sSelSICrOprAcctDetl(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_OprID VARCHAR(10))
BEGIN
    SELECT h.GLHeadName AS OptnType, h.OptnTypeID, g.GLHeadID, g.GLHeadIdCD AS GLHeadIDCD
      FROM SAM_tOprHead h JOIN SAM_tOprGLHead g ON g.OprID = h.OprID AND g.OptnTypeID = h.OptnTypeID
     WHERE h.OprID = p_OprID
     ORDER BY h.SlNo;
END //

-- Records the run of a standing instruction on p_BusnsDt: executed (S, it is next due
-- FreqMonths later) or failed (F).
CREATE OR REPLACE PROCEDURE SI_sUPDTSKStat(IN p_BrID VARCHAR(10), IN p_SIID VARCHAR(20), IN p_TxnBrID VARCHAR(10), IN p_CrOprID VARCHAR(10),
                                           IN p_TxnAcctID VARCHAR(20), IN p_Status CHAR(1), IN p_BusnsDt VARCHAR(30))
BEGIN
    UPDATE SI_tSettings
       SET Status = p_Status, LastRunDt = p_BusnsDt,
           NextDt = IF(p_Status = 'S', DATE_ADD(NextDt, INTERVAL FreqMonths MONTH), NextDt)
     WHERE SIID = p_SIID;
END //

CREATE OR REPLACE PROCEDURE SAM_sPayOutTypeDetl(IN p_PayOutTypeID VARCHAR(10))
BEGIN
    SELECT t.DrBOID, t.CrBOID, t.AmtLdgr, t.AmtSetlmnt, IFNULL(o.SetlmntName, '') AS SetlmntName, t.AmtField
      FROM SAM_tPayOutType t LEFT JOIN SAM_tSetlmntOptn o ON o.SetlmntID = t.AmtSetlmnt
     WHERE t.PayOutTypeID = p_PayOutTypeID;
END //

-- The pay-outs of the branch (or of one paying account) or its excess credits, with the
-- paying account's balance as their amount.
CREATE OR REPLACE PROCEDURE SAM_sSelPayOutRows(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_Excess CHAR(1))
BEGIN
    SELECT p.PayOutTypeID AS PayOutType, t.DrBOID, t.CrBOID, t.AmtLdgr, t.AmtSetlmnt, IFNULL(o.SetlmntName, '') AS SetlmntName, t.AmtField,
           p.BrID AS DrBrID, p.DrPrdID, p.DrAcctID, p.CrBrID, p.CrPrdID, p.CrAcctID, a.Baln AS TxnAmount, p.CreditPercentage
      FROM SAM_tPayOutAcct p
      JOIN SAM_tPayOutType t ON t.PayOutTypeID = p.PayOutTypeID
      JOIN SAM_tInstAcct a ON a.BrID = p.BrID AND a.PrdID = p.DrPrdID AND a.AcctID = p.DrAcctID
      LEFT JOIN SAM_tSetlmntOptn o ON o.SetlmntID = t.AmtSetlmnt
     WHERE p.BrID = p_BrID AND p.Excess = p_Excess AND a.Baln > 0
       AND (IFNULL(p_PrdID, '') = '' OR p.DrPrdID = p_PrdID) AND (IFNULL(p_AcctID, '') = '' OR p.DrAcctID = p_AcctID)
     ORDER BY p.DrPrdID, p.DrAcctID, p.CrAcctID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelPayOutAccts(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_BusnsDt VARCHAR(30))
BEGIN
    CALL SAM_sSelPayOutRows(p_BrID, p_PrdID, p_AcctID, 'N');
END //

CREATE OR REPLACE PROCEDURE SAM_sSelPayOutExcessAmtCr(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20))
BEGIN
    CALL SAM_sSelPayOutRows(p_BrID, p_PrdID, p_AcctID, 'Y');
END //

-- The distribution accounts of the branch: the accounts whose balance is shared out.
CREATE OR REPLACE PROCEDURE SAM_sSelPayOutDistAcct(IN p_BrID VARCHAR(10))
BEGIN
    SELECT DISTINCT DrPrdID AS PrdID, DrAcctID AS AcctID FROM SAM_tPayOutAcct WHERE BrID = p_BrID AND Excess = 'Y' ORDER BY DrPrdID, DrAcctID;
END //

-- The main head of an operation on the paying account, with its general-ledger head and side.
CREATE OR REPLACE PROCEDURE SAM_sSelPayOutDrOprAcctDetl(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_OprID VARCHAR(10),
                                                        IN p_AmtField VARCHAR(20))
BEGIN
    CALL SAM_sSIDrOprAcctDetl(p_BrID, p_PrdID, p_AcctID, p_OprID, 0);
END //

CREATE OR REPLACE PROCEDURE SAM_sSelPayOutCrOprAcctDetl(IN p_BrID VARCHAR(10), IN p_PrdID VARCHAR(10), IN p_AcctID VARCHAR(20), IN p_OprID VARCHAR(10))
BEGIN
    CALL SAM_sSelSICrOprAcctDetl(p_BrID, p_PrdID, p_AcctID, p_OprID);
END //

-- The types and ledgers of a pay-out's debit and credit operations.
CREATE OR REPLACE PROCEDURE SAM_sSelPayOutOprLdgr(IN p_CrOprID VARCHAR(10), IN p_DrOprID VARCHAR(10))
BEGIN
    SELECT IFNULL((SELECT OprType FROM SAM_tOprType WHERE OprID = p_DrOprID), '') AS DrOprtnType,
           IFNULL((SELECT OprType FROM SAM_tOprType WHERE OprID = p_CrOprID), '') AS CrOprtnType,
           IFNULL((SELECT p.PrdType FROM SAM_tOprtn o JOIN SAM_tPrdType p ON p.PrdID = o.PrdID WHERE o.OprID = p_DrOprID), '') AS DrLdgr,
           IFNULL((SELECT p.PrdType FROM SAM_tOprtn o JOIN SAM_tPrdType p ON p.PrdID = o.PrdID WHERE o.OprID = p_CrOprID), '') AS CrLdgr;
END //

DELIMITER ;
