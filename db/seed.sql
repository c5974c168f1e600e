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

-- transaction look-ups
-- Products (GL100 and GL200 are GL heads, BRS01 the banks' accounts), the lists that offer them
-- and the heads of each.
INSERT INTO SAM_tPrdMst (PrdID, PrdDesc, PrdType) VALUES
    ('SD01', 'Savings Deposit', 'SB'), ('PL01', 'Personal Loan', 'LON'), ('BRS01', 'Bank Accounts', 'BRS'),
    ('GL100', 'Clearing Adjustment', 'GL'), ('GL200', 'Sundry Creditors', 'GL');
INSERT INTO SAM_tPrdList (ListID, PrdID) VALUES ('OWCLR', 'SD01'), ('BPV', 'SD01'), ('BPVST', 'PL01'), ('GLST', 'GL200');
INSERT INTO SAM_tPrdGLHead (PrdID, GLHeadID, OptnTypeID) VALUES ('SD01', 'GL100', '1'), ('PL01', 'GL200', '2');
-- Customers and accounts of the head office: a savings account, a loan whose second instalment
-- falls due in ten days with a post-dated cheque for it, and the branch's BRS account.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('C1000', '1', 'Welnono Bank'), ('C1001', '1', 'Kavita Menon'), ('C1002', '1', 'Vikram Shah');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status, SanctnAmt) VALUES
    ('1', 'SD01', '1001', 'C1001', DATE_SUB(CURDATE(), INTERVAL 1 YEAR), 'A', 0),
    ('1', 'PL01', '5001', 'C1002', DATE_SUB(CURDATE(), INTERVAL 50 DAY), 'A', 50000),
    ('1', 'BRS01', '9001', 'C1000', DATE_SUB(CURDATE(), INTERVAL 1 YEAR), 'A', 0);
INSERT INTO LON_tSchedule (BrID, PrdID, AcctID, InstNo, DueDt, Principal, Interest, PaidAmt) VALUES
    ('1', 'PL01', '5001', 1, DATE_SUB(CURDATE(), INTERVAL 20 DAY), 2000, 500, 2500),
    ('1', 'PL01', '5001', 2, DATE_ADD(CURDATE(), INTERVAL 10 DAY), 2050, 450, 0);
INSERT INTO LON_tPDC (BrID, PrdID, AcctID, ChqNo, ChqDt, Amount, Status) VALUES
    ('1', 'PL01', '5001', '000101', DATE_SUB(CURDATE(), INTERVAL 20 DAY), 2500, 'Cleared'),
    ('1', 'PL01', '5001', '000102', DATE_ADD(CURDATE(), INTERVAL 10 DAY), 2500, 'Pending');
-- Drawee banks and their branches with the MICR numbers of their cheques.
INSERT INTO CLG_tBank (BankCode, BnkName) VALUES ('NTB', 'National Trade Bank'), ('CCB', 'City Co-operative Bank');
INSERT INTO CLG_tBankBr (BankCode, BankBrCode, OBBrName, MICRNo) VALUES
    ('NTB', '001', 'Fort', '400010001'), ('NTB', '002', 'Andheri', '400010002'), ('CCB', '001', 'Dadar', '400020001');
-- Deposit payment and collection, paid in cash.
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('DPPAY', 'Deposit Payment', 'SD01'), ('DPCOL', 'Deposit Collection', 'SD01');
INSERT INTO SAM_tSetlmntOptn (SetlmntID, SetlmntName, GLHeadIdCD, GLHeadID, GLHeadGrp, AutoCr, IDHID, VchType) VALUES
    ('DPCSH', 'Cash Payment', 'GL', 'GL100', 'CSHINFO', 'Y', 'N', 'CVR'),
    ('DPTRF', 'Transfer Payment', 'AC', 'GL200', 'TFRINFO', 'N', 'N', 'JV');
INSERT INTO SAM_tOprSetlmnt (OprID, SetlmntID, BrID, MnuID) VALUES ('DPPAY', 'DPCSH', NULL, NULL), ('DPCOL', 'DPCSH', NULL, 'DEPCOL');
INSERT INTO FRW_tChequeType (ChqTypeID, ChqTypeName) VALUES ('CHQ', 'Cheque'), ('DD', 'Demand Draft'), ('PO', 'Pay Order');
-- Demand drafts of the head office, drawn on its BRS account and numbered by the program.
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('DDISS', 'Demand Draft Issue', NULL);
INSERT INTO REM_tDDSeries (BrID, OprID, AcctID, CurValue) VALUES ('1', 'DDISS', '9001', 100001);
INSERT INTO REM_tParam (AutoGenFlag) VALUES ('Y');
-- Clearing types of the outward (O) and inward (I) clearing.
INSERT INTO CLG_tClrType (ClrOption, ClrTypeID, ClrTypeName, EntryScr, OpenCloseScr) VALUES
    ('O', 'NOR', 'Normal', 'Y', 'Y'), ('O', 'HVL', 'High Value', 'Y', 'N'), ('O', 'RET', 'Return', 'N', 'Y'),
    ('I', 'NOR', 'Normal', 'Y', 'Y');
