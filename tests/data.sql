-- Rows the tests need beside db/seed.sql. Every password is "Welnono@1".

INSERT INTO SAM_tBranch (BrID, BnkID, BrName, BrLCy, BussDt) VALUES ('2', 'WB', 'Remote Branch', 'INR', CURDATE());

INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('newuser', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'D', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '1', 'en-US'),
    ('olduser', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_SUB(CURDATE(), INTERVAL 1 DAY), 'ADMIN', '1', 'en-US'),
    ('remote', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '2', 'en-US');

-- A customer who has not set a password yet, and staff users whose passwords the tests change.
INSERT INTO CES_tUser (CusID, Pwd, BrID) VALUES ('CUS002', '', '1'), ('CUS003', SHA2('Welnono@1', 256), '1');
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('pwduser', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '1', 'en-US');
INSERT INTO SAM_tPwdHist (UserID, Pwd, ChgDt) VALUES ('pwduser', MD5(CONCAT('Welnono@0', 'YOUR_SALT_HERE')), NOW());
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('firstuser', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'D', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '1', 'en-US');

-- A user whose menu names the tests change.
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('menuuser', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'ADMIN', '1', 'en-US');
INSERT INTO SAM_tUserRole (UserID, GrpID) VALUES ('menuuser', 'ADMIN');

-- transaction look-ups
-- Loan account OW5002 has cheques to present at two branches, OW5003 is paid up, and operation
-- DPTWO has two settlement options.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('OWC01', '1', 'Meena Iyer'), ('OWC02', '2', 'Ravi Kumar');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES
    ('1', 'PL01', 'OW5002', 'OWC01', CURDATE(), 'A'), ('2', 'PL01', 'OW5002', 'OWC02', CURDATE(), 'A'),
    ('1', 'PL01', 'OW5003', 'OWC01', CURDATE(), 'A');
INSERT INTO LON_tPDC (BrID, PrdID, AcctID, ChqNo, ChqDt, Amount, Status) VALUES
    ('1', 'PL01', 'OW5002', '000201', CURDATE(), 1000, 'Pending'), ('2', 'PL01', 'OW5002', '000301', CURDATE(), 1500, 'Pending');
INSERT INTO LON_tSchedule (BrID, PrdID, AcctID, InstNo, DueDt, Principal, Interest, PaidAmt) VALUES
    ('1', 'PL01', 'OW5003', 1, CURDATE(), 900, 100, 1000);
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('DPTWO', 'Deposit Closure', 'SD01');
INSERT INTO SAM_tOprSetlmnt (OprID, SetlmntID, BrID, MnuID) VALUES ('DPTWO', 'DPCSH', NULL, NULL), ('DPTWO', 'DPTRF', NULL, NULL);
-- Today's transactions at the head office, one waiting for authorisation, and a draft series the
-- tests move on.
INSERT INTO SAM_tTxn (TxnID, BrID, PrdID, AcctID, TxnDt, CrDr, Amount, Ledger, EntBy, AuthBy) VALUES
    ('OWT001', '1', 'SD01', '1001', CURDATE(), 'C', 500, 'SB', 'admin', NULL),
    ('OWT002', '1', 'SD01', '1001', CURDATE(), 'C', 700, 'SB', 'admin', 'admin');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('DDTST', 'Draft Issue Test', NULL);
INSERT INTO REM_tDDSeries (BrID, OprID, AcctID, CurValue) VALUES ('1', 'DDTST', '9001', 500);
