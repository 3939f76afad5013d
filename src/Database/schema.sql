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
CREATE TABLE LOCALLICENSE (
    Id SERIAL PRIMARY KEY,
    SerialKey VARCHAR(100),
    LicenseKey VARCHAR(500),
    ExpirationDate TIMESTAMP
);

CREATE TABLE DBMINETRALICENSE (
    Id INTEGER PRIMARY KEY,
    SerialKey VARCHAR(100),
    ClientId INTEGER,
    CreationDate TIMESTAMP,
    ExpirationDate TIMESTAMP,
    MaximumProjects INTEGER,
    MaximumUsers INTEGER,
    Status INTEGER,
    VerificationDate TIMESTAMP,
    LicenseType INTEGER,
    LicenseKey VARCHAR(500),
    Initial BOOLEAN,
    SecurityCode VARCHAR(100),
    Email VARCHAR(200),
    SecretQuestion VARCHAR(200),
    SecretAnswer VARCHAR(200),
    IsLibrary BOOLEAN,
    LibraryName VARCHAR(200),
    Comment VARCHAR(500),
    IsMaster BOOLEAN,
    Consecutivo INTEGER
);

CREATE TABLE PRODUCTINFO (
    Id SERIAL PRIMARY KEY,
    EstuderVersion VARCHAR(50)
);


-- Area 6: eBook books and file attachments
CREATE TABLE TEMPLATES (
    Id SERIAL PRIMARY KEY
);

CREATE TABLE TEMPLATE_FIELDS (
    TemplateId INTEGER NOT NULL,
    FieldOrder INTEGER NOT NULL,
    FieldName VARCHAR(100) NOT NULL,
    Description VARCHAR(500),
    FieldType VARCHAR(50),
    SectionType VARCHAR(10),
    Length INTEGER NOT NULL DEFAULT 0,
    BaseField INTEGER NOT NULL DEFAULT 0,
    Coord_X INTEGER NOT NULL DEFAULT 0,
    Coord_Y INTEGER NOT NULL DEFAULT 0,
    isMandatory BOOLEAN NOT NULL DEFAULT FALSE,
    Letter VARCHAR(50),
    Read_Only BOOLEAN NOT NULL DEFAULT FALSE,
    TabIndex INTEGER NOT NULL DEFAULT 0,
    Width INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (TemplateId, FieldOrder)
);

CREATE TABLE CONF_BLOQ (
    Id SERIAL PRIMARY KEY,
    Name VARCHAR(200) NOT NULL,
    ModuleName VARCHAR(200),
    MandatoryProcess VARCHAR(500),
    MandatoryParameters VARCHAR(500),
    TemplateId INTEGER NOT NULL DEFAULT 0,
    HeaderTableName VARCHAR(100),
    DetailTableName VARCHAR(100),
    IsExcelBook BOOLEAN NOT NULL DEFAULT FALSE,
    IsInternalBook BOOLEAN NOT NULL DEFAULT FALSE,
    IsWorkSpace BOOLEAN NOT NULL DEFAULT FALSE,
    IsVirtualBook BOOLEAN NOT NULL DEFAULT FALSE,
    isMonthlyBook BOOLEAN NOT NULL DEFAULT FALSE,
    IsForModule BOOLEAN NOT NULL DEFAULT FALSE,
    Deleted BOOLEAN NOT NULL DEFAULT FALSE
);

CREATE TABLE dbEf_FileAttach (
    Id SERIAL PRIMARY KEY,
    FileName VARCHAR(500),
    FileData BYTEA,
    ContentType VARCHAR(100),
    ProgramSec VARCHAR(100),
    IdSec INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE dbEf_TempCrystal (
    Id SERIAL PRIMARY KEY,
    FileData BYTEA
);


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
CREATE TABLE iDirectoryConfig (
    Id SERIAL PRIMARY KEY,
    BookId INTEGER NOT NULL,
    Code VARCHAR(100) NOT NULL,
    Description VARCHAR(500),
    Name VARCHAR(500),
    DefaultCodeSequence INTEGER
);

CREATE TABLE VariablesProyecto (
    Prva_Id SERIAL PRIMARY KEY,
    Pro_Programa VARCHAR(100),
    Sec_Seccion VARCHAR(100),
    Pva_Variable VARCHAR(100),
    Pva_Tipo VARCHAR(50),
    Pva_VALCAR VARCHAR(50),
    Pva_TextoMemo TEXT,
    Pva_ValNum NUMERIC NOT NULL DEFAULT 0,
    Pva_ValFec TIMESTAMP,
    Pva_Pk TEXT
);

CREATE TABLE TiposAct_Sistema (
    Tac_Id SERIAL PRIMARY KEY,
    Tac_Nombre TEXT NOT NULL
);

CREATE TABLE REPORTES_info (
    Id SERIAL PRIMARY KEY,
    Modified INTEGER NOT NULL DEFAULT 0
);


