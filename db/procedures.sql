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

-- transaction look-ups
-- The settlement options of an operation at a branch and on a menu.
CREATE OR REPLACE PROCEDURE SAM_sSelOprsSetlmntOptns(IN p_OprID VARCHAR(10), IN p_BrID VARCHAR(10), IN p_MnuID VARCHAR(10))
BEGIN
    SELECT o.SetlmntID, o.SetlmntName, o.GLHeadIdCD, o.GLHeadID, o.GLHeadGrp, o.AutoCr, o.IDHID, o.VchType
      FROM SAM_tOprSetlmnt s JOIN SAM_tSetlmntOptn o ON o.SetlmntID = s.SetlmntID
     WHERE s.OprID = p_OprID AND (s.BrID IS NULL OR s.BrID = p_BrID) AND (s.MnuID IS NULL OR s.MnuID = p_MnuID)
     ORDER BY o.SetlmntID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelBrName(IN p_BrID VARCHAR(10))
BEGIN
    SELECT BrName FROM SAM_tBranch WHERE BrID = p_BrID;
END //

CREATE OR REPLACE PROCEDURE SAM_sSelProductName(IN p_PrdID VARCHAR(10))
BEGIN
    SELECT PrdDesc FROM SAM_tPrdMst WHERE PrdID = p_PrdID;
END //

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
