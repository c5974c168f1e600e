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
