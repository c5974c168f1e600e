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

-- ledger posting (ILP)
-- Savings product ILPSB (deposit ledger) and inter-branch product ILPIB; deposits, withdrawals
-- (cash takes a charge of 10) and a transfer to the other branch; three savings accounts.
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES ('ILPSB', 'DEP', 'C'), ('ILPIB', 'IBT', 'C');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES
    ('ILPDEP', 'ILP Deposit', 'ILPSB'), ('ILPWDL', 'ILP Withdrawal', 'ILPSB'), ('ILPIBT', 'ILP Branch Transfer', 'ILPIB');
INSERT INTO SAM_tOprType (OprID, OprType) VALUES ('ILPDEP', 'DEP'), ('ILPWDL', 'WDL'), ('ILPIBT', 'IBT');
INSERT INTO SAM_tOprChrg (PrdChrgID, OprID, SetlmntID, Amt, Pct, IsAdjChrg, AllowSingleTime, OptnTypeID, ChrgBOID, ChrgPrdID, ChrgAcctID)
VALUES ('ILPCH1', 'ILPWDL', 'CASH', 10, 0, 'N', 'Y', '3', 'CHGINC', 'GL01', '40001');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES
    ('1', 'ILPSB', 'ILP0001', 'INR', 1000), ('1', 'ILPSB', 'ILP0002', 'INR', 50), ('1', 'ILPSB', 'ILP0003', 'INR', 500),
    ('1', 'ILPSB', 'ILP0004', 'INR', 500), ('1', 'ILPSB', 'ILP0005', 'INR', 0);
-- The heads of the ILP operations and their general-ledger heads: a deposit credits the savings
-- head, a withdrawal debits it; cash in (ILPCIN) debits the cash head, cash out (ILPCOUT) credits it.
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('ILPCIN', 'ILP Cash In', 'ILPCS'), ('ILPCOUT', 'ILP Cash Out', 'ILPCS');
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES ('ILPCS', 'CSH', 'D');
INSERT INTO SAM_tOprType (OprID, OprType) VALUES ('ILPCIN', 'CIN'), ('ILPCOUT', 'COUT');
INSERT INTO SAM_tOprHead (OprID, SlNo, GLHeadName, OptnTypeID, MainHead, WaiveAllowed, `Default`) VALUES
    ('ILPDEP', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPWDL', 1, 'Principal', '1', 'Y', 'N', 'Y'),
    ('ILPCIN', 1, 'Cash', '1', 'Y', 'N', 'Y'), ('ILPCOUT', 1, 'Cash', '1', 'Y', 'N', 'Y');
INSERT INTO SAM_tOprGLHead (OprID, OptnTypeID, GLHeadID, GLHeadIdCD, VchType) VALUES
    ('ILPDEP', '1', 'SB001', 'C', 'CVR'), ('ILPWDL', '1', 'SB001', 'D', 'CVR'),
    ('ILPCIN', '1', 'CSH001', 'D', 'CVR'), ('ILPCOUT', '1', 'CSH001', 'C', 'CVR');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln, AllowNeg) VALUES ('1', 'ILPCS', 'ILPCSH1', 'INR', 10000, 'Y');
-- For each ledger besides cash (LON, INS, CUS, INT, BRS, IDH, IBT, FAM, DEP): a product ILP<ledger>, an account ILP<ledger>1 and an operation
-- ILP<ledger>C that credits it through general-ledger head GL<ledger>.
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES
    ('ILPLON', 'LON', 'D'), ('ILPINS', 'INS', 'D'), ('ILPCUS', 'CUS', 'C'), ('ILPINT', 'INT', 'C'), ('ILPBRS', 'BRS', 'C'),
    ('ILPIDH', 'IDH', 'C'), ('ILPIBT', 'IBT', 'C'), ('ILPFAM', 'FAM', 'C'), ('ILPDEP', 'DEP', 'C');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES
    ('ILPLONC', 'ILP LON Credit', 'ILPLON'), ('ILPINSC', 'ILP INS Credit', 'ILPINS'), ('ILPCUSC', 'ILP CUS Credit', 'ILPCUS'),
    ('ILPINTC', 'ILP INT Credit', 'ILPINT'), ('ILPBRSC', 'ILP BRS Credit', 'ILPBRS'), ('ILPIDHC', 'ILP IDH Credit', 'ILPIDH'),
    ('ILPIBTC', 'ILP IBT Credit', 'ILPIBT'), ('ILPFAMC', 'ILP FAM Credit', 'ILPFAM'), ('ILPDEPC', 'ILP DEP Credit', 'ILPDEP');
INSERT INTO SAM_tOprType (OprID, OprType) VALUES
    ('ILPLONC', 'REP'), ('ILPINSC', 'REP'), ('ILPCUSC', 'DEP'), ('ILPINTC', 'DEP'), ('ILPBRSC', 'DEP'), ('ILPIDHC', 'DEP'), ('ILPIBTC', 'DEP'), ('ILPFAMC', 'DEP'), ('ILPDEPC', 'DEP');
INSERT INTO SAM_tOprHead (OprID, SlNo, GLHeadName, OptnTypeID, MainHead, WaiveAllowed, `Default`) VALUES
    ('ILPLONC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPINSC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPCUSC', 1, 'Principal', '1', 'Y', 'N', 'Y'),
    ('ILPINTC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPBRSC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPIDHC', 1, 'Principal', '1', 'Y', 'N', 'Y'),
    ('ILPIBTC', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('ILPFAMC', 1, 'Principal', '1', 'Y', 'N', 'Y'),
    ('ILPDEPC', 1, 'Principal', '1', 'Y', 'N', 'Y');
INSERT INTO SAM_tOprGLHead (OprID, OptnTypeID, GLHeadID, GLHeadIdCD, VchType) VALUES
    ('ILPLONC', '1', 'GLLON', 'C', 'CVR'), ('ILPINSC', '1', 'GLINS', 'C', 'CVR'), ('ILPCUSC', '1', 'GLCUS', 'C', 'CVR'),
    ('ILPINTC', '1', 'GLINT', 'C', 'CVR'), ('ILPBRSC', '1', 'GLBRS', 'C', 'CVR'), ('ILPIDHC', '1', 'GLIDH', 'C', 'CVR'),
    ('ILPIBTC', '1', 'GLIBT', 'C', 'CVR'), ('ILPFAMC', '1', 'GLFAM', 'C', 'CVR'), ('ILPDEPC', '1', 'GLDEP', 'C', 'CVR');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln, AllowNeg) VALUES
    ('1', 'ILPLON', 'ILPLON1', 'INR', 0, 'Y'), ('1', 'ILPINS', 'ILPINS1', 'INR', 0, 'Y'), ('1', 'ILPCUS', 'ILPCUS1', 'INR', 0, 'N'),
    ('1', 'ILPINT', 'ILPINT1', 'INR', 0, 'N'), ('1', 'ILPBRS', 'ILPBRS1', 'INR', 0, 'N'), ('1', 'ILPIDH', 'ILPIDH1', 'INR', 0, 'N'),
    ('1', 'ILPIBT', 'ILPIBT1', 'INR', 0, 'N'), ('1', 'ILPFAM', 'ILPFAM1', 'INR', 0, 'N'),
    ('1', 'ILPDEP', 'ILPDEP1', 'INR', 0, 'N');
-- A withdrawal is checked against business rule BR001 (the balance) before it is posted.
INSERT INTO SAM_tBusRule (OprID, OprTag, RuleSP) VALUES ('ILPWDL', NULL, 'SAM_sBRChkBaln');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES ('1', 'ILPSB', 'ILP0006', 'INR', 20);
INSERT INTO SAM_tOprSetlmnt (OprID, SetlmntID, BrID, MnuID) VALUES ('ILPCIN', 'CASH', NULL, NULL), ('ILPDEPC', 'CASH', NULL, NULL);
INSERT INTO CSH_tCashAcct (BrID, CshrID, CyID, AcctID, PrdID) VALUES ('1', 'C1', 'INR', 'ILPCSH1', 'ILPCS');
INSERT INTO SAM_tSetlmntOptn (SetlmntID, SetlmntName, GLHeadIdCD, GLHeadID, GLHeadGrp, AutoCr, IDHID, VchType) VALUES
    ('TCSH', 'Teller Cash', 'GL', 'CSH001', 'CSHINFO', 'Y', 'N', 'CVR');
INSERT INTO SAM_tOprSetlmnt (OprID, SetlmntID, BrID, MnuID) VALUES ('ILPDEPC', 'TCSH', NULL, NULL);
-- On menu ILPAPR a deposit waits for one approval.
INSERT INTO SAM_tApprvLvl (ScrID, OprID, BrID, ApprvLvl, GrpID) VALUES ('ILPAPR', 'ILPDEPC', '1', 1, 'ADMIN');
