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

-- Query view and business look-ups
-- A branch with no staff users, a loan and a savings account of one customer, a cashier, and
-- entries waiting for approval.
INSERT INTO SAM_tBranch (BrID, BnkID, BrName, BrLCy, BussDt) VALUES ('Q8', 'WB', 'Empty Branch', 'INR', CURDATE());
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('Q8CUS1', '1', 'Asha Rao');
INSERT INTO SAM_tPrdMst (PrdID, PrdDesc, PrdType) VALUES ('Q8LN', 'Home Loan', 'LON'), ('Q8SB', 'Savings', 'SB');
INSERT INTO SAM_tPrdHead (PrdID, PrdHeadID) VALUES ('Q8LN', 'HL01');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES
    ('1', 'Q8LN', 'Q8L001', 'Q8CUS1', CURDATE(), 'A'), ('1', 'Q8SB', 'Q8S001', 'Q8CUS1', CURDATE(), 'A');
INSERT INTO CSH_tCashier (CashierID, CashierName) VALUES ('Q8CSH', 'Ravi Kumar');
INSERT INTO FRW_tUnAuth (MnuID, ScrID, ScrMVal, OprBrID, PendLvl, XmlStr, CrtdBy, CrtdDt) VALUES
    ('SAMQRYVW', 'SAMQRYVW', 'Q8KEY', '1', 2, '<SCRXML />', 'admin', ''),
    ('SAMQRYVW', 'Q8SCR', 'Q8GRP', '1', 1, '<SCRXML />', 'admin', '');

-- Accounts and their enquiries, customer images
-- An account with no transactions, schedule, cheques or images.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('ENQCUS', '1', 'Enquiry Customer');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES ('1', 'SB', 'ENQ1', 'ENQCUS', CURDATE(), 'A');
-- A teller, whose role has no transaction enquiry.
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('enqteller', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'TELLER', '1', 'en-US');
INSERT INTO SAM_tUserRole (UserID, GrpID) VALUES ('enqteller', 'TELLER');
