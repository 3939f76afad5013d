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


-- Area 7: eBook field attachments


-- Area 8: eBook internal books


