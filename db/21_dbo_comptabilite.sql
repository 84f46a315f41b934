-- dbo: the accounting ledgers (REF_COMPTABILITE), their dated parameters (REF_COMPTABILITE_PARAM),
-- their last sync with an outside software (REF_COMPTABILITE_SYNC), and the procedures the code calls.
CREATE TABLE IF NOT EXISTS dbo.REF_COMPTABILITE (
    IdComptabilite VARCHAR(3) NOT NULL PRIMARY KEY,
    Libelle VARCHAR(100) NOT NULL,
    Groupe VARCHAR(4) NULL,
    DtDebValidite DATETIME NOT NULL,
    DtFinValidite DATETIME NULL
);
CREATE TABLE IF NOT EXISTS dbo.REF_COMPTABILITE_PARAM (
    IdParamCompta INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CdComptabilite VARCHAR(3) NOT NULL,
    CdParametre VARCHAR(4) NOT NULL,
    Valeur VARCHAR(255) NOT NULL,
    DtDebValidite DATE NOT NULL,
    DtFinValidite DATE NULL
);
CREATE TABLE IF NOT EXISTS dbo.REF_COMPTABILITE_SYNC (
    CdComptabilite VARCHAR(3) NOT NULL,
    CdLogiciel VARCHAR(4) NOT NULL,
    DtLastSync DATETIME NOT NULL,
    UserLastSync VARCHAR(50) NOT NULL,
    PRIMARY KEY (CdComptabilite, CdLogiciel)
);

DELIMITER //
CREATE OR REPLACE PROCEDURE dbo.sp_getcol_REF_COMPTABILITE()
BEGIN
    SELECT c.IdComptabilite, c.Libelle, c.Groupe, c.DtDebValidite, c.DtFinValidite
    FROM dbo.REF_COMPTABILITE c ORDER BY c.IdComptabilite;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_getcol_REF_COMPTABILITE_Groupe(IN Groupe VARCHAR(4))
BEGIN
    SELECT c.IdComptabilite, c.Libelle, c.Groupe, c.DtDebValidite, c.DtFinValidite
    FROM dbo.REF_COMPTABILITE c WHERE c.Groupe = Groupe ORDER BY c.IdComptabilite;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_get_REF_Comptabilite(IN IdComptabilite VARCHAR(3))
BEGIN
    SELECT c.IdComptabilite, c.Libelle, c.Groupe, c.DtDebValidite, c.DtFinValidite
    FROM dbo.REF_COMPTABILITE c WHERE c.IdComptabilite = IdComptabilite;
END //
-- Inserts ('I'), updates ('U') or deletes ('D') the ledger, as MODE says.
CREATE OR REPLACE PROCEDURE dbo.Action_REF_COMPTABILITE(IN MODE CHAR(1), IN IdComptabilite VARCHAR(3), IN Libelle VARCHAR(100),
    IN Groupe VARCHAR(4), IN DtDebValidite DATETIME, IN DtFinValidite DATETIME)
BEGIN
    CASE MODE
        WHEN 'I' THEN
            INSERT INTO dbo.REF_COMPTABILITE (IdComptabilite, Libelle, Groupe, DtDebValidite, DtFinValidite)
            VALUES (IdComptabilite, Libelle, Groupe, DtDebValidite, DtFinValidite);
        WHEN 'U' THEN
            UPDATE dbo.REF_COMPTABILITE c SET c.Libelle = Libelle, c.Groupe = Groupe, c.DtDebValidite = DtDebValidite,
                c.DtFinValidite = DtFinValidite WHERE c.IdComptabilite = IdComptabilite;
        WHEN 'D' THEN
            DELETE c FROM dbo.REF_COMPTABILITE c WHERE c.IdComptabilite = IdComptabilite;
        ELSE
            SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Mode inconnu';
    END CASE;
END //
CREATE OR REPLACE PROCEDURE dbo.Update_REF_COMPTABILITE_SYNC(IN CdComptabilite VARCHAR(3), IN CdLogiciel VARCHAR(4),
    IN DtLastSync DATETIME, IN UserLastSync VARCHAR(50))
BEGIN
    INSERT INTO dbo.REF_COMPTABILITE_SYNC (CdComptabilite, CdLogiciel, DtLastSync, UserLastSync)
    VALUES (CdComptabilite, CdLogiciel, DtLastSync, UserLastSync)
    ON DUPLICATE KEY UPDATE dbo.REF_COMPTABILITE_SYNC.DtLastSync = DtLastSync,
        dbo.REF_COMPTABILITE_SYNC.UserLastSync = UserLastSync;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_get_REF_COMPTABILITE_SYNC(IN CdComptabilite VARCHAR(3), IN CdLogiciel VARCHAR(4))
BEGIN
    SELECT s.DtLastSync, s.UserLastSync FROM dbo.REF_COMPTABILITE_SYNC s
    WHERE s.CdComptabilite = CdComptabilite AND s.CdLogiciel = CdLogiciel;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_get_REF_COMPTABILITE_PARAM_Id(IN IdParamCompta INT)
BEGIN
    SELECT p.IdParamCompta, p.CdComptabilite, p.CdParametre, p.Valeur, p.DtDebValidite, p.DtFinValidite
    FROM dbo.REF_COMPTABILITE_PARAM p WHERE p.IdParamCompta = IdParamCompta;
END //
-- The parameter valid on the day of DtRech (end day included); the latest start wins.
CREATE OR REPLACE PROCEDURE dbo.sp_get_REF_COMPTABILITE_PARAM_ParamDate(IN CdComptabilite VARCHAR(3), IN CdParametre VARCHAR(4), IN DtRech DATETIME)
BEGIN
    SELECT p.IdParamCompta, p.CdComptabilite, p.CdParametre, p.Valeur, p.DtDebValidite, p.DtFinValidite
    FROM dbo.REF_COMPTABILITE_PARAM p
    WHERE p.CdComptabilite = CdComptabilite AND p.CdParametre = CdParametre
      AND p.DtDebValidite <= DATE(DtRech) AND (p.DtFinValidite IS NULL OR p.DtFinValidite >= DATE(DtRech))
    ORDER BY p.DtDebValidite DESC LIMIT 1;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_getcol_REF_COMPTABILITE_PARAM()
BEGIN
    SELECT p.IdParamCompta, p.CdComptabilite, p.CdParametre, p.Valeur, p.DtDebValidite, p.DtFinValidite
    FROM dbo.REF_COMPTABILITE_PARAM p ORDER BY p.CdComptabilite, p.CdParametre, p.DtDebValidite;
END //
-- The ledger's parameters valid on DtRech (end day included).
CREATE OR REPLACE PROCEDURE dbo.sp_getcol_REF_COMPTABILITE_PARAM_Date(IN CdComptabilite VARCHAR(3), IN DtRech DATE)
BEGIN
    SELECT p.IdParamCompta, p.CdComptabilite, p.CdParametre, p.Valeur, p.DtDebValidite, p.DtFinValidite
    FROM dbo.REF_COMPTABILITE_PARAM p
    WHERE p.CdComptabilite = CdComptabilite
      AND p.DtDebValidite <= DtRech AND (p.DtFinValidite IS NULL OR p.DtFinValidite >= DtRech)
    ORDER BY p.CdParametre, p.DtDebValidite;
END //
DELIMITER ;
