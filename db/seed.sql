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
    ('BRLST', 'Branches', 'Q', 'SELECT BrID, BrName, BussDt FROM SAM_tBranch ORDER BY BrID'),
    ('USRVW', 'Users of every branch', 'V', 'SAM_vBrUsers');

-- business options
-- Loan repayment (LNREC) on the loan receipt menu (LNRCPT): paid in cash, by transfer or by cheque
-- (not open for entry there), split over principal, interest and charges; cash takes a handling
-- charge. A write-off recovery (LNWO) has one option and posts to a write-off account.
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES ('LN01', 'LON', 'D'), ('SB01', 'DEP', 'C');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES
    ('LNREC', 'Loan Repayment', 'LN01'), ('LNWO', 'Write-off Recovery', 'LN01'), ('SBDEP', 'Savings Deposit', 'SB01'),
    ('CHGINC', 'Charge Income', NULL);
INSERT INTO SAM_tSetlmntOptn (SetlmntID, SetlmntName, GLHeadIdCD, GLHeadID, GLHeadGrp, AutoCr, IDHID, VchType) VALUES
    ('CASH', 'Cash', 'GL', 'CSH001', 'CSHINFO', 'Y', 'N', 'CVR'),
    ('TRF', 'Transfer', 'AC', 'TFR001', 'TFRINFO', 'N', 'N', 'JV'),
    ('CHQ', 'Cheque', 'GL', 'CLG001', 'INSTRUINFO', 'Y', 'N', 'CHQ');
INSERT INTO SAM_tOprSetlmnt (OprID, SetlmntID, BrID, MnuID) VALUES
    ('LNREC', 'CASH', NULL, NULL), ('LNREC', 'TRF', NULL, NULL), ('LNREC', 'CHQ', NULL, NULL),
    ('LNWO', 'TRF', NULL, NULL), ('SBDEP', 'CASH', NULL, NULL), ('SBDEP', 'TRF', NULL, NULL);
INSERT INTO SAM_tOptnEntry (OprID, MnuID, SetlmntID) VALUES
    ('LNREC', 'LNRCPT', 'CASH'), ('LNREC', 'LNRCPT', 'TRF'), ('LNWO', 'LNRCPT', 'TRF'), ('SBDEP', 'SBRCPT', 'CASH');
INSERT INTO SAM_tOprHead (OprID, SlNo, GLHeadName, OptnTypeID, MainHead, WaiveAllowed, `Default`) VALUES
    ('LNREC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('LNREC', 2, 'Interest', '2', 'N', 'Y', 'Y'),
    ('LNREC', 3, 'Other_Charges', '3', 'N', 'Y', 'N'), ('LNWO', 1, 'Principal', '1', 'Y', 'N', 'Y');
INSERT INTO SAM_tGridXML (OprID, MnuID, XMLID, XMLDet1, XMLDet2, XMLDet3) VALUES
    ('LNREC', 'LNRCPT', 'OPRTN__LNREC', '<ITEMDET><HeadName/><TxnAmount/>', '<Principal/><Interest/><Other_Charges/>', '</ITEMDET>'),
    ('LNWO', 'LNRCPT', 'OPRTN__LNWO', '<ITEMDET><HeadName/><TxnAmount/>', '<Principal/>', '</ITEMDET>');
INSERT INTO SAM_tOprChrg (PrdChrgID, OprID, SetlmntID, Amt, Pct, IsAdjChrg, AllowSingleTime, OptnTypeID, ChrgBOID, ChrgPrdID, ChrgAcctID)
VALUES ('CH01', 'LNREC', 'CASH', 25, 0, 'N', 'Y', '3', 'CHGINC', 'GL01', '40001');
INSERT INTO SAM_tWOAcct (OprID, MnuID, AcctID) VALUES ('LNWO', 'LNRCPT', '49001');
-- An IDH entry of loan account LN0001 waiting to be taken up: 400 principal and 100 interest.
INSERT INTO IDH_tParam (IDHPK, AcctID, HdrPK, InsGrpID, InsGrpSlNo) VALUES ('IDH0001', 'LN0001', 'H0001', 'G0001', 1);
INSERT INTO IDH_tEntry (HdrPK, InsGrpID, InsGrpSlNo, GLHeadName, TxnAmt, OprID, SetlmntID, TxnBrID, TxnPrdID, TxnAcctNo, AOprtnID,
                        TxnJVNo, LSASRefNo, InstrSlNo, InstrNo, InstrDt, DrawnBnk, DrawnBr, ValueDt, AvailDt, Narration, PKID, TokenNo, TmpVch)
VALUES ('H0001', 'G0001', 1, 'Principal', 400, 'LNREC', 'TRF', '1', 'SB01', 'SB0001', 'SBDEP', 'JV0001', 'LS0001', '', '', NULL, '', '',
        NULL, NULL, 'Repayment from savings', 'P0001', 0, 'N'),
       ('H0001', 'G0001', 1, 'Interest', 100, 'LNREC', 'TRF', '1', 'SB01', 'SB0001', 'SBDEP', 'JV0001', 'LS0001', '', '', NULL, '', '',
        NULL, NULL, 'Repayment from savings', 'P0001', 0, 'N');
-- Loan repayments at the head office are approved at three levels.
INSERT INTO SAM_tApprvLvl (ScrID, OprID, BrID, ApprvLvl, GrpID) VALUES
    ('LNRCPT', 'LNREC', '1', 1, 'TELLER'), ('LNRCPT', 'LNREC', '1', 2, 'ADMIN'), ('LNRCPT', 'LNREC', '1', 3, 'ADMIN');

-- End-of-day tasks
-- The head office's balances for the ALM calculation.
INSERT INTO ALM_tBalance (BrID, AcctID, Balance, MaturityDt, RepriceDt) VALUES
    ('1', 'SB0001', 5000.00, '2027-12-31', NULL),
    ('1', 'FD0001', 20000.00, '2027-02-15', '2027-01-10'),
    ('1', 'LN0001', 12000.00, '2029-06-30', '2027-05-01');
