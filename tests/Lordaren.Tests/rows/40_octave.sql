-- Octagri rows: one order with an empty ordering actor and an unknown modifier, its two BAFs, a
-- second order of the same invoice, two establishments and two sites, the second one without a
-- legal address. No record has the id 'NOPE'.
DELETE FROM octave.LISTE_VALEURS;
INSERT INTO octave.LISTE_VALEURS (LvListe, LvCode, LvLibelle) VALUES
    ('OPP_STATUT', 'VAL', 'Validée'), ('OPP_AVOIR', 'NON', 'Sans avoir'), ('BAF_STATUT', 'FACT', 'Facturé'),
    ('MODE_PMT', 'PRL', 'Prélèvement'), ('LG_STATUT', 'ACT', 'Active'), ('LG_TYPACT', 'ELV', 'Elevage');
DELETE FROM octave.ACTEUR;
INSERT INTO octave.ACTEUR (ActId, ActNom, ActPrenom) VALUES
    ('ACT01', 'Dupont', 'Jean'), ('ACT02', 'Martin', 'Claire');
DELETE FROM octave.OPPORTUNITY;
INSERT INTO octave.OPPORTUNITY (OppId, OppTitle, OppActId, OppDate, OppDateDevis, OppCreId, OppModId, OppCrDt, OppUpd,
    OppEntId, OppLieuGeoBeneficiaireId, OppLgNumEde, OppStatut, OppPrelevement, OppEnCours, OppValideurId, OppCleRdo,
    OppMontantHT, OppMontantTVA, OppMontantTTC, OppAvoirCommande, CdFacture) VALUES
    ('CU66813AA204637C', 'Contrôle laitier 2024', NULL, '2024-03-01', '2024-02-15', 'ACT01', 'ACT99', '2024-02-15 10:00:00', '2024-03-02 08:30:00',
     'ENT100', 'LG100', 'FR67123001', 'VAL', TRUE, 120.00, 'ACT02', 'C0225111730', 100.00, 20.00, 120.00, 'NON', 501),
    ('CU7700000000000B', 'Pesée', 'ACT01', '2024-04-01', NULL, 'ACT01', 'ACT01', '2024-04-01 09:00:00', '2024-04-01 09:00:00',
     'ENT100', NULL, 'FR1234', 'VAL', FALSE, 0.00, NULL, NULL, 10.00, 2.00, 12.00, 'NON', 501);
DELETE FROM octave.BAF;
INSERT INTO octave.BAF (BfId, BfCreId, BfModId, BfCrDt, BfUpd, BfCodeId, BfNumCde, BfDateCrBl, BfStatutId, BfMontantHT, BfMontantTTC,
    BfDateSaisie, BfDateMaj, BfMontantRecette, BfMontantEncaissement, BfEnCours, BfNumBaf, BfEdeP, BfNumRef, BfModePmt, BfTechIdQualiac, BfMontantAvoir) VALUES
    ('BAF00000000000000000000000000001', 'ACT02', 'ACT01', '2024-03-05 11:00:00', '2024-03-06 12:00:00', 'B1', 'CU66813AA204637C', '2024-03-05', 'FACT', 50.00, 60.00,
     '2024-03-06', '2024-03-07', NULL, 10.00, 50.00, 2, 'FR67123001', 'REF1', 'PRL', 'Q123', NULL),
    ('BAF00000000000000000000000000002', 'ACT01', 'ACT01', '2024-03-04 11:00:00', '2024-03-04 11:00:00', 'B2', 'CU66813AA204637C', NULL, 'FACT', 50.00, 60.00,
     NULL, NULL, 5.00, NULL, 60.00, 1, NULL, 'REF2', NULL, NULL, 1.50);
DELETE FROM octave.ETABLISSEMENT;
INSERT INTO octave.ETABLISSEMENT (EtaId, EtaEntId, EtaNom) VALUES ('ETA1', 'ENT100', 'Ferme du Bois'), ('ETA2', 'ENT100', 'Ferme du Pré');
DELETE FROM octave.LIEUGEOGRAPHIQUE;
INSERT INTO octave.LIEUGEOGRAPHIQUE (LgId, LgEntId, LgEtaId, LgNumId, LgCodeIdentification, LgDateCreat, LgTypAct, LgStatut, Actif,
    LgCrDt, LgCreId, LgUpD, LgModId) VALUES
    ('LG100', 'ENT100', 'ETA1', 'FR67123001', 'CI001', '2010-01-01', 'ELV', 'ACT', TRUE, '2010-01-01 08:00:00', 'ACT01', '2024-01-10 08:00:00', 'ACT02'),
    ('LG101', 'ENT100', 'ETA2', NULL, 'CI002', NULL, NULL, 'ACT', FALSE, '2012-05-01 08:00:00', 'ACT02', '2012-05-01 08:00:00', 'ACT02');
DELETE FROM octave.ADRESSE;
INSERT INTO octave.ADRESSE (AdrId, AdrTable, AdrObjetId, AdrType, AdrLigne1, AdrLigne2, AdrCodePostal, AdrCommune) VALUES
    (1, 3, 'LG100', 1, '12 rue des Prés', NULL, '88000', 'Epinal'),
    (2, 3, 'LG100', 3, 'BP 5', NULL, '88001', 'Epinal Cedex'),
    (3, 3, 'LG101', 4, 'Chemin du Pré', NULL, '88100', 'Saint-Dié'),
    (4, 2, 'LG101', 1, 'Autre table', NULL, '88100', 'Saint-Dié');
