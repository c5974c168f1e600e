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


-- transaction look-ups
-- (Customers, products, accounts, transactions, loan schedules and post-dated cheques as the
-- account enquiries keep them; operations and settlement options as the business options do.)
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
