-- GalaxyTrack database: the tables and columns Core's statements use.
CREATE TABLE StationMaster (
    Name NVARCHAR(50) NOT NULL PRIMARY KEY,
    Description NVARCHAR(255) NULL,
    CreationDate DATETIME NULL,
    ActivationKey NVARCHAR(255) NULL,
    IPAddress NVARCHAR(50) NULL,
    AuthToken NVARCHAR(50) NULL,
    AuthTimestamp DATETIME NULL,
    LicenseKey NVARCHAR(2000) NULL,
    SoftwareVersion NVARCHAR(50) NULL,
    SessionStartCLRDT DATETIME NULL,
    SessionStartDBDT DATETIME NULL
);
CREATE TABLE GetOneBox (
    CustNumC DECIMAL(20,0) NOT NULL,
    SubSystem NVARCHAR(50) NULL,
    Iddd DATETIME NULL,
    ItemNumber NVARCHAR(50) NULL,
    EpcData NVARCHAR(37) NULL,
    TagTID NVARCHAR(50) NULL,
    FilterVal INT NULL,
    PartitionVal INT NULL,
    CompanyPrefix BIGINT NULL,
    ItemRef BIGINT NULL,
    SerNum BIGINT NULL,
    OperatorID NVARCHAR(50) NULL,
    AddDateTime DATETIME NULL
);
CREATE TABLE GetTwoOrderHead (
    CustOrderNumber DECIMAL(20,0) NOT NULL
);
CREATE TABLE GetTwoRFIDList (
    CustOrderNumber DECIMAL(20,0) NOT NULL,
    PickListNumber BIGINT NULL,
    ItemNumber NVARCHAR(50) NULL,
    EPCData NVARCHAR(37) NULL,
    TagTID NVARCHAR(50) NULL,
    OperatorID NVARCHAR(50) NULL
);
