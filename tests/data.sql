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

-- Customer images and data export
-- Customers of the image tests: IMG16B and IMG16E have an approved photo, IMG16C a signature and
-- IMG16D a photo that wait for approval (uploaded by img16maker).
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES
    ('IMG16A', '1', 'Ravi Kumar'), ('IMG16B', '1', 'Meena Iyer'), ('IMG16C', '1', 'John Dsouza'), ('IMG16D', '1', 'Farah Khan'),
    ('IMG16E', '1', 'Arjun Nair');
INSERT INTO CUS_tImgDetl (CusID, Purpose, ImgType, ImgPath) VALUES
    ('IMG16B', 'CUS', 'Photo', 'IMG16B_Photo.png'), ('IMG16E', 'CUS', 'Photo', 'IMG16E_Photo.png');
INSERT INTO CUS_tImgDetlUnAuth (CusID, Purpose, ImgType, ImgPath, CrtdBy) VALUES
    ('IMG16C', 'CUS', 'Signature', 'IMG16C_Sign.png', 'img16maker'), ('IMG16D', 'CUS', 'Photo', 'IMG16D_Photo.png', 'img16maker');
-- Savings accounts of IMG16A (no stored image) and IMG16E.
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES
    ('1', 'SB', 'IMG16A1', 'IMG16A', CURDATE(), 'A'), ('1', 'SB', 'IMG16E1', 'IMG16E', CURDATE(), 'A');

-- Product configuration
-- A deposit product with its interest rates: 8 % up to 12 months, 9 % from 13 to 60 months.
INSERT INTO SAM_tPrdMst (PrdID, PrdDesc, PrdType) VALUES ('T10RATE', 'Rate test deposit', 'DEP');
INSERT INTO SAM_tPrdIntRate (PrdID, EffDate, Type, DurSlabType, DurSlabLower, DurSlabUpper, AmtSlabType, AmtSlabLower, AmtSlabUpper,
                             AmtPercentSlabType, AmtPercentSlabLower, AmtPercentSlabUpper, ROI, PenalROI, Penalty, ExpiryROI, PreClsROI) VALUES
    ('T10RATE', '01/01/2020', 'GEN', 'M', '0', '12', 'A', '0', '1000000', '', '', '', '8', '1', '0', '4', '6'),
    ('T10RATE', '01/01/2020', 'GEN', 'M', '13', '60', 'A', '0', '1000000', '', '', '', '9', '1', '0', '4', '6');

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
-- Transactions of one account on three dates, entered out of date order.
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES ('1', 'SB', 'Q18001', 'CUS001', '2026-01-01', 'A');
INSERT INTO SAM_tTxn (TxnID, BrID, PrdID, AcctID, TxnDt, CrDr, Amount, Ledger, EntBy, AuthBy) VALUES
    ('Q18T1', '1', 'SB', 'Q18001', '2026-12-05', 'C', 10, 'SB', 'admin', 'admin'),
    ('Q18T2', '1', 'SB', 'Q18001', '2026-09-03', 'C', 20, 'SB', 'admin', 'admin'),
    ('Q18T3', '1', 'SB', 'Q18001', '2026-10-07', 'C', 30, 'SB', 'admin', 'admin');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('DDTST', 'Draft Issue Test', NULL);
INSERT INTO REM_tDDSeries (BrID, OprID, AcctID, CurValue) VALUES ('1', 'DDTST', '9001', 500);

-- End-of-day tasks
-- P&L ledger accounts of the head office: income EODINC1 (credit balance 1500) and expense
-- EODEXP1 (debit balance 400), emptied into the P&L account EODPL01.
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES
    ('1', 'EODPL', 'EODINC1', 'INR', 1500), ('1', 'EODPL', 'EODEXP1', 'INR', -400), ('1', 'EODPL', 'EODPL01', 'INR', 0);
INSERT INTO PL_tLdgrAcct (BrID, PrdID, AcctID, GLHeadID, PLAcct) VALUES
    ('1', 'EODPL', 'EODINC1', 'INC001', 'N'), ('1', 'EODPL', 'EODEXP1', 'EXP001', 'N'), ('1', 'EODPL', 'EODPL01', 'PL001', 'Y');
-- Interest accruals: deposit EODSB01 (36500 at 10 % since 2026-11-15) against interest paid
-- EODINTP, overdrawn loan EODLN01 (7300 at 12 % since 2026-10-16) against interest earned EODINTE.
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES
    ('1', 'EODSB', 'EODSB01', 'INR', 36500), ('1', 'EODLN', 'EODLN01', 'INR', -7300),
    ('1', 'EODIN', 'EODINTP', 'INR', 0), ('1', 'EODIN', 'EODINTE', 'INR', 0);
INSERT INTO IRC_tAccrual (BrID, PrdID, AcctID, Purpose, Rate, FromDt, GLHeadID, IntPrdID, IntAcctID, IntGLHeadID) VALUES
    ('1', 'EODSB', 'EODSB01', 'ACCRUPROPOSAL', 10, '2026-11-15', 'SB001', 'EODIN', 'EODINTP', 'INTEXP'),
    ('1', 'EODLN', 'EODLN01', 'ODPROPOSAL', 12, '2026-10-16', 'LN001', 'EODIN', 'EODINTE', 'INTINC');
-- Term deposits of product EODTD renewed every 90 and 180 days at 7.3 %: EODTD01 (10000) due on
-- 2026-12-15, EODTD02 (20000) due on 2026-12-20, interest paid from EODINTD (which may go into
-- debit); journal accounts EODJL01 and EODJL02.
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln, AllowNeg) VALUES
    ('1', 'EODTD', 'EODTD01', 'INR', 10000, 'N'), ('1', 'EODTD', 'EODTD02', 'INR', 20000, 'N'), ('1', 'EODIN', 'EODINTD', 'INR', 0, 'Y'),
    ('1', 'EODJL', 'EODJL01', 'INR', 0, 'N'), ('1', 'EODJL', 'EODJL02', 'INR', 0, 'N');
INSERT INTO DEP_tDepAcctMst (BrID, PrdID, AcctID, DepAmt, IntRate, PeriodDays, MaturityDt, GLHeadID, IntPrdID, IntAcctID, IntGLHeadID) VALUES
    ('1', 'EODTD', 'EODTD01', 10000, 7.3, 90, '2026-12-15', 'TD001', 'EODIN', 'EODINTD', 'INTEXP'),
    ('1', 'EODTD', 'EODTD02', 20000, 7.3, 180, '2026-12-20', 'TD001', 'EODIN', 'EODINTD', 'INTEXP');
-- Standing instructions of the head office due on 2026-12-15: EODSI01 moves 300 from savings
-- EODSB11 (1000) to EODSB12; EODSI02 moves 250 from EODSB13, which holds only 100. The debit
-- operation EODSIW checks the balance (BR001), the credit operation EODSID credits the account.
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES ('EODSI', 'DEP', 'C');
INSERT INTO SAM_tOprtn (OprID, OprName, PrdID) VALUES ('EODSIW', 'EOD SI Debit', 'EODSI'), ('EODSID', 'EOD SI Credit', 'EODSI');
INSERT INTO SAM_tOprType (OprID, OprType) VALUES ('EODSIW', 'WDL'), ('EODSID', 'DEP');
INSERT INTO SAM_tOprHead (OprID, SlNo, GLHeadName, OptnTypeID, MainHead, WaiveAllowed, `Default`) VALUES
    ('EODSIW', 1, 'Principal', '1', 'Y', 'N', 'Y'), ('EODSID', 1, 'Principal', '1', 'Y', 'N', 'Y');
INSERT INTO SAM_tOprGLHead (OprID, OptnTypeID, GLHeadID, GLHeadIdCD, VchType) VALUES
    ('EODSIW', '1', 'SB001', 'D', 'JV'), ('EODSID', '1', 'SB001', 'C', 'JV');
INSERT INTO SAM_tBusRule (OprID, OprTag, RuleSP) VALUES ('EODSIW', 'NC', 'SAM_sBRChkBaln');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES
    ('1', 'EODSI', 'EODSB11', 'INR', 1000), ('1', 'EODSI', 'EODSB12', 'INR', 0), ('1', 'EODSI', 'EODSB13', 'INR', 100);
INSERT INTO SI_tSettings (SIID, BrID, DrBOID, DrBrID, DrPrdID, DrAcctID, CrBOID, CrBrID, CrPrdID, CrAcctID, TxnAmount, AmtSetlmnt, NextDt) VALUES
    ('EODSI01', '1', 'EODSIW', '1', 'EODSI', 'EODSB11', 'EODSID', '1', 'EODSI', 'EODSB12', 300, 'TTFR', '2026-12-15'),
    ('EODSI02', '1', 'EODSIW', '1', 'EODSI', 'EODSB13', 'EODSID', '1', 'EODSI', 'EODSB12', 250, 'TTFR', '2026-12-15');
-- Pay-outs at branch 3 with the standing instructions' operations: the interest payable EODIP01
-- (450) is paid whole into savings EODSV01 (type EODINT); the pool EODPOOL (1000) is shared 40 % to
-- EODMEM1 and 25 % to EODMEM2 (type EODDIV), the rest going to EODRES (EODEXC).
INSERT INTO SAM_tPayOutType (PayOutTypeID, DrBOID, CrBOID, AmtLdgr, AmtSetlmnt, AmtField) VALUES
    ('EODINT', 'EODSIW', 'EODSID', 'C', 'TTFR', 'Baln'), ('EODDIV', 'EODSIW', 'EODSID', 'D', 'TTFR', 'Baln'),
    ('EODEXC', 'EODSIW', 'EODSID', 'C', 'TTFR', 'Baln');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES
    ('3', 'EODSI', 'EODIP01', 'INR', 450), ('3', 'EODSI', 'EODSV01', 'INR', 0), ('3', 'EODSI', 'EODPOOL', 'INR', 1000),
    ('3', 'EODSI', 'EODMEM1', 'INR', 0), ('3', 'EODSI', 'EODMEM2', 'INR', 0), ('3', 'EODSI', 'EODRES', 'INR', 0);
INSERT INTO SAM_tPayOutAcct (PayOutTypeID, BrID, DrPrdID, DrAcctID, CrBrID, CrPrdID, CrAcctID, CreditPercentage, Excess) VALUES
    ('EODINT', '3', 'EODSI', 'EODIP01', '3', 'EODSI', 'EODSV01', 0, 'N'),
    ('EODDIV', '3', 'EODSI', 'EODPOOL', '3', 'EODSI', 'EODMEM1', 40, 'N'), ('EODDIV', '3', 'EODSI', 'EODPOOL', '3', 'EODSI', 'EODMEM2', 25, 'N'),
    ('EODEXC', '3', 'EODSI', 'EODPOOL', '3', 'EODSI', 'EODRES', 0, 'Y');
-- A pay-out that the ledger refuses: EODIP00 (50) into the loan EODLO01, whose balance may not go
-- below zero.
INSERT INTO SAM_tPrdType (PrdID, PrdType, BalnType) VALUES ('EODLO', 'LON', 'D');
INSERT INTO SAM_tInstAcct (BrID, PrdID, AcctID, CyID, Baln) VALUES ('3', 'EODSI', 'EODIP00', 'INR', 50), ('3', 'EODLO', 'EODLO01', 'INR', 0);
INSERT INTO SAM_tPayOutAcct (PayOutTypeID, BrID, DrPrdID, DrAcctID, CrBrID, CrPrdID, CrAcctID, CreditPercentage, Excess) VALUES
    ('EODINT', '3', 'EODSI', 'EODIP00', '3', 'EODLO', 'EODLO01', 0, 'N');

-- Accounts and their enquiries, customer images
-- An account with no transactions, schedule, cheques or images.
INSERT INTO CUS_tCusMst (CusID, BrID, CusName) VALUES ('ENQCUS', '1', 'Enquiry Customer');
INSERT INTO SAM_tAcctMst (BrID, PrdID, AcctID, CusID, OpenDt, Status) VALUES ('1', 'SB', 'ENQ1', 'ENQCUS', CURDATE(), 'A');
-- A teller, whose role has no transaction enquiry.
INSERT INTO SAM_tUser (UserID, Pwd, PwdStatus, PwdExpDt, UserGroupId, BrID, Lang) VALUES
    ('enqteller', MD5(CONCAT('Welnono@1', 'YOUR_SALT_HERE')), 'A', DATE_ADD(CURDATE(), INTERVAL 1 YEAR), 'TELLER', '1', 'en-US');
INSERT INTO SAM_tUserRole (UserID, GrpID) VALUES ('enqteller', 'TELLER');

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
