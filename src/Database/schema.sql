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


