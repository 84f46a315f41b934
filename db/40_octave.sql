-- octave: the Octagri records read from the InterServices database (actors, orders, BAFs,
-- establishments, geographic sites and their addresses), and the procedures the code calls.
-- The labels of the coded values (statuses, payment modes, ...) come from LISTE_VALEURS.
CREATE TABLE IF NOT EXISTS octave.LISTE_VALEURS (
    LvListe VARCHAR(30) NOT NULL,
    LvCode VARCHAR(51) NOT NULL,
    LvLibelle VARCHAR(100) NOT NULL,
    PRIMARY KEY (LvListe, LvCode)
);
CREATE TABLE IF NOT EXISTS octave.ACTEUR (
    ActId VARCHAR(20) NOT NULL PRIMARY KEY,
    ActNom VARCHAR(100) NOT NULL,
    ActPrenom VARCHAR(100) NULL
);
CREATE TABLE IF NOT EXISTS octave.OPPORTUNITY (
    OppId VARCHAR(32) NOT NULL PRIMARY KEY,
    OppTitle VARCHAR(255) NOT NULL,
    OppActId VARCHAR(20) NULL,
    OppDate DATE NULL,
    OppDateDevis DATE NULL,
    OppCreId VARCHAR(20) NOT NULL,
    OppModId VARCHAR(20) NOT NULL,
    OppCrDt DATETIME NOT NULL,
    OppUpd DATETIME NOT NULL,
    OppNumRefCmd VARCHAR(31) NULL,
    OppTechAdrFactTiersId VARCHAR(31) NULL,
    OppEntPay VARCHAR(31) NULL,
    OppPerPay VARCHAR(31) NULL,
    OppPerPayeurId VARCHAR(31) NULL,
    OppTiersPay VARCHAR(31) NULL,
    OppEtabPay VARCHAR(31) NULL,
    OppEntId VARCHAR(32) NULL,
    OppEntFact VARCHAR(31) NULL,
    OppPerId VARCHAR(32) NULL,
    OppEtabBeneficiaireId VARCHAR(32) NULL,
    OppLieuGeoBeneficiaireId VARCHAR(32) NULL,
    OppEde VARCHAR(31) NULL,
    OppLgNumEde VARCHAR(31) NULL,
    OppStatut VARCHAR(51) NOT NULL,
    OppPrelevement BOOLEAN NOT NULL,
    OppEnCours DECIMAL(18,2) NOT NULL,
    OppValideurId VARCHAR(20) NULL,
    OppCleRdo VARCHAR(31) NULL,
    OppMontantHT DECIMAL(18,2) NOT NULL,
    OppMontantTVA DECIMAL(18,2) NOT NULL,
    OppMontantTTC DECIMAL(18,2) NOT NULL,
    OppAvoirCommande VARCHAR(51) NOT NULL,
    CdFacture INT NULL
);
CREATE TABLE IF NOT EXISTS octave.BAF (
    BfId VARCHAR(32) NOT NULL PRIMARY KEY,
    BfCreId VARCHAR(20) NOT NULL,
    BfModId VARCHAR(20) NOT NULL,
    BfCrDt DATETIME NOT NULL,
    BfUpd DATETIME NOT NULL,
    BfCodeId VARCHAR(31) NOT NULL,
    BfNumCde VARCHAR(32) NOT NULL,
    BfDateCrBl DATE NULL,
    BfStatutId VARCHAR(51) NOT NULL,
    BfMontantHT DECIMAL(18,2) NOT NULL,
    BfMontantTTC DECIMAL(18,2) NOT NULL,
    BfDateSaisie DATE NULL,
    BfDateMaj DATE NULL,
    BfMontantRecette DECIMAL(18,2) NULL,
    BfMontantEncaissement DECIMAL(18,2) NULL,
    BfEnCours DECIMAL(18,2) NOT NULL,
    BfNumBaf DECIMAL(7,0) NOT NULL,
    BfEdeP VARCHAR(31) NULL,
    BfNumRef VARCHAR(31) NOT NULL,
    BfModePmt VARCHAR(51) NULL,
    BfCodeTpEnt VARCHAR(31) NULL,
    BfCodeTpPer VARCHAR(31) NULL,
    BfTechIdQualiac VARCHAR(31) NULL,
    BfMontantAvoir DECIMAL(18,2) NULL
);
CREATE TABLE IF NOT EXISTS octave.ETABLISSEMENT (
    EtaId VARCHAR(32) NOT NULL PRIMARY KEY,
    EtaEntId VARCHAR(32) NOT NULL,
    EtaNom VARCHAR(255) NOT NULL
);
CREATE TABLE IF NOT EXISTS octave.LIEUGEOGRAPHIQUE (
    LgId VARCHAR(32) NOT NULL PRIMARY KEY,
    LgEntId VARCHAR(32) NULL,
    LgEtaId VARCHAR(32) NULL,
    LgNumId VARCHAR(31) NULL,
    LgCodeIdentification VARCHAR(31) NULL,
    LgCleRDO VARCHAR(31) NULL,
    LgCodeInterne VARCHAR(31) NULL,
    LgDateCreat DATE NULL,
    LgDateCess DATE NULL,
    LgMotCess VARCHAR(51) NULL,
    LgNote VARCHAR(255) NULL,
    LgNotesVal VARCHAR(255) NULL,
    LgTypAct VARCHAR(51) NULL,
    LgStatut VARCHAR(51) NOT NULL,
    Actif BOOLEAN NOT NULL,
    LgCrDt DATETIME NOT NULL,
    LgCreId VARCHAR(20) NOT NULL,
    LgUpD DATETIME NOT NULL,
    LgModId VARCHAR(20) NOT NULL
);
-- One address table for the three kinds of owner: AdrTable is an OctagriTableType, AdrType an
-- OctagriAdresseType.
CREATE TABLE IF NOT EXISTS octave.ADRESSE (
    AdrId INT NOT NULL PRIMARY KEY,
    AdrTable INT NOT NULL,
    AdrObjetId VARCHAR(32) NOT NULL,
    AdrType INT NOT NULL,
    AdrLigne1 VARCHAR(100) NOT NULL,
    AdrLigne2 VARCHAR(100) NULL,
    AdrCodePostal VARCHAR(10) NOT NULL,
    AdrCommune VARCHAR(100) NOT NULL
);

DELIMITER //
CREATE OR REPLACE PROCEDURE octave.sp_getcol_ACTEUR()
BEGIN
    SELECT a.ActId, a.ActNom, a.ActPrenom FROM octave.ACTEUR a;
END //

-- Orders (opportunities)
CREATE OR REPLACE VIEW octave.v_OPPORTUNITY AS
    SELECT o.*, s.LvLibelle AS StatutLibelle, v.LvLibelle AS AvoirCommandeLibelle
    FROM octave.OPPORTUNITY o
    LEFT JOIN octave.LISTE_VALEURS s ON s.LvListe = 'OPP_STATUT' AND s.LvCode = o.OppStatut
    LEFT JOIN octave.LISTE_VALEURS v ON v.LvListe = 'OPP_AVOIR' AND v.LvCode = o.OppAvoirCommande //
CREATE OR REPLACE PROCEDURE octave.sp_get_OPPORTUNITY_Id(IN OppId VARCHAR(32))
BEGIN
    SELECT o.* FROM octave.v_OPPORTUNITY o WHERE o.OppId = OppId;
END //
CREATE OR REPLACE PROCEDURE octave.sp_get_OPPORTUNITY_CleRdo(IN OppCleRdo VARCHAR(31))
BEGIN
    SELECT o.* FROM octave.v_OPPORTUNITY o WHERE o.OppCleRdo = OppCleRdo;
END //
CREATE OR REPLACE PROCEDURE octave.sp_getcol_OPPORTUNITY_CdFacture(IN CdFacture INT)
BEGIN
    SELECT o.* FROM octave.v_OPPORTUNITY o WHERE o.CdFacture = CdFacture ORDER BY o.OppId;
END //

-- BAFs (bons à facturer)
CREATE OR REPLACE VIEW octave.v_BAF AS
    SELECT b.*, s.LvLibelle AS StatutLibelle, m.LvLibelle AS ModePmtLibelle
    FROM octave.BAF b
    LEFT JOIN octave.LISTE_VALEURS s ON s.LvListe = 'BAF_STATUT' AND s.LvCode = b.BfStatutId
    LEFT JOIN octave.LISTE_VALEURS m ON m.LvListe = 'MODE_PMT' AND m.LvCode = b.BfModePmt //
CREATE OR REPLACE PROCEDURE octave.sp_get_BAF_Id(IN BfId VARCHAR(32))
BEGIN
    SELECT b.* FROM octave.v_BAF b WHERE b.BfId = BfId;
END //
CREATE OR REPLACE PROCEDURE octave.sp_get_BAF_TechIdQualiac(IN BfTechIdQualiac VARCHAR(31))
BEGIN
    SELECT b.* FROM octave.v_BAF b WHERE b.BfTechIdQualiac = BfTechIdQualiac;
END //
CREATE OR REPLACE PROCEDURE octave.sp_getcol_BAF_Commande(IN BfNumCde VARCHAR(32))
BEGIN
    SELECT b.* FROM octave.v_BAF b WHERE b.BfNumCde = BfNumCde ORDER BY b.BfNumBaf;
END //

-- Establishments
CREATE OR REPLACE PROCEDURE octave.sp_get_ETABLISSEMENT_Id(IN EtaId VARCHAR(32))
BEGIN
    SELECT e.EtaId, e.EtaEntId, e.EtaNom FROM octave.ETABLISSEMENT e WHERE e.EtaId = EtaId;
END //

-- Geographic sites
CREATE OR REPLACE VIEW octave.v_LIEUGEOGRAPHIQUE AS
    SELECT l.*, c.LvLibelle AS MotCessLibelle, t.LvLibelle AS TypActLibelle, s.LvLibelle AS StatutLibelle
    FROM octave.LIEUGEOGRAPHIQUE l
    LEFT JOIN octave.LISTE_VALEURS c ON c.LvListe = 'LG_MOTCESS' AND c.LvCode = l.LgMotCess
    LEFT JOIN octave.LISTE_VALEURS t ON t.LvListe = 'LG_TYPACT' AND t.LvCode = l.LgTypAct
    LEFT JOIN octave.LISTE_VALEURS s ON s.LvListe = 'LG_STATUT' AND s.LvCode = l.LgStatut //
CREATE OR REPLACE PROCEDURE octave.sp_get_LIEUGEOGRAPHIQUE_Id(IN LgId VARCHAR(32))
BEGIN
    SELECT l.* FROM octave.v_LIEUGEOGRAPHIQUE l WHERE l.LgId = LgId;
END //
CREATE OR REPLACE PROCEDURE octave.sp_get_LIEUGEOGRAPHIQUE_NumId(IN LgNumId VARCHAR(31))
BEGIN
    SELECT l.* FROM octave.v_LIEUGEOGRAPHIQUE l WHERE l.LgNumId = LgNumId;
END //
CREATE OR REPLACE PROCEDURE octave.sp_get_LIEUGEOGRAPHIQUE_CodeIdentification(IN LgCodeIdentification VARCHAR(31))
BEGIN
    SELECT l.* FROM octave.v_LIEUGEOGRAPHIQUE l WHERE l.LgCodeIdentification = LgCodeIdentification;
END //
CREATE OR REPLACE PROCEDURE octave.sp_getcol_LIEUGEOGRAPHIQUE_EntId(IN LgEntId VARCHAR(32))
BEGIN
    SELECT l.* FROM octave.v_LIEUGEOGRAPHIQUE l WHERE l.LgEntId = LgEntId ORDER BY l.LgId;
END //
CREATE OR REPLACE PROCEDURE octave.sp_getcol_LIEUGEOGRAPHIQUE_EtaId(IN LgEtaId VARCHAR(32))
BEGIN
    SELECT l.* FROM octave.v_LIEUGEOGRAPHIQUE l WHERE l.LgEtaId = LgEtaId ORDER BY l.LgId;
END //

-- Addresses: the address of one type of one record.
CREATE OR REPLACE PROCEDURE octave.sp_get_ADRESSE_Objet(IN AdrTable INT, IN AdrObjetId VARCHAR(32), IN AdrType INT)
BEGIN
    SELECT a.AdrId, a.AdrLigne1, a.AdrLigne2, a.AdrCodePostal, a.AdrCommune FROM octave.ADRESSE a
    WHERE a.AdrTable = AdrTable AND a.AdrObjetId = AdrObjetId AND a.AdrType = AdrType;
END //
DELIMITER ;
