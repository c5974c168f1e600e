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

-- The next number of a series (Value, ClientVal with the series' prefix and suffix, ErrMsg); 1 for a new series.
CREATE OR REPLACE PROCEDURE FRW_sSeqGetNext(IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10))
BEGIN
    SELECT COALESCE(MAX(LastValue), 0) + 1 AS Value,
           CONCAT(COALESCE(MAX(Prefix), ''), COALESCE(MAX(LastValue), 0) + 1, COALESCE(MAX(Suffix), '')) AS ClientVal, '' AS ErrMsg
      FROM FRW_tSeq WHERE Purpose = p_Purpose AND BrID = p_BrID;
END //

-- Takes number p_Value of a series, or the next free one when it is taken (Changed '1').
CREATE OR REPLACE PROCEDURE FRW_sSeqSetNext(IN p_Value VARCHAR(20), IN p_Purpose VARCHAR(30), IN p_BrID VARCHAR(10))
BEGIN
    DECLARE v_Last INT DEFAULT 0;
    DECLARE v_Value INT;
    SELECT COALESCE(MAX(LastValue), 0) INTO v_Last FROM FRW_tSeq WHERE Purpose = p_Purpose AND BrID = p_BrID FOR UPDATE;
    SET v_Value = IF(CAST(p_Value AS INT) > v_Last, CAST(p_Value AS INT), v_Last + 1);
    INSERT INTO FRW_tSeq (Purpose, BrID, LastValue) VALUES (p_Purpose, p_BrID, v_Value)
        ON DUPLICATE KEY UPDATE LastValue = v_Value;
    SELECT v_Value AS Value, IF(v_Value = CAST(p_Value AS INT), '0', '1') AS Changed;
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
    SELECT d.TxnID, d.Ldgr, d.TxnType, d.Amount FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    UPDATE tmp_LdgrHdr h JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.Ldgr = h.Ldgr AND s.TxnID = h.TxnID
       SET h.BrID = s.BrID, h.PrdID = s.PrdID, h.AcctID = s.AcctID, h.Approve = s.Approve;
    CALL SAM_sLdgrBaln(-1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;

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
      JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.Ldgr = h.Ldgr AND s.BrID = h.BrID AND s.PrdID = h.PrdID AND s.AcctID = h.AcctID AND s.Approve = 'N'
       SET d.TxnID = s.TxnID
     WHERE TRIM(h.TxnID) = '';
    UPDATE tmp_LdgrHdr h
      JOIN SAM_tInstLdgrHdr s ON s.InsGrpID = h.InsGrpID AND s.Ldgr = h.Ldgr AND s.BrID = h.BrID AND s.PrdID = h.PrdID AND s.AcctID = h.AcctID AND s.Approve = 'N'
       SET h.TxnID = s.TxnID
     WHERE TRIM(h.TxnID) = '';
    -- An entry posted again (an approval, a modification) takes the place of the one already there.
    DROP TEMPORARY TABLE IF EXISTS tmp_LdgrOld;
    CREATE TEMPORARY TABLE tmp_LdgrOld AS
    SELECT s.InsGrpID, s.Ldgr, s.TxnID, s.BrID, s.PrdID, s.AcctID, s.Approve
      FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;
    UPDATE SAM_tInstAcct a
      JOIN (SELECT o.BrID, o.PrdID, o.AcctID, SUM(IF(d.TxnType = 'C', d.Amount, -d.Amount)) AS Net
              FROM tmp_LdgrOld o JOIN SAM_tInstLdgrDet d ON d.InsGrpID = o.InsGrpID AND d.Ldgr = o.Ldgr AND d.TxnID = o.TxnID
             WHERE o.Approve = 'Y'
             GROUP BY o.BrID, o.PrdID, o.AcctID) t ON a.BrID = t.BrID AND a.PrdID = t.PrdID AND a.AcctID = t.AcctID
      LEFT JOIN SAM_tPrdType p ON p.PrdID = a.PrdID
       SET a.Baln = a.Baln - t.Net * IF(p.BalnType = 'D', -1, 1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrOld o ON o.InsGrpID = d.InsGrpID AND o.Ldgr = d.Ldgr AND o.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrOld o ON o.InsGrpID = s.InsGrpID AND o.Ldgr = s.Ldgr AND o.TxnID = s.TxnID;
    INSERT INTO SAM_tInstLdgrHdr (InsGrpID, TxnID, Ldgr, BrID, PrdID, AcctID, OprBrID, OprID, OprType, BusnsDt, CyID, JVNo, FASTxnID,
                                  Approve, CrtdBy, CrtdDt, LstApprvdBy, LstApprvdDt)
    SELECT InsGrpID, TxnID, Ldgr, BrID, PrdID, AcctID, OprBrID, OprID, OprType, BusnsDt, CyID, JVNo, FASTxnID, IF(Approve = 'Y', 'Y', 'N'),
           CrtdBy, CrtdDt, IF(Approve = 'Y', CrtdBy, NULL), IF(Approve = 'Y', CrtdDt, NULL)
      FROM tmp_LdgrHdr;
    INSERT INTO SAM_tInstLdgrDet (InsGrpID, Ldgr, TxnID, SlNo, OptnTypeID, TxnType, Amount, SetlmntID, ContraOprtnID, TxnBrID, TxnPrdID,
                                  TxnACNo, ValueDt, Narration)
    SELECT h.InsGrpID, d.Ldgr, d.TxnID, d.SlNo, d.OptnTypeID, d.TxnType, d.Amount, d.SetlmntID, d.ContraOprtnID, d.TxnBrID, d.TxnPrdID,
           d.TxnACNo, d.ValueDt, d.Narration
      FROM tmp_LdgrDet d JOIN tmp_LdgrHdr h ON h.TxnID = d.TxnID AND h.Ldgr = d.Ldgr;
    CALL SAM_sLdgrBaln(1);
    SELECT '-1' AS Status, '' AS MsgCode;
END //

-- Links the voucher's FAS transaction to the posted group.
CREATE OR REPLACE PROCEDURE SAM_sILFASTxnID_UPD(IN p_FASXml LONGTEXT, IN p_InsGrpID VARCHAR(20), IN p_BusnDt VARCHAR(30), IN p_FASTxnID VARCHAR(20))
BEGIN
    UPDATE SAM_tInstLdgrHdr SET FASTxnID = p_FASTxnID WHERE InsGrpID = p_InsGrpID;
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
    SELECT InsGrpID, Ldgr, TxnID, BrID, PrdID, AcctID, Approve FROM SAM_tInstLdgrHdr
     WHERE InsGrpID = p_InsGrpID AND OprBrID = p_OprBrID AND (p_UnAuth <> 'Y' OR Approve <> 'Y');
    CREATE TEMPORARY TABLE tmp_LdgrDet AS
    SELECT d.TxnID, d.Ldgr, d.TxnType, d.Amount FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    CALL SAM_sLdgrBaln(-1);
    DELETE d FROM SAM_tInstLdgrDet d JOIN tmp_LdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID;
    DELETE s FROM SAM_tInstLdgrHdr s JOIN tmp_LdgrHdr h ON h.InsGrpID = s.InsGrpID AND h.Ldgr = s.Ldgr AND h.TxnID = s.TxnID;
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
      FROM SAM_tInstLdgrHdr h JOIN SAM_tInstLdgrDet d ON d.InsGrpID = h.InsGrpID AND d.Ldgr = h.Ldgr AND d.TxnID = h.TxnID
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

DELIMITER ;
