-- Reference rows the program needs to start: the bank, its branch and business date, and one user
-- of each kind. Passwords are stored as the program hashes them: MD5(password + Global_asax.Salt).

INSERT INTO SAM_tInitVar (Version) VALUES ('1');

INSERT INTO SAM_tBank (BnkID, BnkName, CmpName) VALUES ('WB', 'Welnono Bank', 'Welnono Banking Ltd');

INSERT INTO SAM_tBranch (BrID, BnkID, BrName, BrLCy, BussDt) VALUES ('1', 'WB', 'Head Office', 'INR', CURDATE());

INSERT INTO SAM_tBrURL (BrID, URL) VALUES ('1', '127.0.0.1'), ('1', 'localhost');

-- Staff user "admin", password "Welnono@1".
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang)
VALUES ('admin', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '1', 'en-US');

-- The staff user under which customers work (the UserType setting); no password logs it in.
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang)
VALUES ('mem999', '', 'A', DATE_ADD(CURDATE(), INTERVAL 10 YEAR), 'MEMBER', '1', 'en-US');

-- Customer "CUS001", password "Welnono@1" (stored as StrManip.Encrypt makes it: SHA-256 in hex).
INSERT INTO CES_tUser (CusID, Pwd, BrID) VALUES ('CUS001', SHA2('Welnono@1', 256), '1');

INSERT INTO SAM_tUserGroup (GrpID, GrpName) VALUES ('ADMIN', 'Administrator'), ('TELLER', 'Teller'), ('MEMBER', 'Member');
INSERT INTO SAM_tUserRole (UserID, GrpID) VALUES ('admin', 'ADMIN'), ('admin', 'TELLER'), ('mem999', 'MEMBER');

-- Modules, groups and screens, and what each role may open.
INSERT INTO SAM_tMenu (MnuID, ParentID, MnuLevel, MnuName, ProgramName, ScreenID, Acronym, MenuSlNo) VALUES
    ('SAM', NULL, 1, 'Security', '', '', NULL, 1),
    ('SAMUSR', 'SAM', 2, 'User', '', '', NULL, 1),
    ('SAMPWD', 'SAMUSR', 3, 'Change Password', 'UI_ChangePassword.aspx', 'SAMPWD', 'CHPWD', 1),
    ('SAMDAY', 'SAMUSR', 3, 'Change Working Date', 'UI_ChangeDate.aspx', 'SAMDAY', 'CHDT', 2);
INSERT INTO SAM_tRoleMenu (GrpID, MnuID, AccessRights) VALUES
    ('ADMIN', 'SAM', 'ADEV'), ('ADMIN', 'SAMUSR', 'ADEV'), ('ADMIN', 'SAMPWD', 'ADEV'), ('ADMIN', 'SAMDAY', 'ADEV'),
    ('TELLER', 'SAM', 'V'), ('TELLER', 'SAMUSR', 'V'), ('TELLER', 'SAMPWD', 'V');

INSERT INTO SAM_tMarquee (BrID, Msg) VALUES (NULL, 'Welcome to Welnono Bank');

INSERT INTO SAM_tLang (LangID, LangName) VALUES ('en-US', 'English'), ('es-ES', 'Espanol');
INSERT INTO FRW_tSelQuery (Purpose, Query, QryType) VALUES ('Lang', 'SELECT LangName, LangID FROM SAM_tLang ORDER BY LangName', 'Q');

-- Staff user "diruser" logs in through the directory (db/directory.ldif) with "Welnono@1"; its row
-- holds the password as Mainlogin checks it: MD5(StrManip.Encrypt(password) + salt).
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang)
VALUES ('diruser', MD5(CONCAT(SHA2('Welnono@1', 256), 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'TELLER', '1', 'en-US');
INSERT INTO SAM_tUserRole (UserID, GrpID) VALUES ('diruser', 'TELLER');

INSERT INTO SAM_tAddressType (AddType, AddDesc) VALUES ('RES', 'Residence'), ('OFF', 'Office'), ('PER', 'Permanent');
INSERT INTO FRW_tSelQuery (Purpose, Query, QryType)
VALUES ('AddressType', 'SELECT AddDesc AS ADDDESC, AddType AS ADDTYPE FROM SAM_tAddressType ORDER BY AddType', 'Q');

-- Screen framework, query view and business look-ups
-- The query view screen (GetIt shortcut QRYVW) and one query of each kind.
INSERT INTO SAM_tMenu (MnuID, ParentID, MnuLevel, MnuName, ProgramName, ScreenID, Acronym, MenuSlNo) VALUES
    ('SAMENQ', 'SAM', 2, 'Enquiry', '', '', NULL, 2),
    ('SAMQRYVW', 'SAMENQ', 3, 'Query View', 'UL_QuerySelPage_View.aspx', 'SAMQRYVW', 'QRYVW', 1);
INSERT INTO SAM_tRoleMenu (GrpID, MnuID, AccessRights) VALUES ('ADMIN', 'SAMENQ', 'V'), ('ADMIN', 'SAMQRYVW', 'V');
INSERT INTO SAM_tQryVw (Purp, QryName, InputType, Query) VALUES
    ('BRUSR', 'Users of the branch', 'S', 'SAM_sQryBrUsers'),
    ('BRLST', 'Branches', 'Q', 'SELECT BrID, BrName, DATE_FORMAT(BussDt, ''%d-%m-%Y'') AS BussDt FROM SAM_tBranch ORDER BY BrID'),
    ('USRVW', 'Users of every branch', 'V', 'SAM_vBrUsers');

-- Accounts and their enquiries, customer images
-- The transaction enquiry screen and its lists; its report URL is the screen's HDN_URL.
INSERT INTO SAM_tMenu (MnuID, ParentID, MnuLevel, MnuName, ProgramName, ScreenID, Acronym, MenuSlNo) VALUES
    ('TXNENQ', 'SAMENQ', 3, 'Transaction Enquiry', 'UL_TxnEnquiry_Rpt.aspx', 'TXNENQ', 'TXNENQ', 2);
INSERT INTO SAM_tRoleMenu (GrpID, MnuID, AccessRights) VALUES ('ADMIN', 'TXNENQ', 'EPL');
INSERT INTO FRW_tSelQuery (Purpose, Query, QryType) VALUES
    ('ACS', 'SELECT ''Active'', ''A'' UNION ALL SELECT ''Closed'', ''C'' UNION ALL SELECT ''Dormant'', ''D''', 'Q'),
    ('TXNTYP', 'SELECT ''CREDIT'', ''C'' UNION ALL SELECT ''DEBIT'', ''D''', 'Q'),
    ('INSTTYPE', 'SELECT ''Cheque'', ''CHQ'' UNION ALL SELECT ''Demand Draft'', ''DD'' UNION ALL SELECT ''Voucher'', ''VOU''', 'Q'),
    ('LEDGER', 'SELECT PrdDesc, PrdID FROM SAM_tPrdMst ORDER BY PrdID', 'Q');

-- Customer CUS001 with a savings account, a loan and a deposit.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('CUS001', '1', 'Asha Rao');
INSERT INTO CUS_tImgDetl (CusID, Purpose, ImgType, ImgPath) VALUES ('CUS001', 'CUS', 'Photo', 'CUS001_Photo.png');
INSERT INTO SAM_tPrdMst (PrdID, PrdDesc, PrdType) VALUES ('SB', 'Savings Bank', 'SB'), ('LON', 'Personal Loan', 'LON'),
    ('DEP', 'Fixed Deposit', 'DEP');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status, SanctnAmt, IntRate, RiskCat, RiskDt) VALUES
    ('1', 'SB', '1001', 'CUS001', DATE_SUB(CURDATE(), INTERVAL 1 YEAR), 'A', 0, 4.00, NULL, NULL),
    ('1', 'LON', '2001', 'CUS001', DATE_SUB(CURDATE(), INTERVAL 6 MONTH), 'A', 120000, 11.50, 'Standard',
     DATE_SUB(CURDATE(), INTERVAL 1 MONTH)),
    ('1', 'DEP', '3001', 'CUS001', DATE_SUB(CURDATE(), INTERVAL 1 YEAR), 'A', 50000, 7.25, NULL, NULL);
INSERT INTO SAM_tTxn (TxnID, BrID, PrdID, AcctID, TxnDt, CrDr, Amount, Ledger, InstType, InstID, Narration, EntBy, AuthBy) VALUES
    ('T0001', '1', 'SB', '1001', DATE_SUB(CURDATE(), INTERVAL 30 DAY), 'C', 25000, 'SB', 'VOU', '', 'Cash deposit', 'admin', 'admin'),
    ('T0002', '1', 'SB', '1001', DATE_SUB(CURDATE(), INTERVAL 10 DAY), 'D', 5000, 'SB', 'CHQ', '100001', 'Cheque paid', 'admin', 'admin'),
    ('T0003', '1', 'SB', '1001', CURDATE(), 'C', 1500, 'SB', 'VOU', '', 'Cash deposit', 'admin', 'admin'),
    ('T0004', '1', 'SB', '1001', CURDATE(), 'D', 700, 'SB', 'CHQ', '100002', 'Cheque paid', 'admin', NULL),
    ('T0005', '1', 'LON', '2001', DATE_SUB(CURDATE(), INTERVAL 6 MONTH), 'D', 120000, 'LON', 'VOU', '', 'Loan disbursed', 'admin', 'admin'),
    ('T0006', '1', 'DEP', '3001', DATE_SUB(CURDATE(), INTERVAL 1 YEAR), 'C', 50000, 'DEP', 'VOU', '', 'Deposit opened', 'admin', 'admin');
INSERT INTO SAM_tChqBook (BrID, PrdID, AcctID, FromChqNo, ToChqNo, IssueDt) VALUES
    ('1', 'SB', '1001', 100001, 100025, DATE_SUB(CURDATE(), INTERVAL 11 MONTH));
INSERT INTO SAM_tStopChq (BrID, PrdID, AcctID, ChqNo, StopDt, Reason) VALUES
    ('1', 'SB', '1001', 100010, DATE_SUB(CURDATE(), INTERVAL 2 MONTH), 'Cheque lost');
INSERT INTO SAM_tLien (BrID, PrdID, AcctID, LienID, LienDt, LienAmt, Remarks) VALUES
    ('1', 'SB', '1001', 'L0001', DATE_SUB(CURDATE(), INTERVAL 3 MONTH), 2000, 'Locker rent');
INSERT INTO SAM_tAcctChrg (BrID, PrdID, AcctID, ChrgType, ChrgDt, Amount) VALUES
    ('1', 'LON', '2001', 'PF', DATE_SUB(CURDATE(), INTERVAL 6 MONTH), 1200);
INSERT INTO LON_tSchedule (BrID, PrdID, AcctID, InstNo, DueDt, Principal, Interest, PaidAmt) VALUES
    ('1', 'LON', '2001', 1, DATE_SUB(CURDATE(), INTERVAL 5 MONTH), 9500, 1150, 10650),
    ('1', 'LON', '2001', 2, DATE_SUB(CURDATE(), INTERVAL 4 MONTH), 9590, 1060, 10650),
    ('1', 'LON', '2001', 3, DATE_SUB(CURDATE(), INTERVAL 3 MONTH), 9680, 970, 10650),
    ('1', 'LON', '2001', 4, DATE_SUB(CURDATE(), INTERVAL 2 MONTH), 9770, 880, 5000),
    ('1', 'LON', '2001', 5, DATE_SUB(CURDATE(), INTERVAL 1 MONTH), 9860, 790, 0),
    ('1', 'LON', '2001', 6, DATE_ADD(CURDATE(), INTERVAL 1 MONTH), 9960, 690, 0);
INSERT INTO LON_tPDC (BrID, PrdID, AcctID, ChqNo, ChqDt, Amount, Status) VALUES
    ('1', 'LON', '2001', '500005', DATE_SUB(CURDATE(), INTERVAL 1 MONTH), 10650, 'Returned'),
    ('1', 'LON', '2001', '500006', DATE_ADD(CURDATE(), INTERVAL 1 MONTH), 10650, 'Pending');
INSERT INTO LON_tRefinance (RefinanceID, BrID, PrdID, AcctID, RefiDt, RefiAmt) VALUES
    ('RF01', '1', 'LON', '2001', DATE_SUB(CURDATE(), INTERVAL 1 MONTH), 60000);
INSERT INTO DEP_tTDS (BrID, PrdID, AcctID, TDSDt, IntAmt, TDSAmt) VALUES
    ('1', 'DEP', '3001', DATE_SUB(CURDATE(), INTERVAL 3 MONTH), 900, 90);
