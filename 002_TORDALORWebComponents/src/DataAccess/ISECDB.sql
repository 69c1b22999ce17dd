-- ISECDB: the DB2 tables that DataAccess/SPSDB2Provider*.vb reads and writes.
-- Run with the DB2 command line processor, e.g. db2 -tvf ISECDB.sql after CONNECT TO ISECDB.
-- Columns the code reads as Char are CHAR(1), as Integer INTEGER, as String VARCHAR; only
-- Users.GroupCode and Users.Email may be NULL. Times are kept as text ("yyyy-MM-dd HH:mm:ss").

-- Column order is the order of CreateUnknownUser's INSERT (UserInfo's fields).
CREATE TABLE Users (
    SerialNo          VARCHAR(64)   NOT NULL PRIMARY KEY,
    GroupCode         VARCHAR(64),
    UserName          VARCHAR(256)  NOT NULL,
    Password          VARCHAR(256)  NOT NULL,
    Email             VARCHAR(256),
    PagesCurrent      INTEGER       NOT NULL,
    PagesLimitDefault INTEGER       NOT NULL,
    PagesLimitAdded   INTEGER       NOT NULL,
    PagesLimitPrinted INTEGER       NOT NULL,
    ApproverSerialNo  VARCHAR(64)   NOT NULL,
    NoLimitation      CHAR(1)       NOT NULL,
    Role              CHAR(1)       NOT NULL
);

-- JobID rises with every insert: GetJobInfoByUserSerialNoAndStartTime takes MAX(JobID).
CREATE TABLE JobInfo (
    JobID             INTEGER       NOT NULL GENERATED ALWAYS AS IDENTITY PRIMARY KEY,
    LCJobID           INTEGER       NOT NULL,
    PbPJobID          INTEGER       NOT NULL,
    UserSerialNo      VARCHAR(64)   NOT NULL,
    UserName          VARCHAR(256)  NOT NULL,
    ComputerName      VARCHAR(256)  NOT NULL,
    IPAddress         VARCHAR(64)   NOT NULL,
    Hostname          VARCHAR(256)  NOT NULL,
    MACAddress        VARCHAR(64)   NOT NULL,
    StartTime         VARCHAR(32)   NOT NULL,
    EventTime         VARCHAR(32)   NOT NULL,
    EndTime           VARCHAR(32)   NOT NULL,
    DocumentName      VARCHAR(1024) NOT NULL,
    Pages             INTEGER       NOT NULL,
    PaperName         VARCHAR(256)  NOT NULL,
    PaperSize         VARCHAR(256)  NOT NULL,
    Color             CHAR(1)       NOT NULL,
    Duplex            CHAR(1)       NOT NULL,
    Copies            INTEGER       NOT NULL,
    PrinterName       VARCHAR(256)  NOT NULL,
    PortName          VARCHAR(256)  NOT NULL,
    Application       VARCHAR(256)  NOT NULL,
    OS                VARCHAR(256)  NOT NULL,
    Header            CHAR(1)       NOT NULL,
    Footer            CHAR(1)       NOT NULL,
    WaterMark         CHAR(1)       NOT NULL,
    DHI               CHAR(1)       NOT NULL,
    EventID           INTEGER       NOT NULL,
    PagesCurrent      INTEGER       NOT NULL,
    ApproverName      VARCHAR(256)  NOT NULL,
    SoftwareVersion   VARCHAR(64)   NOT NULL,
    SettingVersion    VARCHAR(64)   NOT NULL,
    LocalLog          CHAR(1)       NOT NULL,
    Description       VARCHAR(1024) NOT NULL
);

-- One row; every UPDATE of it has no WHERE clause.
CREATE TABLE SysSetting (
    WebTimeout                INTEGER      NOT NULL,
    WebContact                VARCHAR(256) NOT NULL,
    LDAPServerHostname        VARCHAR(256) NOT NULL,
    LDAPServerPortNumber      INTEGER      NOT NULL,
    LDAPServerProtocolVersion INTEGER      NOT NULL,
    LDAPServerBaseDN          VARCHAR(256) NOT NULL,
    LDAPServerAuthMethod      INTEGER      NOT NULL,
    LimitationEnabled         INTEGER      NOT NULL,
    LimitationResetType       INTEGER      NOT NULL,
    LimitationResetTime       VARCHAR(32)  NOT NULL,
    LimitationResetDateTime   VARCHAR(32)  NOT NULL,
    LimitationResetLastDate   VARCHAR(32)  NOT NULL,
    LimitationResetDate1      INTEGER      NOT NULL,
    LimitationResetInterval   INTEGER      NOT NULL
);

INSERT INTO SysSetting VALUES (20, '', 'localhost', 389, 3, '', 1, 0, 0, '00:00', '', '', 1, 1);

-- Nothing in the code writes the messages; the jobs refer to them by EventID.
CREATE TABLE EventMessage (
    EventID    INTEGER      NOT NULL PRIMARY KEY,
    MessageWeb VARCHAR(256) NOT NULL
);

INSERT INTO EventMessage VALUES (1, 'Held on the server');
INSERT INTO EventMessage VALUES (2, 'Printed');
INSERT INTO EventMessage VALUES (3, 'Deleted');
INSERT INTO EventMessage VALUES (4, 'Cancelled by the user');
INSERT INTO EventMessage VALUES (5, 'Approved');
INSERT INTO EventMessage VALUES (6, 'Rejected by the approver');
INSERT INTO EventMessage VALUES (7, 'Page limit reached');
INSERT INTO EventMessage VALUES (8, 'Printer not allowed');
INSERT INTO EventMessage VALUES (9, 'Print error');

-- Column order is the order of AddPrinter's INSERT.
CREATE TABLE Printers (
    PrinterName VARCHAR(256) NOT NULL PRIMARY KEY,
    Printable   CHAR(1)      NOT NULL,
    Limitation  CHAR(1)      NOT NULL
);
