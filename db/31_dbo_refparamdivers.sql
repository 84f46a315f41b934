-- dbo: the general parameters (REF_PARAM_DIVERS), read by RefParamDivers; a dated parameter keeps
-- its value in DtParam (e.g. DT_MUSE_ARRET, the MUSE closing date).
CREATE TABLE IF NOT EXISTS dbo.REF_PARAM_DIVERS (
    CdParam VARCHAR(50) NOT NULL PRIMARY KEY,
    DtParam DATETIME NULL
);

DELIMITER //
CREATE OR REPLACE PROCEDURE dbo.sp_get_REF_PARAM_DIVERS(IN CdParam VARCHAR(50))
BEGIN
    SELECT p.CdParam, p.DtParam FROM dbo.REF_PARAM_DIVERS p WHERE p.CdParam = CdParam;
END //
DELIMITER ;
