-- Tables of LORVAVEX.MINETRA.CoreFoundation (PostgreSQL). One section an area of the library.

-- Area 1: ABCP login lockout
CREATE TABLE LOCKTABLE (
    MAC VARCHAR(100) PRIMARY KEY,
    Info_Equipo VARCHAR(500),
    LoginRetries INTEGER NOT NULL DEFAULT 0
);

-- Area 2: Estuder audit log, client configuration, module variables, option types
CREATE TABLE EXEC02 (
    Id SERIAL PRIMARY KEY,
    OptionType VARCHAR(100) NOT NULL
);

CREATE TABLE CONFIG99 (
    Id SERIAL PRIMARY KEY,
    Image BYTEA,
    ImageName VARCHAR(500),
    LogoFileData BYTEA,
    LogoFileName VARCHAR(500),
    SmtpServer VARCHAR(200),
    SmtpPort INTEGER,
    SmtpLogin VARCHAR(200),
    SmtpPass VARCHAR(200),
    SmtpSSL BOOLEAN,
    TrainingProjectId INTEGER NOT NULL DEFAULT 0,
    OptionTypeId INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE BITACORA (
    Id SERIAL PRIMARY KEY,
    UserId INTEGER NOT NULL,
    LogType INTEGER NOT NULL,
    LogMessage TEXT NOT NULL,
    StationName VARCHAR(200),
    LogDate TIMESTAMP NOT NULL
);

CREATE TABLE MODULEVARIABLES (
    Id SERIAL PRIMARY KEY,
    OptionType VARCHAR(100) NOT NULL,
    VariableName VARCHAR(200) NOT NULL,
    VariableValue VARCHAR(4000)
);


-- Area 3: ABCP messages, flags, permissions


-- Area 4: Estuder menus
CREATE TABLE NIVMEN00 (
    ID_NIVMEN00 SERIAL PRIMARY KEY,
    IsActive BOOLEAN NOT NULL DEFAULT FALSE,
    ParentId INTEGER NOT NULL DEFAULT 0,
    OptionName VARCHAR(200),
    Description VARCHAR(500),
    SystemId INTEGER NOT NULL DEFAULT 0,
    ProgramCode VARCHAR(100)
);

CREATE TABLE FILE01 (
    ID_FILE01 SERIAL PRIMARY KEY,
    ID_NIVMEN00 INTEGER NOT NULL,
    FileFullPath VARCHAR(1000),
    Parameters VARCHAR(1000),
    ItemType INTEGER NOT NULL DEFAULT 0,
    LongDescription VARCHAR(1000),
    ShortDescription VARCHAR(200),
    ProgramCode VARCHAR(100),
    Icon BYTEA,
    UrlDocumentation VARCHAR(1000)
);

CREATE TABLE MENUPERMITIONS (
    Id SERIAL PRIMARY KEY,
    Initials VARCHAR(50),
    PositionCode VARCHAR(50),
    GroupCode VARCHAR(50),
    ItemId INTEGER NOT NULL,
    Permition BOOLEAN NOT NULL
);


-- Area 5: local licence, product version


-- Area 6: eBook books and file attachments


-- Area 7: eBook field attachments


-- Area 8: eBook internal books


