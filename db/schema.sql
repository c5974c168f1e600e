-- WELNONO database: the tables the program's stored procedures read and write.

CREATE TABLE SAM_tInitVar (
    Version VARCHAR(20) NOT NULL
);

CREATE TABLE SAM_tBank (
    BnkID   VARCHAR(10)  NOT NULL PRIMARY KEY,
    BnkName VARCHAR(100) NOT NULL,
    CmpName VARCHAR(100) NOT NULL
);

CREATE TABLE SAM_tBranch (
    BrID   VARCHAR(10)  NOT NULL PRIMARY KEY,
    BnkID  VARCHAR(10)  NOT NULL REFERENCES SAM_tBank (BnkID),
    BrName VARCHAR(100) NOT NULL,
    BrLCy  VARCHAR(3)   NOT NULL,
    BussDt DATE         NOT NULL
);

-- The hosts through which a branch's users may reach the program.
CREATE TABLE SAM_tBrURL (
    BrID VARCHAR(10)  NOT NULL REFERENCES SAM_tBranch (BrID),
    URL  VARCHAR(100) NOT NULL,
    PRIMARY KEY (BrID, URL)
);

-- Staff users. Pwd is MD5(password + salt) as the program makes it; PwdStatus 'D' is a default
-- password that must be changed, 'A' a password of the user's own.
CREATE TABLE SAM_tUser (
    UserID      VARCHAR(20) NOT NULL PRIMARY KEY,
    Pwd         CHAR(32)    NOT NULL,
    PwdStatus   CHAR(1)     NOT NULL,
    PwdExpDt    DATE        NOT NULL,
    UserGroupId VARCHAR(20) NOT NULL,
    BrID        VARCHAR(10) NOT NULL REFERENCES SAM_tBranch (BrID),
    Lang        VARCHAR(10) NOT NULL,
    LoginTime   DATETIME    NULL,
    LogoutTime  DATETIME    NULL
);

CREATE TABLE SAM_tAudit (
    AuditID    INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AccessType VARCHAR(20)  NOT NULL,
    UserId     VARCHAR(200) NULL,
    ResId      VARCHAR(100) NOT NULL,
    OprnTime   VARCHAR(30)  NOT NULL,
    Oprn       VARCHAR(200) NOT NULL
);

-- Passwords a staff user had before, which may not be chosen again.
CREATE TABLE SAM_tPwdHist (
    UserID VARCHAR(20) NOT NULL REFERENCES SAM_tUser (UserID),
    Pwd    CHAR(32)    NOT NULL,
    ChgDt  DATETIME    NOT NULL
);

-- Customers who log in to the customer (CES) pages. Pwd is the framework's stored form of the
-- password (StrManip.Encrypt), or '' until the customer sets a first password.
CREATE TABLE CES_tUser (
    CusID VARCHAR(20) NOT NULL PRIMARY KEY,
    Pwd   VARCHAR(64) NOT NULL,
    BrID  VARCHAR(10) NOT NULL REFERENCES SAM_tBranch (BrID)
);

-- Roles (user groups) and the roles each user may work in.
CREATE TABLE SAM_tUserGroup (
    GrpID   VARCHAR(20)  NOT NULL PRIMARY KEY,
    GrpName VARCHAR(100) NOT NULL
);

CREATE TABLE SAM_tUserRole (
    UserID VARCHAR(20) NOT NULL REFERENCES SAM_tUser (UserID),
    GrpID  VARCHAR(20) NOT NULL REFERENCES SAM_tUserGroup (GrpID),
    PRIMARY KEY (UserID, GrpID)
);

-- Menus: modules (level 1), their groups (2) and screens (3). A screen has its page, its screen
-- id and the acronym that opens it from the GetIt box.
CREATE TABLE SAM_tMenu (
    MnuID       VARCHAR(10)  NOT NULL PRIMARY KEY,
    ParentID    VARCHAR(10)  NULL REFERENCES SAM_tMenu (MnuID),
    MnuLevel    INT          NOT NULL,
    MnuName     VARCHAR(100) NOT NULL,
    ProgramName VARCHAR(100) NOT NULL DEFAULT '',
    ScreenID    VARCHAR(20)  NOT NULL DEFAULT '',
    Acronym     VARCHAR(20)  NULL UNIQUE,
    MenuSlNo    INT          NOT NULL,
    HelpPath    VARCHAR(100) NOT NULL DEFAULT ''
);

-- The menus a role may open, with its access rights on each.
CREATE TABLE SAM_tRoleMenu (
    GrpID        VARCHAR(20) NOT NULL REFERENCES SAM_tUserGroup (GrpID),
    MnuID        VARCHAR(10) NOT NULL REFERENCES SAM_tMenu (MnuID),
    AccessRights VARCHAR(10) NOT NULL,
    PRIMARY KEY (GrpID, MnuID)
);

-- A user's own names for menus.
CREATE TABLE SAM_tPersonalMenu (
    UserID VARCHAR(20)  NOT NULL REFERENCES SAM_tUser (UserID),
    MenuID VARCHAR(10)  NOT NULL REFERENCES SAM_tMenu (MnuID),
    Det    VARCHAR(100) NOT NULL,
    CrtdDt VARCHAR(30)  NOT NULL,
    CrtdBy VARCHAR(20)  NOT NULL,
    PRIMARY KEY (UserID, MenuID)
);

-- Messages shown on the home page, to every branch (BrID NULL) or to one.
CREATE TABLE SAM_tMarquee (
    MarqueeID INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    BrID      VARCHAR(10)  NULL REFERENCES SAM_tBranch (BrID),
    Msg       VARCHAR(500) NOT NULL
);

CREATE TABLE SAM_tLang (
    LangID   VARCHAR(10) NOT NULL PRIMARY KEY,
    LangName VARCHAR(50) NOT NULL
);

-- The lists of the program, by purpose: query text (QryType 'Q') or a procedure that is called
-- with the purpose.
CREATE TABLE FRW_tSelQuery (
    Purpose VARCHAR(30)  NOT NULL PRIMARY KEY,
    Query   VARCHAR(500) NOT NULL,
    QryType CHAR(1)      NOT NULL
);

CREATE TABLE SAM_tAddressType (
    AddType VARCHAR(10)  NOT NULL PRIMARY KEY,
    AddDesc VARCHAR(100) NOT NULL
);

-- Screen framework, query view and business look-ups
-- Screen entries that wait for approval (by menu, screen, key value and branch), with the number
-- of approvals they still need.
CREATE TABLE FRW_tUnAuth (
    PKID    INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    MnuID   VARCHAR(10)  NOT NULL,
    ScrID   VARCHAR(20)  NOT NULL,
    ScrMVal VARCHAR(100) NOT NULL,
    OprBrID VARCHAR(10)  NOT NULL,
    PendLvl INT          NOT NULL,
    XmlStr  LONGTEXT     NOT NULL,
    CrtdBy  VARCHAR(20)  NOT NULL,
    CrtdDt  VARCHAR(30)  NOT NULL
);

-- Screen entries that users keep as drafts.
CREATE TABLE FRW_tDraft (
    PKID    INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    MnuID   VARCHAR(10)  NOT NULL,
    ScrID   VARCHAR(20)  NOT NULL,
    ScrMVal VARCHAR(100) NOT NULL,
    OprBrID VARCHAR(10)  NOT NULL,
    XmlStr  LONGTEXT     NOT NULL,
    CrtdBy  VARCHAR(20)  NOT NULL,
    CrtdDt  VARCHAR(30)  NOT NULL
);

-- The number of approvals the entries of a menu need (none when the menu has no row).
CREATE TABLE FRW_tApprvLvl (
    MnuID    VARCHAR(10) NOT NULL PRIMARY KEY REFERENCES SAM_tMenu (MnuID),
    ApprvLvl INT         NOT NULL
);

-- The queries of the query view, by purpose: InputType 'S' a procedure called with the branch,
-- 'Q' query text, 'V' a view.
CREATE TABLE SAM_tQryVw (
    Purp      VARCHAR(20)   NOT NULL PRIMARY KEY,
    QryName   VARCHAR(100)  NOT NULL,
    InputType CHAR(1)       NOT NULL,
    Query     VARCHAR(1000) NOT NULL
);

-- Customers, products (PrdType LON loan, DEP deposit, SB savings) and the accounts opened under
-- them, as the account enquiries keep them; the head of each product, and the cashiers.
CREATE TABLE CUS_tCusMst (
    CusID   VARCHAR(20)  NOT NULL PRIMARY KEY,
    BrID    VARCHAR(10)  NOT NULL REFERENCES SAM_tBranch (BrID),
    CusName VARCHAR(100) NOT NULL
);

CREATE TABLE SAM_tPrdMst (
    PrdID   VARCHAR(10)  NOT NULL PRIMARY KEY,
    PrdDesc VARCHAR(100) NOT NULL,
    PrdType CHAR(3)      NOT NULL
);

CREATE TABLE SAM_tAcctMst (
    BrID      VARCHAR(10)   NOT NULL REFERENCES SAM_tBranch (BrID),
    PrdID     VARCHAR(10)   NOT NULL REFERENCES SAM_tPrdMst (PrdID),
    AcctID    VARCHAR(20)   NOT NULL,
    CusID     VARCHAR(20)   NOT NULL REFERENCES CUS_tCusMst (CusID),
    OpenDt    DATE          NOT NULL,
    Status    CHAR(1)       NOT NULL,
    SanctnAmt DECIMAL(18,2) NOT NULL DEFAULT 0,
    IntRate   DECIMAL(6,2)  NOT NULL DEFAULT 0,
    RiskCat   VARCHAR(20)   NULL,
    RiskDt    DATE          NULL,
    PRIMARY KEY (BrID, PrdID, AcctID)
);

CREATE TABLE SAM_tPrdHead (
    PrdID     VARCHAR(10) NOT NULL PRIMARY KEY REFERENCES SAM_tPrdMst (PrdID),
    PrdHeadID VARCHAR(10) NOT NULL
);

CREATE TABLE CSH_tCashier (
    CashierID   VARCHAR(20)  NOT NULL PRIMARY KEY,
    CashierName VARCHAR(100) NOT NULL
);

-- Number series by purpose and branch (FRW_sSeqGetNext / FRW_sSeqSetNext): the last number taken.
CREATE TABLE FRW_tSeq (
    Purpose   VARCHAR(30) NOT NULL,
    BrID      VARCHAR(10) NOT NULL DEFAULT '',
    LastValue INT         NOT NULL DEFAULT 0,
    Prefix    VARCHAR(10) NOT NULL DEFAULT '',
    Suffix    VARCHAR(10) NOT NULL DEFAULT '',
    PRIMARY KEY (Purpose, BrID)
);

-- The query view's example view: the staff users of every branch.
CREATE VIEW SAM_vBrUsers AS SELECT BrID, UserID, UserGroupId FROM SAM_tUser;

-- Product configuration
-- The items of the lists whose purpose runs SAM_sListItem.
CREATE TABLE SAM_tListItem (
    Purpose   VARCHAR(30)  NOT NULL,
    ItemValue VARCHAR(20)  NOT NULL,
    ItemText  VARCHAR(100) NOT NULL,
    SlNo      INT          NOT NULL,
    PRIMARY KEY (Purpose, ItemValue)
);

-- business options
-- Business operations (OprID) with the product they work on, and the types of products.
CREATE TABLE SAM_tOprtn (
    OprID   VARCHAR(10)  NOT NULL PRIMARY KEY,
    OprName VARCHAR(100) NOT NULL,
    PrdID   VARCHAR(10)  NULL
);

-- PrdType: LON loan, DEP deposit; BalnType: the side its balance is kept on (D debit, C credit).
CREATE TABLE SAM_tPrdType (
    PrdID    VARCHAR(10) NOT NULL PRIMARY KEY,
    PrdType  VARCHAR(3)  NOT NULL,
    BalnType CHAR(1)     NOT NULL
);

-- Settlement options: the general-ledger head the other side of an operation goes to (GLHeadID,
-- of kind GLHeadIdCD), its group of entry fields (CSHINFO cash, TFRINFO transfer, INSTRUINFO
-- instrument), whether it is credited on its own (AutoCr), its IDH and voucher type.
CREATE TABLE SAM_tSetlmntOptn (
    SetlmntID   VARCHAR(10)  NOT NULL PRIMARY KEY,
    SetlmntName VARCHAR(100) NOT NULL,
    GLHeadIdCD  VARCHAR(10)  NOT NULL,
    GLHeadID    VARCHAR(20)  NOT NULL,
    GLHeadGrp   VARCHAR(10)  NOT NULL,
    AutoCr      CHAR(1)      NOT NULL,
    IDHID       VARCHAR(10)  NOT NULL,
    VchType     VARCHAR(10)  NOT NULL
);

-- The options of an operation, at a branch and on a menu (NULL: all); UIMap 'Y' when the screen's
-- own fields stand for the option.
CREATE TABLE SAM_tOprSetlmnt (
    OprID     VARCHAR(10) NOT NULL REFERENCES SAM_tOprtn (OprID),
    SetlmntID VARCHAR(10) NOT NULL REFERENCES SAM_tSetlmntOptn (SetlmntID),
    BrID      VARCHAR(10) NULL,
    MnuID     VARCHAR(10) NULL,
    UIMap     CHAR(1)     NOT NULL DEFAULT 'N'
);

-- The options open for entry on a menu; the others are shown read-only.
CREATE TABLE SAM_tOptnEntry (
    OprID     VARCHAR(10) NOT NULL,
    MnuID     VARCHAR(10) NOT NULL,
    SetlmntID VARCHAR(10) NOT NULL,
    PRIMARY KEY (OprID, MnuID, SetlmntID)
);

-- The general-ledger heads an operation's amount is split into, in order (SlNo): MainHead 'Y'
-- carries charges, WaiveAllowed 'N' keeps the amount read-only, Default 'N' hides an empty head.
CREATE TABLE SAM_tOprHead (
    OprID        VARCHAR(10) NOT NULL REFERENCES SAM_tOprtn (OprID),
    SlNo         INT         NOT NULL,
    GLHeadName   VARCHAR(50) NOT NULL,
    OptnTypeID   VARCHAR(10) NOT NULL,
    MainHead     CHAR(1)     NOT NULL,
    WaiveAllowed CHAR(1)     NOT NULL,
    `Default`    CHAR(1)     NOT NULL,
    PRIMARY KEY (OprID, SlNo)
);

-- The grid and header definition of an operation on a menu: the XML of its fields in three
-- parts, and the id of the data island that holds it.
CREATE TABLE SAM_tGridXML (
    OprID   VARCHAR(10)   NOT NULL,
    MnuID   VARCHAR(10)   NOT NULL,
    XMLID   VARCHAR(50)   NOT NULL,
    XMLDet1 VARCHAR(2000) NOT NULL,
    XMLDet2 VARCHAR(2000) NOT NULL,
    XMLDet3 VARCHAR(2000) NOT NULL,
    PRIMARY KEY (OprID, MnuID)
);

-- Charges taken with an option of an operation: a flat amount (Amt) or a percentage (Pct) of the
-- amount it is worked on, credited through operation ChrgBOID to ChrgPrdID/ChrgAcctID.
CREATE TABLE SAM_tOprChrg (
    PrdChrgID       VARCHAR(10)   NOT NULL PRIMARY KEY,
    OprID           VARCHAR(10)   NOT NULL REFERENCES SAM_tOprtn (OprID),
    SetlmntID       VARCHAR(10)   NOT NULL,
    Amt             DECIMAL(18,2) NOT NULL,
    Pct             DECIMAL(9,4)  NOT NULL DEFAULT 0,
    Yrs             INT           NOT NULL DEFAULT 0,
    Mnths           INT           NOT NULL DEFAULT 0,
    Days            INT           NOT NULL DEFAULT 0,
    CalcDays        INT           NOT NULL DEFAULT 0,
    IsAdjChrg       CHAR(1)       NOT NULL,
    AllowSingleTime CHAR(1)       NOT NULL,
    OptnTypeID      VARCHAR(10)   NOT NULL,
    ChrgBOID        VARCHAR(10)   NOT NULL REFERENCES SAM_tOprtn (OprID),
    ChrgPrdID       VARCHAR(10)   NOT NULL,
    ChrgAcctID      VARCHAR(20)   NOT NULL
);

-- Operations that post, on a menu, to a write-off account.
CREATE TABLE SAM_tWOAcct (
    OprID  VARCHAR(10) NOT NULL,
    MnuID  VARCHAR(10) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    PRIMARY KEY (OprID, MnuID)
);

-- Inter-department (IDH) entries waiting to be taken up: where each stands (IDH_tParam) and its
-- legs, one per general-ledger head (IDH_tEntry).
CREATE TABLE IDH_tParam (
    IDHPK      VARCHAR(20) NOT NULL PRIMARY KEY,
    AcctID     VARCHAR(20) NOT NULL,
    HdrPK      VARCHAR(20) NOT NULL,
    InsGrpID   VARCHAR(20) NOT NULL,
    InsGrpSlNo INT         NOT NULL
);

CREATE TABLE IDH_tEntry (
    HdrPK      VARCHAR(20)   NOT NULL,
    InsGrpID   VARCHAR(20)   NOT NULL,
    InsGrpSlNo INT           NOT NULL,
    GLHeadName VARCHAR(50)   NOT NULL,
    TxnAmt     DECIMAL(18,2) NOT NULL,
    OprID      VARCHAR(10)   NOT NULL,
    SetlmntID  VARCHAR(10)   NOT NULL,
    TxnBrID    VARCHAR(10)   NOT NULL,
    TxnPrdID   VARCHAR(10)   NOT NULL,
    TxnAcctNo  VARCHAR(20)   NOT NULL,
    AOprtnID   VARCHAR(10)   NOT NULL,
    TxnJVNo    VARCHAR(20)   NOT NULL,
    LSASRefNo  VARCHAR(20)   NOT NULL,
    InstrSlNo  VARCHAR(20)   NOT NULL,
    InstrNo    VARCHAR(20)   NOT NULL,
    InstrDt    VARCHAR(10)   NULL,
    DrawnBnk   VARCHAR(50)   NOT NULL,
    DrawnBr    VARCHAR(50)   NOT NULL,
    ValueDt    VARCHAR(10)   NULL,
    AvailDt    VARCHAR(10)   NULL,
    Narration  VARCHAR(200)  NOT NULL,
    PKID       VARCHAR(20)   NOT NULL,
    TokenNo    INT           NOT NULL,
    TmpVch     CHAR(1)       NOT NULL
);

-- The approval levels a screen's operation needs at a branch.
CREATE TABLE SAM_tApprvLvl (
    ScrID    VARCHAR(20) NOT NULL,
    OprID    VARCHAR(10) NOT NULL,
    BrID     VARCHAR(10) NOT NULL,
    ApprvLvl INT         NOT NULL,
    GrpID    VARCHAR(20) NOT NULL,
    PRIMARY KEY (ScrID, OprID, BrID, ApprvLvl)
);

-- instrument ledger posting
-- The type of each operation (DEP, WDL, ...), read with its operation by the ledger postings.
CREATE TABLE SAM_tOprType (
    OprID   VARCHAR(10) NOT NULL PRIMARY KEY,
    OprType VARCHAR(10) NOT NULL,
    CshEx   CHAR(1)     NOT NULL DEFAULT 'N'
);

-- The accounts of the instrument ledgers: balance, record version (raised by every posting) and
-- whether the balance may go below zero (AllowNeg).
CREATE TABLE SAM_tInstAcct (
    BrID     VARCHAR(10)   NOT NULL,
    PrdID    VARCHAR(10)   NOT NULL,
    AcctID   VARCHAR(20)   NOT NULL,
    CyID     VARCHAR(5)    NOT NULL,
    Baln     DECIMAL(18,2) NOT NULL DEFAULT 0,
    AllowNeg CHAR(1)       NOT NULL DEFAULT 'N',
    RVersion INT           NOT NULL DEFAULT 0,
    PRIMARY KEY (BrID, PrdID, AcctID)
);

-- Posted entries: one header per transaction (TxnID) of a group (InsGrpID), its detail lines with
-- the amount, side (TxnType D/C) and the option it was settled by. An approved entry (Approve 'Y')
-- has moved its account's balance.
CREATE TABLE SAM_tInstLdgrHdr (
    InsGrpID     BIGINT      NOT NULL,
    TxnID        VARCHAR(20) NOT NULL,
    Ldgr         VARCHAR(10) NOT NULL,
    BrID         VARCHAR(10) NOT NULL,
    PrdID        VARCHAR(10) NOT NULL,
    AcctID       VARCHAR(20) NOT NULL,
    OprBrID      VARCHAR(10) NOT NULL,
    OprID        VARCHAR(10) NOT NULL,
    OprType      VARCHAR(10) NOT NULL,
    BusnsDt      VARCHAR(30) NOT NULL,
    CyID         VARCHAR(5)  NOT NULL,
    JVNo         VARCHAR(20) NOT NULL,
    FASTxnID     VARCHAR(20) NOT NULL,
    Approve      CHAR(1)     NOT NULL,
    CrtdBy       VARCHAR(20) NOT NULL,
    CrtdDt       VARCHAR(30) NOT NULL,
    LstApprvdBy  VARCHAR(20) NULL,
    LstApprvdDt  VARCHAR(30) NULL,
    PRIMARY KEY (OprBrID, InsGrpID, Ldgr, TxnID)
);

CREATE TABLE SAM_tInstLdgrDet (
    InsGrpID      BIGINT        NOT NULL,
    OprBrID       VARCHAR(10)   NOT NULL,
    Ldgr          VARCHAR(10)   NOT NULL,
    TxnID         VARCHAR(20)   NOT NULL,
    SlNo          INT           NOT NULL,
    OptnTypeID    VARCHAR(10)   NOT NULL,
    TxnType       CHAR(1)       NOT NULL,
    Amount        DECIMAL(18,2) NOT NULL,
    SetlmntID     VARCHAR(10)   NOT NULL,
    ContraOprtnID VARCHAR(10)   NOT NULL,
    TxnBrID       VARCHAR(10)   NOT NULL,
    TxnPrdID      VARCHAR(10)   NOT NULL,
    TxnACNo       VARCHAR(20)   NOT NULL,
    ValueDt       VARCHAR(30)   NOT NULL,
    Narration     VARCHAR(200)  NOT NULL,
    PRIMARY KEY (OprBrID, InsGrpID, Ldgr, TxnID, SlNo)
);

-- Charges demanded from an account on a transaction (SAM_sOnTxnDmdChrg_INS).
CREATE TABLE SAM_tDmdChrg (
    DmdID     BIGINT        NOT NULL AUTO_INCREMENT PRIMARY KEY,
    BrID      VARCHAR(10)   NOT NULL,
    PrdID     VARCHAR(10)   NOT NULL,
    AcctID    VARCHAR(20)   NOT NULL,
    CyID      VARCHAR(5)    NOT NULL,
    PrdChrgID VARCHAR(10)   NOT NULL,
    Amt       DECIMAL(18,2) NOT NULL,
    BusnsDt   VARCHAR(30)   NOT NULL,
    CrtdBy    VARCHAR(20)   NOT NULL
);

-- Voucher rows of the financial accounts (FAS): each voucher (VchNo) of a transaction (TxnID)
-- debits and credits general-ledger heads by equal totals.
CREATE TABLE FAS_tVoucher (
    VchRowID  BIGINT        NOT NULL AUTO_INCREMENT PRIMARY KEY,
    TxnID     VARCHAR(20)   NOT NULL,
    BrID      VARCHAR(10)   NOT NULL,
    BusnDt    VARCHAR(30)   NOT NULL,
    VchType   VARCHAR(10)   NOT NULL,
    VchNo     VARCHAR(20)   NOT NULL,
    PrdID     VARCHAR(10)   NOT NULL,
    GLHeadID  VARCHAR(20)   NOT NULL,
    AcctID    VARCHAR(20)   NOT NULL,
    AcctBrID  VARCHAR(10)   NOT NULL,
    ValDt     VARCHAR(30)   NOT NULL,
    TxnType   VARCHAR(10)   NOT NULL,
    DrAmt     DECIMAL(18,2) NOT NULL,
    CrAmt     DECIMAL(18,2) NOT NULL,
    CyID      VARCHAR(5)    NOT NULL,
    Narration VARCHAR(200)  NOT NULL,
    InitFrom  VARCHAR(10)   NOT NULL,
    CrtdBy    VARCHAR(20)   NOT NULL,
    CrtdDt    VARCHAR(30)   NOT NULL
);

-- The inter-branch transfer register: one row per transfer (IBTNo) from the originating branch's
-- entry to the account at the opposite branch; Opp 'Y' for the opposite branch's row.
CREATE TABLE IBT_tRegister (
    IBTNo      VARCHAR(20)   NOT NULL,
    Opp        CHAR(1)       NOT NULL,
    OrgBrId    VARCHAR(10)   NOT NULL,
    OrgTxnId   VARCHAR(20)   NOT NULL,
    OrgOprId   VARCHAR(10)   NOT NULL,
    MainLdgr   VARCHAR(10)   NOT NULL,
    MainAcctId VARCHAR(20)   NOT NULL,
    OppBrId    VARCHAR(10)   NOT NULL,
    OppAcctId  VARCHAR(20)   NOT NULL,
    TxnAmt     DECIMAL(18,2) NOT NULL,
    ResAppr    CHAR(1)       NOT NULL,
    BusnsDt    VARCHAR(30)   NOT NULL,
    PRIMARY KEY (IBTNo, Opp)
);

-- Business rules of an operation (for one operation tag, or all when OprTag is NULL): RuleSP
-- names the procedure that checks the operation's XML and returns one row per breach.
CREATE TABLE SAM_tBusRule (
    OprID  VARCHAR(10) NOT NULL,
    OprTag VARCHAR(10) NULL,
    RuleSP VARCHAR(50) NOT NULL
);

-- The general-ledger head each head of an operation (SAM_tOprHead) posts to, its side (GLHeadIdCD
-- D/C) and voucher type.
CREATE TABLE SAM_tOprGLHead (
    OprID      VARCHAR(10) NOT NULL,
    OptnTypeID VARCHAR(10) NOT NULL,
    GLHeadID   VARCHAR(20) NOT NULL,
    GLHeadIdCD CHAR(1)     NOT NULL,
    VchType    VARCHAR(10) NOT NULL,
    PRIMARY KEY (OprID, OptnTypeID)
);

-- The menu whose charges a transfer from an operation to its contra operation by an option takes.
CREATE TABLE SAM_tTfrMnu (
    OprID         VARCHAR(10) NOT NULL,
    ContraOprtnID VARCHAR(10) NOT NULL,
    SetlmntID     VARCHAR(10) NOT NULL,
    MnuID         VARCHAR(10) NOT NULL,
    PRIMARY KEY (OprID, ContraOprtnID, SetlmntID)
);

-- The cash account of each cashier, and the branch's vault (CshrID 'VAULT'), in a currency.
CREATE TABLE CSH_tCashAcct (
    BrID   VARCHAR(10) NOT NULL,
    CshrID VARCHAR(20) NOT NULL,
    CyID   VARCHAR(5)  NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    PrdID  VARCHAR(10) NOT NULL,
    PRIMARY KEY (BrID, CshrID, CyID)
);

-- The account that stands for a ledger's (by its number) entries of a product, such as its IDH
-- account.
CREATE TABLE SAM_tLdgrAcct (
    LdgrNo INT         NOT NULL,
    PrdID  VARCHAR(10) NOT NULL,
    AcctPrdID VARCHAR(10) NOT NULL,
    AcctID VARCHAR(20) NOT NULL,
    PRIMARY KEY (LdgrNo, PrdID)
);

-- The operation a product posts to by itself for a contra operation.
CREATE TABLE SAM_tAutoPost (
    PrdID         VARCHAR(10) NOT NULL,
    ContraOprtnID VARCHAR(10) NOT NULL,
    AutoOprID     VARCHAR(10) NOT NULL,
    PRIMARY KEY (PrdID, ContraOprtnID)
);

-- The inter-branch operation an automatic business operation posts at a branch, with its account.
CREATE TABLE IBT_tAutoBO (
    AutoBO     VARCHAR(20) NOT NULL,
    BrID       VARCHAR(10) NOT NULL,
    AOprtnID   VARCHAR(10) NOT NULL,
    OprtnType  VARCHAR(10) NOT NULL,
    TxnProduct VARCHAR(10) NOT NULL,
    TxnAcNo    VARCHAR(20) NOT NULL,
    PRIMARY KEY (AutoBO, BrID)
);

-- The default configuration XML of a product category.
CREATE TABLE SAM_tPrdDefault (
    PrdCtgy VARCHAR(10) NOT NULL PRIMARY KEY,
    XmlStr  TEXT        NOT NULL
);

-- Product configurations as their XML. Status: Saved, Approve (sent for approval), Approved (its
-- product is in SAM_tPrdMst).
CREATE TABLE SAM_tPrdConfig (
    PkID     INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    PrdID    VARCHAR(20)  NOT NULL,
    XmlStr   MEDIUMTEXT   NOT NULL,
    Status   VARCHAR(10)  NOT NULL,
    CrtdBy   VARCHAR(20)  NOT NULL,
    CrtdDt   VARCHAR(30)  NOT NULL,
    ApprvdBy VARCHAR(20)  NULL,
    ApprvdDt VARCHAR(30)  NULL
);

-- The interest rates of the products that approved configurations created.
CREATE TABLE SAM_tPrdIntRate (
    SlNo                INT         NOT NULL AUTO_INCREMENT PRIMARY KEY,
    PrdID               VARCHAR(10) NOT NULL REFERENCES SAM_tPrdMst (PrdID),
    EffDate             VARCHAR(10) NOT NULL,
    Type                VARCHAR(10) NOT NULL,
    DurSlabType         VARCHAR(10) NOT NULL,
    DurSlabLower        VARCHAR(20) NOT NULL,
    DurSlabUpper        VARCHAR(20) NOT NULL,
    AmtSlabType         VARCHAR(10) NOT NULL,
    AmtSlabLower        VARCHAR(20) NOT NULL,
    AmtSlabUpper        VARCHAR(20) NOT NULL,
    AmtPercentSlabType  VARCHAR(10) NOT NULL,
    AmtPercentSlabLower VARCHAR(20) NOT NULL,
    AmtPercentSlabUpper VARCHAR(20) NOT NULL,
    ROI                 VARCHAR(20) NOT NULL,
    PenalROI            VARCHAR(20) NOT NULL,
    Penalty             VARCHAR(20) NOT NULL,
    ExpiryROI           VARCHAR(20) NOT NULL,
    PreClsROI           VARCHAR(20) NOT NULL
);

-- Cash denominations
CREATE TABLE SAM_tCurrency (
    CyID   VARCHAR(5)  NOT NULL PRIMARY KEY,
    CyName VARCHAR(50) NOT NULL
);

-- The notes and coins of each currency.
CREATE TABLE FRW_tDenomination (
    DenomID   VARCHAR(10)   NOT NULL PRIMARY KEY,
    CyID      VARCHAR(5)    NOT NULL REFERENCES SAM_tCurrency (CyID),
    DenomName VARCHAR(30)   NOT NULL,
    DenomVal  DECIMAL(12,2) NOT NULL
);

-- Accounts and their enquiries, customer images
-- Customers' stored images (ImgPath: the file's name under the ImgUpPath folder).
CREATE TABLE CUS_tImgDetl (
    CusID   VARCHAR(20)  NOT NULL REFERENCES CUS_tCusMst (CusID),
    Purpose VARCHAR(10)  NOT NULL,
    ImgType VARCHAR(30)  NOT NULL,
    ImgPath VARCHAR(200) NOT NULL,
    PRIMARY KEY (CusID, Purpose, ImgType)
);

-- Transactions. AuthBy is NULL until the transaction is authorised; InstType CHQ is a cheque
-- with its number in InstID.
CREATE TABLE SAM_tTxn (
    TxnID     VARCHAR(20)   NOT NULL PRIMARY KEY,
    BrID      VARCHAR(10)   NOT NULL,
    PrdID     VARCHAR(10)   NOT NULL,
    AcctID    VARCHAR(20)   NOT NULL,
    TxnDt     DATE          NOT NULL,
    CrDr      CHAR(1)       NOT NULL,
    Amount    DECIMAL(18,2) NOT NULL,
    Ledger    VARCHAR(10)   NOT NULL,
    InstType  VARCHAR(10)   NOT NULL DEFAULT '',
    InstID    VARCHAR(20)   NOT NULL DEFAULT '',
    Narration VARCHAR(100)  NOT NULL DEFAULT '',
    EntBy     VARCHAR(20)   NOT NULL,
    AuthBy    VARCHAR(20)   NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

-- Charges on an account: PF processing fee, RC renewal charge.
CREATE TABLE SAM_tAcctChrg (
    BrID     VARCHAR(10)   NOT NULL,
    PrdID    VARCHAR(10)   NOT NULL,
    AcctID   VARCHAR(20)   NOT NULL,
    ChrgType VARCHAR(2)    NOT NULL,
    ChrgDt   DATE          NOT NULL,
    Amount   DECIMAL(18,2) NOT NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

-- Cheque books issued, stopped cheques and liens on an account.
CREATE TABLE SAM_tChqBook (
    BrID      VARCHAR(10) NOT NULL,
    PrdID     VARCHAR(10) NOT NULL,
    AcctID    VARCHAR(20) NOT NULL,
    FromChqNo INT         NOT NULL,
    ToChqNo   INT         NOT NULL,
    IssueDt   DATE        NOT NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

CREATE TABLE SAM_tStopChq (
    BrID   VARCHAR(10)  NOT NULL,
    PrdID  VARCHAR(10)  NOT NULL,
    AcctID VARCHAR(20)  NOT NULL,
    ChqNo  INT          NOT NULL,
    StopDt DATE         NOT NULL,
    Reason VARCHAR(100) NOT NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

CREATE TABLE SAM_tLien (
    BrID    VARCHAR(10)   NOT NULL,
    PrdID   VARCHAR(10)   NOT NULL,
    AcctID  VARCHAR(20)   NOT NULL,
    LienID  VARCHAR(20)   NOT NULL PRIMARY KEY,
    LienDt  DATE          NOT NULL,
    LienAmt DECIMAL(18,2) NOT NULL,
    Remarks VARCHAR(100)  NOT NULL DEFAULT '',
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

-- A loan's repayment schedule, its post-dated cheques, and the loans refinanced under a
-- refinance id.
CREATE TABLE LON_tSchedule (
    BrID      VARCHAR(10)   NOT NULL,
    PrdID     VARCHAR(10)   NOT NULL,
    AcctID    VARCHAR(20)   NOT NULL,
    InstNo    INT           NOT NULL,
    DueDt     DATE          NOT NULL,
    Principal DECIMAL(18,2) NOT NULL,
    Interest  DECIMAL(18,2) NOT NULL,
    PaidAmt   DECIMAL(18,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (BrID, PrdID, AcctID, InstNo),
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

CREATE TABLE LON_tPDC (
    BrID   VARCHAR(10)   NOT NULL,
    PrdID  VARCHAR(10)   NOT NULL,
    AcctID VARCHAR(20)   NOT NULL,
    ChqNo  VARCHAR(20)   NOT NULL,
    ChqDt  DATE          NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    Status VARCHAR(10)   NOT NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

CREATE TABLE LON_tRefinance (
    RefinanceID VARCHAR(20)   NOT NULL,
    BrID        VARCHAR(10)   NOT NULL,
    PrdID       VARCHAR(10)   NOT NULL,
    AcctID      VARCHAR(20)   NOT NULL,
    RefiDt      DATE          NOT NULL,
    RefiAmt     DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (RefinanceID, BrID, PrdID, AcctID),
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

-- Tax deducted at source from a deposit's interest.
CREATE TABLE DEP_tTDS (
    BrID   VARCHAR(10)   NOT NULL,
    PrdID  VARCHAR(10)   NOT NULL,
    AcctID VARCHAR(20)   NOT NULL,
    TDSDt  DATE          NOT NULL,
    IntAmt DECIMAL(18,2) NOT NULL,
    TDSAmt DECIMAL(18,2) NOT NULL,
    FOREIGN KEY (BrID, PrdID, AcctID) REFERENCES SAM_tAcctMst (BrID, PrdID, AcctID)
);

-- Customer images and data export
-- Uploaded images that wait for another user than CrtdBy to approve them into CUS_tImgDetl.
CREATE TABLE CUS_tImgDetlUnAuth (
    CusID   VARCHAR(20)  NOT NULL REFERENCES CUS_tCusMst (CusID),
    Purpose VARCHAR(10)  NOT NULL,
    ImgType VARCHAR(30)  NOT NULL,
    ImgPath VARCHAR(200) NOT NULL,
    CrtdBy  VARCHAR(20)  NOT NULL,
    PRIMARY KEY (CusID, Purpose, ImgType)
);

-- The folder that holds the image files (one row), as the web host sees it.
CREATE TABLE CUS_tImgConfig (
    ImgUpPath VARCHAR(200) NOT NULL
);

-- transaction look-ups
-- The products a list offers: a screen's menu id (the products it accepts) or a look-up's list
-- (BPV, BPVST, GLST). GL heads are products of type GL, the banks' (BRS) accounts of type BRS.
CREATE TABLE SAM_tPrdList (
    ListID VARCHAR(10) NOT NULL,
    PrdID  VARCHAR(10) NOT NULL REFERENCES SAM_tPrdMst (PrdID),
    PRIMARY KEY (ListID, PrdID)
);

-- The GL heads of a product and the option type under which each serves it.
CREATE TABLE SAM_tPrdGLHead (
    PrdID      VARCHAR(10) NOT NULL REFERENCES SAM_tPrdMst (PrdID),
    GLHeadID   VARCHAR(10) NOT NULL REFERENCES SAM_tPrdMst (PrdID),
    OptnTypeID VARCHAR(10) NOT NULL,
    PRIMARY KEY (PrdID, GLHeadID, OptnTypeID)
);

-- Drawee banks and their branches; MICRNo is the branch's code printed on its cheques.
CREATE TABLE CLG_tBank (
    BankCode VARCHAR(10)  NOT NULL PRIMARY KEY,
    BnkName  VARCHAR(100) NOT NULL
);

CREATE TABLE CLG_tBankBr (
    BankCode   VARCHAR(10)  NOT NULL REFERENCES CLG_tBank (BankCode),
    BankBrCode VARCHAR(10)  NOT NULL,
    OBBrName   VARCHAR(100) NOT NULL,
    MICRNo     VARCHAR(9)   NOT NULL UNIQUE,
    PRIMARY KEY (BankCode, BankBrCode)
);

CREATE TABLE FRW_tChequeType (
    ChqTypeID   VARCHAR(10) NOT NULL PRIMARY KEY,
    ChqTypeName VARCHAR(50) NOT NULL
);

-- Demand-draft series: the number of the next draft a branch issues for an operation, drawn on the
-- account AcctID.
CREATE TABLE REM_tDDSeries (
    BrID     VARCHAR(10) NOT NULL,
    OprID    VARCHAR(10) NOT NULL,
    AcctID   VARCHAR(20) NOT NULL,
    CurValue BIGINT      NOT NULL,
    PRIMARY KEY (BrID, OprID)
);

-- Remittance settings: AutoGenFlag 'Y' when draft numbers are generated.
CREATE TABLE REM_tParam (
    AutoGenFlag CHAR(1) NOT NULL
);

-- The clearing types of each clearing option; EntryScr and OpenCloseScr are 'Y' where the entry
-- screens and the clearing open and close screens offer the type.
CREATE TABLE CLG_tClrType (
    ClrOption    VARCHAR(10) NOT NULL,
    ClrTypeID    VARCHAR(10) NOT NULL,
    ClrTypeName  VARCHAR(50) NOT NULL,
    EntryScr     CHAR(1)     NOT NULL,
    OpenCloseScr CHAR(1)     NOT NULL,
    PRIMARY KEY (ClrOption, ClrTypeID)
);

-- End-of-day tasks
-- One row per step of an end-of-day task (clsTaskStatusUpdation).
CREATE TABLE SAM_tTaskStatus (
    TaskStatusID INT          NOT NULL AUTO_INCREMENT PRIMARY KEY,
    TaskID       VARCHAR(20)  NULL,
    TaskName     VARCHAR(100) NULL,
    TaskLevel    VARCHAR(10)  NULL,
    ParamNames   VARCHAR(500) NULL,
    ParamValues  VARCHAR(500) NULL,
    RecordCount  INT          NOT NULL,
    FailedCount  INT          NOT NULL,
    BusnsDt      VARCHAR(30)  NULL,
    Status       VARCHAR(500) NULL,
    ErrMsg       VARCHAR(500) NULL,
    UserID       VARCHAR(20)  NULL,
    LoggedAt     DATETIME     NOT NULL DEFAULT CURRENT_TIMESTAMP
);

-- End-of-day tasks
-- The balances the ALM calculation puts into buckets: RepriceDt is NULL for a fixed-rate balance.
CREATE TABLE ALM_tBalance (
    BrID       VARCHAR(10)   NOT NULL,
    AcctID     VARCHAR(20)   NOT NULL,
    Balance    DECIMAL(18,2) NOT NULL,
    MaturityDt DATE          NOT NULL,
    RepriceDt  DATE          NULL
);

-- The buckets of an ALM run: ALMType IR, Time or IRTime.
CREATE TABLE ALM_tResult (
    BrID    VARCHAR(10)   NOT NULL,
    ValueDt DATE          NOT NULL,
    ALMType VARCHAR(10)   NOT NULL,
    Bucket  VARCHAR(10)   NOT NULL,
    Amount  DECIMAL(18,2) NOT NULL,
    PRIMARY KEY (BrID, ValueDt, ALMType, Bucket)
);

-- End-of-day tasks
-- The P&L ledger accounts of a branch, with the general-ledger head of their voucher rows: the P&L
-- transfer empties the income and expense accounts into the branch's P&L account (PLAcct 'Y').
CREATE TABLE PL_tLdgrAcct (
    BrID     VARCHAR(10) NOT NULL,
    PrdID    VARCHAR(10) NOT NULL,
    AcctID   VARCHAR(20) NOT NULL,
    GLHeadID VARCHAR(20) NOT NULL,
    PLAcct   CHAR(1)     NOT NULL DEFAULT 'N',
    PRIMARY KEY (BrID, PrdID, AcctID)
);

-- Interest accrued on an account at Rate % a year since FromDt, against its interest account:
-- Purpose ACCRUPROPOSAL credits a deposit, ODPROPOSAL charges an overdrawn account. AccruedAmt is
-- the last accrual posted, until the reversal takes it back.
CREATE TABLE IRC_tAccrual (
    BrID        VARCHAR(10)   NOT NULL,
    PrdID       VARCHAR(10)   NOT NULL,
    AcctID      VARCHAR(20)   NOT NULL,
    Purpose     VARCHAR(20)   NOT NULL,
    Rate        DECIMAL(9,4)  NOT NULL,
    FromDt      DATE          NOT NULL,
    GLHeadID    VARCHAR(20)   NOT NULL,
    IntPrdID    VARCHAR(10)   NOT NULL,
    IntAcctID   VARCHAR(20)   NOT NULL,
    IntGLHeadID VARCHAR(20)   NOT NULL,
    AccruedAmt  DECIMAL(18,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (BrID, PrdID, AcctID, Purpose)
);

-- Term deposits: the amount, yearly rate and period (days) of the running term and its maturity;
-- an account with AutoRenew 'Y' is renewed for another period on maturity, its interest for the
-- term credited from the interest account (IntPrdID, IntAcctID). GLHeadID and IntGLHeadID are the
-- heads of their voucher rows.
CREATE TABLE DEP_tDepAcctMst (
    BrID        VARCHAR(10)   NOT NULL,
    PrdID       VARCHAR(10)   NOT NULL,
    AcctID      VARCHAR(20)   NOT NULL,
    DepAmt      DECIMAL(18,2) NOT NULL,
    IntRate     DECIMAL(9,4)  NOT NULL,
    PeriodDays  INT           NOT NULL,
    MaturityDt  DATE          NOT NULL,
    AutoRenew   CHAR(1)       NOT NULL DEFAULT 'Y',
    GLHeadID    VARCHAR(20)   NOT NULL,
    IntPrdID    VARCHAR(10)   NOT NULL,
    IntAcctID   VARCHAR(20)   NOT NULL,
    IntGLHeadID VARCHAR(20)   NOT NULL,
    PRIMARY KEY (BrID, PrdID, AcctID)
);

-- Standing instructions: each moves TxnAmount from a debit account (by operation DrBOID) to a
-- credit account (CrBOID), settled by AmtSetlmnt, every FreqMonths months from NextDt; the status
-- (S executed, F failed) and date of its last run.
CREATE TABLE SI_tSettings (
    SIID       VARCHAR(20)   NOT NULL PRIMARY KEY,
    BrID       VARCHAR(10)   NOT NULL,
    DrBOID     VARCHAR(10)   NOT NULL,
    DrBrID     VARCHAR(10)   NOT NULL,
    DrPrdID    VARCHAR(10)   NOT NULL,
    DrAcctID   VARCHAR(20)   NOT NULL,
    CrBOID     VARCHAR(10)   NOT NULL,
    CrBrID     VARCHAR(10)   NOT NULL,
    CrPrdID    VARCHAR(10)   NOT NULL,
    CrAcctID   VARCHAR(20)   NOT NULL,
    TxnAmount  DECIMAL(18,2) NOT NULL,
    AmtSetlmnt VARCHAR(10)   NOT NULL,
    NextDt     DATE          NOT NULL,
    FreqMonths INT           NOT NULL DEFAULT 1,
    Status     CHAR(1)       NULL,
    LastRunDt  DATE          NULL
);

-- Pay-out types: the operations that debit the paying account and credit the receiving one, the
-- settlement, and whether an account receives the whole amount (AmtLdgr 'C') or its
-- CreditPercentage share of it ('D'); AmtField names the amount paid.
CREATE TABLE SAM_tPayOutType (
    PayOutTypeID VARCHAR(10) NOT NULL PRIMARY KEY,
    DrBOID       VARCHAR(10) NOT NULL,
    CrBOID       VARCHAR(10) NOT NULL,
    AmtLdgr      CHAR(1)     NOT NULL,
    AmtSetlmnt   VARCHAR(10) NOT NULL,
    AmtField     VARCHAR(20) NOT NULL
);

-- The pay-outs of a branch: the balance of the paying account (Dr...) goes to the receiving one
-- (Cr...), whole or by its CreditPercentage share; the row with Excess 'Y' receives what the
-- shares leave of a distribution account.
CREATE TABLE SAM_tPayOutAcct (
    PayOutTypeID     VARCHAR(10)  NOT NULL,
    BrID             VARCHAR(10)  NOT NULL,
    DrPrdID          VARCHAR(10)  NOT NULL,
    DrAcctID         VARCHAR(20)  NOT NULL,
    CrBrID           VARCHAR(10)  NOT NULL,
    CrPrdID          VARCHAR(10)  NOT NULL,
    CrAcctID         VARCHAR(20)  NOT NULL,
    CreditPercentage DECIMAL(9,4) NOT NULL DEFAULT 0,
    Excess           CHAR(1)      NOT NULL DEFAULT 'N',
    PRIMARY KEY (PayOutTypeID, BrID, DrAcctID, CrAcctID)
);
