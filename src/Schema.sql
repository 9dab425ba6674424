-- The tables of a location's database that BraviRia reads and writes (plain T-SQL).
CREATE TABLE Server (
    LocationID INT NOT NULL PRIMARY KEY,
    MLExeVersion FLOAT NOT NULL DEFAULT 8.0006,
    MLGUID NVARCHAR(50) NULL,
    DatabaseVersion NVARCHAR(20) NOT NULL DEFAULT '1.0001',
    TimeInterval NVARCHAR(5) NOT NULL DEFAULT '00:05',
    RecdBatchSize INT NOT NULL DEFAULT 10,
    ExportFolder NVARCHAR(260) NULL,
    ImportFolder NVARCHAR(260) NULL
);

CREATE TABLE LocationMaster (
    LocationID INT NOT NULL PRIMARY KEY,
    LocationCode NVARCHAR(10) NOT NULL,
    LocationName NVARCHAR(50) NOT NULL,
    EmailAddress NVARCHAR(100) NULL,
    EmailPassword NVARCHAR(100) NULL,
    IncomingMailServer NVARCHAR(100) NULL,
    IncomingServerport NVARCHAR(10) NULL,
    OutgoingMailServer NVARCHAR(100) NULL,
    OutgoingServerport NVARCHAR(10) NULL,
    OutgoingAuthentication BIT NOT NULL DEFAULT 0,
    UseSSL BIT NOT NULL DEFAULT 0,
    IPLastSend DATETIME NULL,
    IPLastRecd DATETIME NULL,
    PendingData INT NULL
);

CREATE TABLE UserMaster (
    UserID INT NOT NULL PRIMARY KEY,
    UserName NVARCHAR(50) NOT NULL,
    Password NVARCHAR(100) NULL
);

CREATE TABLE OptionChild (
    OptionTypeID INT NOT NULL PRIMARY KEY,
    OptionData NVARCHAR(4000) NULL
);

CREATE TABLE OutBoxData (
    ID INT NOT NULL PRIMARY KEY,
    OutBoxXML NVARCHAR(4000) NOT NULL,
    LocationID INT NOT NULL,
    IsResponse INT NOT NULL DEFAULT 0,
    IsUploaded BIT NOT NULL DEFAULT 0,
    Priority INT NOT NULL DEFAULT 0
);

CREATE TABLE InboxData (
    ID INT NOT NULL PRIMARY KEY,
    InboxXML NVARCHAR(4000) NOT NULL,
    isInserted BIT NOT NULL DEFAULT 0
);
