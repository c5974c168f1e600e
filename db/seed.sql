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

-- Product configuration
-- The product configuration screen (GetIt shortcut PRDCFG) under the Products module.
INSERT INTO SAM_tMenu (MnuID, ParentID, MnuLevel, MnuName, ProgramName, ScreenID, Acronym, MenuSlNo) VALUES
    ('PRD', NULL, 1, 'Products', '', '', NULL, 2),
    ('PRDSET', 'PRD', 2, 'Set-up', '', '', NULL, 1),
    ('PRDCFG', 'PRDSET', 3, 'Product Configuration', 'PrdConfig.aspx', 'PRDCFG', 'PRDCFG', 1);
INSERT INTO SAM_tRoleMenu (GrpID, MnuID, AccessRights) VALUES ('ADMIN', 'PRD', 'ADEV'), ('ADMIN', 'PRDSET', 'ADEV'), ('ADMIN', 'PRDCFG', 'ADEV');
-- The lists of the product screens and popups; the bank list comes from the banks.
INSERT INTO FRW_tSelQuery (Purpose, Query, QryType) VALUES
    ('CofigPrCat', 'SAM_sListItem', 'P'),
    ('CY', 'SAM_sListItem', 'P'),
    ('txnEnt', 'SAM_sListItem', 'P'),
    ('IRT', 'SAM_sListItem', 'P'),
    ('ICType', 'SAM_sListItem', 'P'),
    ('ICT', 'SAM_sListItem', 'P'),
    ('CMP', 'SAM_sListItem', 'P'),
    ('RPF', 'SAM_sListItem', 'P'),
    ('ICF', 'SAM_sListItem', 'P'),
    ('ICAPF', 'SAM_sListItem', 'P'),
    ('IACRF', 'SAM_sListItem', 'P'),
    ('IDMF', 'SAM_sListItem', 'P'),
    ('RFT', 'SAM_sListItem', 'P'),
    ('IntPrdTyp', 'SAM_sListItem', 'P'),
    ('PDCT', 'SAM_sListItem', 'P'),
    ('IUT', 'SAM_sListItem', 'P'),
    ('RPYT', 'SAM_sListItem', 'P'),
    ('GLOptType', 'SAM_sListItem', 'P'),
    ('TYPE', 'SAM_sListItem', 'P'),
    ('DST', 'SAM_sListItem', 'P'),
    ('AST', 'SAM_sListItem', 'P'),
    ('PST', 'SAM_sListItem', 'P'),
    ('ChrgTyp', 'SAM_sListItem', 'P'),
    ('SPLRATES', 'SAM_sListItem', 'P'),
    ('PrdOprName', 'SAM_sListItem', 'P'),
    ('Chrge', 'SAM_sListItem', 'P'),
    ('ApplAccts', 'SAM_sListItem', 'P'),
    ('SlabFlds', 'SAM_sListItem', 'P'),
    ('PrdSplRates', 'SAM_sListItem', 'P'),
    ('ChrgMth', 'SAM_sListItem', 'P'),
    ('ChrgColMth', 'SAM_sListItem', 'P'),
    ('bankname', 'SELECT BnkName, BnkID FROM SAM_tBank ORDER BY BnkName', 'Q');
INSERT INTO SAM_tListItem (Purpose, ItemValue, ItemText, SlNo) VALUES
    ('CofigPrCat', 'DEP', 'Deposit', 1), ('CofigPrCat', 'LON', 'Loan', 2), ('CY', 'INR', 'Indian Rupee', 1),
    ('CY', 'USD', 'US Dollar', 2), ('txnEnt', 'PIC', 'Principal, Interest, Charges', 1),
    ('txnEnt', 'CIP', 'Charges, Interest, Principal', 2), ('IRT', 'FIX', 'Fixed', 1),
    ('IRT', 'FLT', 'Floating', 2), ('ICType', 'S', 'Simple', 1), ('ICType', 'C', 'Compound', 2),
    ('ICT', 'S', 'Simple', 1), ('ICT', 'C', 'Compound', 2), ('CMP', 'MLY', 'Monthly', 1),
    ('CMP', 'QLY', 'Quarterly', 2), ('CMP', 'HLY', 'Half-yearly', 3), ('CMP', 'YLY', 'Yearly', 4),
    ('RPF', 'MLY', 'Monthly', 1), ('RPF', 'QLY', 'Quarterly', 2), ('RPF', 'HLY', 'Half-yearly', 3),
    ('RPF', 'YLY', 'Yearly', 4), ('ICF', 'MLY', 'Monthly', 1), ('ICF', 'QLY', 'Quarterly', 2),
    ('ICF', 'HLY', 'Half-yearly', 3), ('ICF', 'YLY', 'Yearly', 4), ('ICAPF', 'MLY', 'Monthly', 1),
    ('ICAPF', 'QLY', 'Quarterly', 2), ('ICAPF', 'HLY', 'Half-yearly', 3), ('ICAPF', 'YLY', 'Yearly', 4),
    ('IACRF', 'DLY', 'Daily', 1), ('IACRF', 'MLY', 'Monthly', 2), ('IACRF', 'QLY', 'Quarterly', 3),
    ('IDMF', 'MLY', 'Monthly', 1), ('IDMF', 'QLY', 'Quarterly', 2), ('IDMF', 'HLY', 'Half-yearly', 3),
    ('IDMF', 'YLY', 'Yearly', 4), ('RFT', 'CAL', 'Calendar', 1), ('RFT', 'ANV', 'Anniversary', 2),
    ('IntPrdTyp', '365', '365 days', 1), ('IntPrdTyp', '360', '360 days', 2),
    ('PDCT', 'ACT', 'Actual days', 1), ('PDCT', '30', '30-day months', 2),
    ('IUT', 'CR', 'Credit to account', 1), ('IUT', 'CAP', 'Capitalise', 2),
    ('RPYT', 'EFI', 'Equated instalments', 1), ('RPYT', 'DBM', 'Diminishing balance', 2),
    ('RPYT', 'EFIFR', 'Equated, flat rate', 3), ('GLOptType', 'DR', 'Debit', 1),
    ('GLOptType', 'CR', 'Credit', 2), ('TYPE', 'GEN', 'General', 1), ('TYPE', 'SNR', 'Senior citizen', 2),
    ('DST', 'D', 'Days', 1), ('DST', 'M', 'Months', 2), ('AST', 'A', 'Amount', 1),
    ('PST', 'P', 'Percentage', 1), ('ChrgTyp', 'FIX', 'Fixed amount', 1), ('ChrgTyp', 'PER', 'Percentage', 2),
    ('SPLRATES', 'ADD', 'Add', 1), ('SPLRATES', 'SUB', 'Subtract', 2),
    ('PrdOprName', 'OPN', 'Account opening', 1), ('PrdOprName', 'WDL', 'Withdrawal', 2),
    ('PrdOprName', 'CLS', 'Closure', 3), ('Chrge', 'SRV', 'Service charge', 1),
    ('Chrge', 'CHQ', 'Cheque book', 2), ('ApplAccts', 'ALL', 'All accounts', 1),
    ('ApplAccts', 'NEW', 'New accounts', 2), ('SlabFlds', 'BAL', 'Balance', 1),
    ('SlabFlds', 'TXN', 'Transaction amount', 2), ('PrdSplRates', 'SNR', 'Senior citizen', 1),
    ('PrdSplRates', 'STF', 'Staff', 2), ('ChrgMth', 'TXN', 'Per transaction', 1),
    ('ChrgMth', 'PRD', 'Periodic', 2), ('ChrgColMth', 'ACC', 'Debit to account', 1),
    ('ChrgColMth', 'CSH', 'Cash', 2);
-- The defaults of each product category; product ids are numbered by the series PRDID.
INSERT INTO SAM_tPrdDefault (PrdCtgy, XmlStr) VALUES
    ('DEP', "<PrdConfig><General prdName='Term Deposit' PrdShrtDesc='TD' PrdDesc='Term deposit' PrdCtgy='DEP' PrdId='' PrdCurrency='INR' TranSeq='PIC' IntCalReq='True' BnkName='WB' /><InterestParameter IsIntDev='False' MinIntSpread='0' MaxIntSpread='0' IsReqMinIntDue='False' MinIntDueDay='0' LoanOnDep='0' IntRateType='FIX' IntRateTypeOvrRide='False' IntCalType='C' IntCalTypeOvrRide='False' DisRate='False' CompFreq='QLY' CompFreqOvrRide='False' CompFreqType='CAL' CompFreqTypeOvrRide='False' IntPayFreq='QLY' IntPayFreqOvrRide='False' IntPayFreqType='CAL' IntPayFreqTypeOvrRide='False' IntProdType='365' IntAppMet='CR' RepayPay='EFI' IntAccFreq='MLY' /><TenureInformation DefTenureDays='0' DefTenureMon='12' DefTenYear='0' Accntlevelchangeable='True' MinimumPeriodDays='7' MinimumPeriodMonths='0' MinimumPeriodYears='0' MaximumPeriodDays='0' MaximumPeriodMonths='0' MaximumPeriodYears='10' /><SpecialFeatures IsOverDraftAllowed='False' NoOfWithDrawl='0' IsMinBalMainReq='False' MinBalAmt='0' MonBalReq='False' StartMonDays='0' OverDueGracePer='False' DepRecReq='False' PreClosureDev='1' RenewalReq='True' NoOfRenewal='0' OverDueAllowPer='0' DepPrdIdforLOD='' /></PrdConfig>"),
    ('LON', "<PrdConfig><General prdName='Term Loan' PrdShrtDesc='TL' PrdDesc='Term loan' PrdCtgy='LON' PrdId='' PrdCurrency='INR' TranSeq='PIC' IntCalReq='True' BnkName='WB' /><InterestParameter IsIntDev='False' MinIntSpread='0' MaxIntSpread='0' IsReqMinIntDue='False' MinIntDueDay='0' LoanOnDep='0' IntRateType='FIX' IntRateTypeOvrRide='False' IntCalType='S' IntCalTypeOvrRide='False' DisRate='False' CompFreq='QLY' CompFreqOvrRide='False' CompFreqType='CAL' CompFreqTypeOvrRide='False' IntPayFreq='MLY' IntPayFreqOvrRide='False' IntPayFreqType='CAL' IntPayFreqTypeOvrRide='False' IntProdType='365' IntAppMet='CR' RepayPay='EFI' IntAccFreq='MLY' /><TenureInformation DefTenureDays='0' DefTenureMon='36' DefTenYear='0' Accntlevelchangeable='True' MinimumPeriodDays='7' MinimumPeriodMonths='0' MinimumPeriodYears='0' MaximumPeriodDays='0' MaximumPeriodMonths='0' MaximumPeriodYears='10' /><SpecialFeatures IsOverDraftAllowed='False' NoOfWithDrawl='0' IsMinBalMainReq='False' MinBalAmt='0' MonBalReq='False' StartMonDays='0' OverDueGracePer='False' DepRecReq='False' PreClosureDev='1' RenewalReq='False' NoOfRenewal='0' OverDueAllowPer='0' DepPrdIdforLOD='' /></PrdConfig>");
INSERT INTO FRW_tSeq (Purpose, BrID, LastValue) VALUES ('PRDID', '', 100);

-- Cash denominations
INSERT INTO SAM_tCurrency (CyID, CyName) VALUES ('INR', 'Indian Rupee'), ('USD', 'US Dollar');
INSERT INTO FRW_tDenomination (DenomID, CyID, DenomName, DenomVal) VALUES
    ('INR500', 'INR', '500', 500), ('INR200', 'INR', '200', 200), ('INR100', 'INR', '100', 100),
    ('INR50', 'INR', '50', 50), ('INR20', 'INR', '20', 20), ('INR10', 'INR', '10', 10),
    ('INR5', 'INR', '5 (coin)', 5), ('INR1', 'INR', '1 (coin)', 1),
    ('USD100', 'USD', '100', 100), ('USD50', 'USD', '50', 50), ('USD20', 'USD', '20', 20),
    ('USD10', 'USD', '10', 10), ('USD5', 'USD', '5', 5), ('USD1', 'USD', '1', 1),
    ('USD025', 'USD', '25 cents', 0.25);

-- Customer images and data export
-- The image folder (the ImgUpPath setting; tools/lib.sh makes it the full path on this machine), and
-- the lists the data export can write: the branches.
INSERT INTO CUS_tImgConfig (ImgUpPath) VALUES ('ImgUpload');
INSERT INTO FRW_tSelQuery (Purpose, Query, QryType) VALUES ('EXPBRANCH', 'SELECT BrID, BrName, BussDt FROM SAM_tBranch ORDER BY BrID', 'Q');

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

-- End-of-day tasks
-- The head office's balances for the ALM calculation.
INSERT INTO ALM_tBalance (BrID, AcctID, Balance, MaturityDt, RepriceDt) VALUES
    ('1', 'SB0001', 5000.00, '2027-12-31', NULL),
    ('1', 'FD0001', 20000.00, '2027-02-15', '2027-01-10'),
    ('1', 'LN0001', 12000.00, '2029-06-30', '2027-05-01');
