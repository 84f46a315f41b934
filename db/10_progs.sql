-- progs: the security tables, and the procedures of the applications (AUTH_APPLICATION).
CREATE TABLE IF NOT EXISTS progs.AUTH_APPLICATION (
    IdApplication INT NOT NULL PRIMARY KEY,
    Nom VARCHAR(100) NOT NULL,
    CodeApplication VARCHAR(20) NOT NULL UNIQUE
);
CREATE TABLE IF NOT EXISTS progs.AUTH_PROFILS (
    IdProfil INT NOT NULL PRIMARY KEY,
    CdApplication INT NOT NULL,
    NomProfil VARCHAR(100) NOT NULL,
    Description VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS progs.AUTH_TYPEDROITS (
    IdTypeDroit VARCHAR(50) NOT NULL,
    CdApplication INT NOT NULL,
    Libelle VARCHAR(255) NOT NULL,
    PRIMARY KEY (IdTypeDroit, CdApplication)
);
CREATE TABLE IF NOT EXISTS progs.AUTH_USERS (
    IdUser INT NOT NULL PRIMARY KEY,
    Active BOOLEAN NOT NULL,
    WindowsIdentity VARCHAR(100) NOT NULL,
    Domaine VARCHAR(100) NULL,
    NomCourt VARCHAR(20) NOT NULL,
    Nom VARCHAR(100) NOT NULL,
    Prenom VARCHAR(100) NULL,
    CdOrganisme VARCHAR(10) NULL,
    AllowedOrganismes VARCHAR(255) NULL,
    Courriel VARCHAR(255) NULL,
    IdentifiantOctagri VARCHAR(50) NULL
);
-- The users of each profile, and the right types granted to each profile.
CREATE TABLE IF NOT EXISTS progs.AUTH_PROFILS_USERS (
    CdProfil INT NOT NULL,
    CdUser INT NOT NULL,
    PRIMARY KEY (CdProfil, CdUser)
);
CREATE TABLE IF NOT EXISTS progs.AUTH_PROFILS_DROITS (
    CdProfil INT NOT NULL,
    CdTypeDroit VARCHAR(50) NOT NULL,
    CdApplication INT NOT NULL,
    PRIMARY KEY (CdProfil, CdTypeDroit, CdApplication)
);

DELIMITER //
CREATE OR REPLACE PROCEDURE progs.sp_get_AUTH_APPLICATION(IN IdApplication INT)
BEGIN
    SELECT a.IdApplication, a.Nom, a.CodeApplication FROM progs.AUTH_APPLICATION a WHERE a.IdApplication = IdApplication;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getcol_AUTH_APPLICATION()
BEGIN
    SELECT a.IdApplication, a.Nom, a.CodeApplication FROM progs.AUTH_APPLICATION a ORDER BY a.Nom;
END //
CREATE OR REPLACE PROCEDURE progs.sp_getexists_AUTH_APPLICATION(IN CodeApplication VARCHAR(20))
BEGIN
    SELECT COUNT(*) FROM progs.AUTH_APPLICATION a WHERE a.CodeApplication = CodeApplication;
END //
-- An application is in use while a profile or a right type belongs to it.
CREATE OR REPLACE PROCEDURE progs.sp_getused_AUTH_APPLICATION(IN CdApplication INT)
BEGIN
    SELECT (SELECT COUNT(*) FROM progs.AUTH_PROFILS p WHERE p.CdApplication = CdApplication)
         + (SELECT COUNT(*) FROM progs.AUTH_TYPEDROITS t WHERE t.CdApplication = CdApplication);
END //
DELIMITER ;
