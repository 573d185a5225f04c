-- CabineTrack Zenvilix database: the tables and columns that the Core service's SQL names.
CREATE TABLE [StationMaster] (
    Name NVARCHAR(50) NOT NULL PRIMARY KEY,
    Description NVARCHAR(150) NULL,
    CreationDate DATETIME NULL,
    ActivationKey NVARCHAR(100) NULL,
    LicenseKey NVARCHAR(1000) NULL,
    IPAddress NVARCHAR(50) NULL,
    AuthToken NVARCHAR(100) NULL,
    AuthTimestamp DATETIME NULL,
    TagMgrTimeOut INT NULL,
    TagMgrDupTime INT NULL,
    StationType NVARCHAR(20) NULL
);
CREATE TABLE [AntennaMaster] (
    StationName NVARCHAR(50) NOT NULL,
    PortalName NVARCHAR(50) NULL,
    AntennaID INT NOT NULL,
    RFIDAntenna INT NULL,
    TxPower REAL NULL,
    RxSensitivity INT NULL,
    Enabled INT NULL,
    TimeStamp DATETIME NULL,
    PRIMARY KEY (StationName, AntennaID)
);
CREATE TABLE [PortalAntennaMaster] (
    StationName NVARCHAR(50) NOT NULL,
    PortalName NVARCHAR(50) NULL,
    AntennaID INT NOT NULL,
    RFIDAntenna INT NULL,
    TxPower REAL NULL,
    RxSensitivity INT NULL,
    Enabled INT NULL,
    TimeStamp DATETIME NULL,
    PRIMARY KEY (StationName, AntennaID)
);
CREATE TABLE [TableMaster] (
    RecordId INT IDENTITY(1,1) PRIMARY KEY,
    TableName NVARCHAR(50) NULL,
    TableEntry NVARCHAR(50) NULL,
    Description NVARCHAR(150) NULL,
    Status NVARCHAR(10) NULL,
    TimeStamp DATETIME NULL
);
CREATE TABLE [TagTypeMaster] (
    RecordId INT NOT NULL PRIMARY KEY,
    TagTypeString NVARCHAR(50) NULL
);
CREATE TABLE [ObservationLog] (
    FilterValue INT NULL,
    StationName NVARCHAR(50) NULL,
    Portal NVARCHAR(30) NULL,
    Antenna INT NULL,
    ObsType NVARCHAR(5) NULL,
    UserId NVARCHAR(20) NULL,
    ErrorCode INT NULL,
    Code1 NVARCHAR(50) NULL,
    ObservationTime DATETIME NULL,
    EPCData NVARCHAR(40) NULL,
    SerializedTID NVARCHAR(50) NULL,
    TagType INT NULL,
    UnitID INT NULL,
    CartID NVARCHAR(30) NULL,
    PalletId BIGINT NULL
);
CREATE TABLE [InitializationLog] (
    FilterValue INT NULL,
    StationName NVARCHAR(50) NULL,
    Antenna INT NULL,
    ObsType NVARCHAR(5) NULL,
    ErrorCode INT NULL,
    Code1 NVARCHAR(50) NULL,
    ObservationTime DATETIME NULL,
    EPCData NVARCHAR(40) NULL,
    SerializedTID NVARCHAR(50) NULL
);
