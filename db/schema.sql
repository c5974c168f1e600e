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
