-- dbo (InterServices): the organisations (chambres), read once by Organisme.GetOrganisme.
CREATE TABLE IF NOT EXISTS dbo.REF_ORGANISME (
    IdOrganisme VARCHAR(10) NOT NULL PRIMARY KEY,
    LibelleCourt VARCHAR(50) NOT NULL,
    LibelleLong VARCHAR(255) NOT NULL,
    CdComptabilite VARCHAR(3) NULL
);

DELIMITER //
CREATE OR REPLACE PROCEDURE dbo.sp_getcol_REF_ORGANISME()
BEGIN
    SELECT o.IdOrganisme, o.LibelleCourt, o.LibelleLong, o.CdComptabilite FROM dbo.REF_ORGANISME o ORDER BY o.IdOrganisme;
END //
DELIMITER ;
