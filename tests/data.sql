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

-- Product configuration
-- A deposit product with its interest rates: 8 % up to 12 months, 9 % from 13 to 60 months.
INSERT INTO SAM_tProduct (PrdID, PrdName, PrdHeadID) VALUES ('T10RATE', 'Rate test deposit', 'DEP');
INSERT INTO SAM_tPrdIntRate (PrdID, EffDate, Type, DurSlabType, DurSlabLower, DurSlabUpper, AmtSlabType, AmtSlabLower, AmtSlabUpper,
                             AmtPercentSlabType, AmtPercentSlabLower, AmtPercentSlabUpper, ROI, PenalROI, Penalty, ExpiryROI, PreClsROI) VALUES
    ('T10RATE', '01/01/2020', 'GEN', 'M', '0', '12', 'A', '0', '1000000', '', '', '', '8', '1', '0', '4', '6'),
    ('T10RATE', '01/01/2020', 'GEN', 'M', '13', '60', 'A', '0', '1000000', '', '', '', '9', '1', '0', '4', '6');
