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
CREATE TABLE MESSAGES (
    Id SERIAL PRIMARY KEY,
    MessageType INTEGER NOT NULL,
    DestinationId INTEGER NOT NULL,
    SenderId INTEGER NOT NULL,
    SenderName VARCHAR(200),
    Message TEXT,
    HTMLField TEXT,
    Asunto VARCHAR(500),
    NeedReadConfirmation BOOLEAN NOT NULL DEFAULT FALSE,
    IdConfirmationMessage INTEGER NOT NULL DEFAULT 0,
    InitialDate TIMESTAMP NOT NULL,
    FinalDate TIMESTAMP NOT NULL,
    ScheduleCode VARCHAR(100),
    Ubicacion VARCHAR(500),
    Readed BOOLEAN NOT NULL DEFAULT FALSE,
    SenderDeleted BOOLEAN NOT NULL DEFAULT FALSE
);

CREATE TABLE PERMISSIONS (
    Id SERIAL PRIMARY KEY,
    SystemId INTEGER NOT NULL,
    Index INTEGER NOT NULL,
    Description VARCHAR(500),
    UserDefault BOOLEAN NOT NULL DEFAULT FALSE
);

-- Users, read by the stand-in for LORVAVEX.PROCNASA.BusinessLayer.CLS_User (stubs/PROCNASA_CLS_User.vb).
CREATE TABLE USERS (
    Id SERIAL PRIMARY KEY,
    Email VARCHAR(200),
    UseMail BOOLEAN NOT NULL DEFAULT FALSE
);

-- Area 4: Estuder menus


-- Area 5: local licence, product version


-- Area 6: eBook books and file attachments


-- Area 7: eBook field attachments
CREATE TABLE FILEFIELDATTACH (
    Id SERIAL PRIMARY KEY,
    BookId INTEGER,
    SectionType VARCHAR(10),
    RowId INTEGER,
    FieldName VARCHAR(100),
    ContentType VARCHAR(50),
    FileData BYTEA,
    FileName VARCHAR(260),
    FileSize INTEGER,
    UploadDate TIMESTAMP,
    UserInitials VARCHAR(20)
);

-- Area 8: eBook internal books


