-- dbo: the tiers (holders, companies), one row a tiers and activity period, and their look-ups.
-- "Dernier" is the latest activity period. TypeTiers holds the codes of TypeTiersEnum.
CREATE TABLE IF NOT EXISTS dbo.TIERS (
    NumeroTiers VARCHAR(20) NOT NULL,
    TypeTiers INT NOT NULL,
    NumDetenteur VARCHAR(20) NULL,
    ExternalTableId VARCHAR(32) NULL,
    Denomination VARCHAR(100) NULL,
    DenominationCourte VARCHAR(50) NULL,
    Destinataire1 VARCHAR(100) NULL,
    Destinataire2 VARCHAR(100) NULL,
    ComplAdresse VARCHAR(100) NULL,
    AdresseVoie VARCHAR(100) NULL,
    DistribSpeciale VARCHAR(100) NULL,
    CPostal VARCHAR(10) NULL,
    Commune VARCHAR(100) NULL,
    Pays VARCHAR(50) NULL,
    Tel1 VARCHAR(20) NULL,
    Tel2 VARCHAR(20) NULL,
    Fax VARCHAR(20) NULL,
    CodeOctave VARCHAR(31) NULL,
    Siren VARCHAR(9) NULL,
    Siret VARCHAR(14) NULL,
    Numagrin VARCHAR(20) NULL,
    Numagrit VARCHAR(20) NULL,
    DtDebActivite DATE NOT NULL,
    DtFinActivite DATE NULL,
    CategorieCheptelBovin VARCHAR(10) NULL,
    PRIMARY KEY (NumeroTiers, TypeTiers, DtDebActivite),
    KEY IX_TIERS_CodeOctave (CodeOctave)
);

DELIMITER //
CREATE OR REPLACE PROCEDURE dbo.sp_get_TIERS_NumeroTiers_Dernier(IN NumeroTiers VARCHAR(20), IN TypeTiers INT)
BEGIN
    SELECT t.* FROM dbo.TIERS t WHERE t.NumeroTiers = NumeroTiers AND t.TypeTiers = TypeTiers
    ORDER BY t.DtDebActivite DESC LIMIT 1;
END //
CREATE OR REPLACE PROCEDURE dbo.sp_get_TIERS_CodeOctave_Dernier(IN CodeOctave VARCHAR(31))
BEGIN
    SELECT t.* FROM dbo.TIERS t WHERE t.CodeOctave = CodeOctave
    ORDER BY t.DtDebActivite DESC, t.TypeTiers LIMIT 1;
END //
-- The tiers of one type with this Octagri code (EntrepriseOctagri.LoadCodeOctagri).
CREATE OR REPLACE PROCEDURE dbo.sp_get_TIERS_CodeOctave_TypeTiers_Dernier(IN CodeOctave VARCHAR(31), IN TypeTiers INT)
BEGIN
    SELECT t.* FROM dbo.TIERS t WHERE t.CodeOctave = CodeOctave AND t.TypeTiers = TypeTiers
    ORDER BY t.DtDebActivite DESC LIMIT 1;
END //
DELIMITER ;
