-- Tables of LORVAVEX.MINETRA.CoreFoundation (PostgreSQL). One section an area of the library.

-- Area 1: ABCP login lockout
CREATE TABLE LOCKTABLE (
    MAC VARCHAR(100) PRIMARY KEY,
    Info_Equipo VARCHAR(500),
    LoginRetries INTEGER NOT NULL DEFAULT 0
);

-- Area 2: Estuder audit log, client configuration, module variables, option types


-- Area 3: ABCP messages, flags, permissions


-- Area 4: Estuder menus


-- Area 5: local licence, product version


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


