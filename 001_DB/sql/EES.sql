-- Gateway database (EES) used by the DB library (MSSQL.vb, Config.vb).
-- Run in the target database; creates the tables with the columns the library reads and writes.

CREATE TABLE tblConfig (
    ConfigID bigint IDENTITY(1,1) PRIMARY KEY,
    ModuleName nvarchar(50) NOT NULL,
    SectionName nvarchar(100) NOT NULL,
    ConfigValue nvarchar(1000) NULL,
    CanEdit char(1) NOT NULL,
    Description nvarchar(255) NULL
);

CREATE TABLE tblOutLog (
    OutLogID bigint IDENTITY(1,1) PRIMARY KEY,
    TPoA nvarchar(20) NULL,
    MSISDN nvarchar(20) NOT NULL,
    SMSText nvarchar(160) NOT NULL,
    Schedule datetime NOT NULL,
    Priority int NOT NULL,
    Status char(1) NOT NULL,
    COMPort int NOT NULL,
    Retry int NOT NULL,
    ExtLinkID bigint NULL,
    MsgReference int NULL,
    DeliverAt datetime NULL,
    ReportTime datetime NULL
);

CREATE TABLE tblInLog (
    InLogID bigint IDENTITY(1,1) PRIMARY KEY,
    SMSText nvarchar(1000) NULL,
    MSISDN nvarchar(20) NULL,
    SMSC nvarchar(20) NULL,
    SMSCTimestamp datetime NULL,
    COMPort int NOT NULL,
    Status nvarchar(50) NOT NULL,
    ProcessID int NOT NULL
);

CREATE TABLE tblUsages (
    Direction nvarchar(10) NOT NULL,
    Credits int NOT NULL,
    COMPort int NOT NULL
);

CREATE TABLE tblDevices (
    COMPort int PRIMARY KEY,
    Direction char(1) NOT NULL,
    Pause char(1) NOT NULL,
    Status nvarchar(20) NOT NULL,
    LastUpdate datetime NULL,
    DefaultPort char(1) NOT NULL,
    VirtualPort char(1) NOT NULL,
    VGSMUser nvarchar(50) NULL,
    VGSMPassword nvarchar(50) NULL
);

CREATE TABLE tblRoute (
    MobileBegins bigint NOT NULL,
    MobileEnds bigint NOT NULL,
    COMPort int NOT NULL
);

CREATE TABLE tblKeyword (
    Keyword nvarchar(160) NOT NULL,
    Port int NOT NULL,
    ProcessID int NOT NULL,
    ProcessName nvarchar(50) NOT NULL,
    IAction nvarchar(50) NULL,
    Path nvarchar(255) NULL,
    MapParameter nvarchar(255) NULL
);
